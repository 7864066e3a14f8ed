' Declares the server-side half of an ASP.NET page: one field per markup control, plus a few
' working values that live for a single request. ASP.NET builds a new instance for each request,
' runs the field initializers, and then sets each control field to the markup control whose ID
' matches its name. Text boxes, hidden inputs and radio buttons carry values back on each
' postback, while the plain fields start fresh every time.
Imports System.Web
Imports System.Web.UI
Imports CylazaFx40.Sysatro.CAS.Domain
Imports System.Web.UI.WebControls

Partial Public Class LabResult_SampleCollection
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' WithEvents lets a method attach to a control's events with a Handles clause. The runtime
    ''' assigns each field by matching ID, so renaming a field without renaming its markup control
    ''' leaves the field Nothing and breaks any Handles clause on it.
    ''' </summary>
    Protected WithEvents hidScrollHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidtrclicked As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidCuripop As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' An UpdateProgress shows its content only while an asynchronous postback from an UpdatePanel
    ''' is running.
    ''' </summary>
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents DivPtId As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtFdate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTdate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnshow As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs keep no state on the server. Their Value returns whatever the browser posted,
    ''' including changes made by client script, so code reading them must accept any string,
    ''' including an empty one.
    ''' </summary>
    Protected WithEvents hidbmcslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidbillno As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSlno As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidaccepted As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivDate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtserpattype As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hidptype As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Checked state is restored from the posted form. These buttons exclude one another only when
    ''' they share a GroupName, which this declaration does not set.
    ''' </summary>
    Protected WithEvents RadAll As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadIp As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadOP As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadVVIPSum As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radVIPSum As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radHPSum As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radEmerg As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radIPMain As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadOPMain As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RadMainAll As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents TypeAllButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TypeIPButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TypeOPButton As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divNurseStationSel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hdnNSCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divNurstations As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidNurSations As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divNStations As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtBillID As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtID As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPatName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSeriveNo As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtmobileno As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtExternalClinic As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hdnExternalClinic As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' A Repeater renders nothing until DataBind runs with a source. On later postbacks its items
    ''' come back from view state, not from the data.
    ''' </summary>
    Protected WithEvents RptBillDetails As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents plhtests As Global.System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents RptSample As Global.System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' These WebControls Buttons submit the form and raise Click on the server. The HtmlInputButton
    ''' fields around them do not submit the form on their own.
    ''' </summary>
    Protected WithEvents BtnDelete As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RptAccept As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents tbdybarcode As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnTempButton As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnbarCode As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAccept As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btndel As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdndurations As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnmaxduration As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnDummyNew As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblExpTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Span1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divExpTime As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivMainCont As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divVvipReq As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divVipreq As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divHpReq As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divIp As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divOP As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divEmerg As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divtotReq As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents VVIPCount As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents VIPCount As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents HPCount As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivIPCount As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivOpCount As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivEmrgCount As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidBillslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' An HtmlInputSubmit renders as a submit input, so clicking it posts the whole form.
    ''' </summary>
    Protected WithEvents btdummy As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents btndummy As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnRefresh As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnDiagnosticCenter As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' During a partial postback, only the markup inside this panel is sent back. Changes made to
    ''' controls outside it in that request do not reach the browser.
    ''' </summary>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    ''' <summary>
    ''' A new helper instance is created for every request, so nothing stored in it survives between
    ''' postbacks.
    ''' </summary>
    Dim _genFn As New GenFunction
    ''' <summary>
    ''' Starts with no columns or rows for each request. Any rows added are lost when the response
    ''' ends unless they are saved elsewhere.
    ''' </summary>
    Dim DtBillDet As New DataTable
    ''' <summary>
    ''' Reset to 0 at the start of every request, including postbacks.
    ''' </summary>
    Dim nRow As Integer = 0
    ''' <summary>
    ''' All four are String and hold Nothing until assigned. Because they are Public, inline
    ''' expressions in the page markup can read them. VB's = operator treats Nothing as equal to "".
    ''' </summary>
    Public AcceptanceRequired, WorkListRequired, BarCodePopup, GroupWiseView As String
    ''' <summary>
    ''' Initialized to "" rather than left as Nothing, so string calls on it cannot fail before it
    ''' is assigned.
    ''' </summary>
    Dim LabOutlet As String = ""
    Dim SampNoGenType As String = ""
    ''' <summary>
    ''' Public and Nothing until assigned, like the four flags above.
    ''' </summary>
    Public AuthReq As String

    ''' <summary>
    ''' The empty body still runs the field initializers above, after the base Page constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
