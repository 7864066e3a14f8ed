Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Configuration
Imports System.Web.Services

Partial Public Class LabResult_SampleCollection
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loads the collected samples for a bill. When at least one row has TSC_ENTERED='N', only
    ''' those rows are kept; if none do, every row is kept. The resulting table is stored in
    ''' ViewState so BtnDelete_Click and btnPrint_ServerClick can reuse it after a postback.
    ''' </summary>
    Private Sub LoadSampleCollectionGrid(ByVal BmcSlno As String)
        Dim Sampleobj As New SampleCollectionBLL
        Dim Sample As DataTable = Sampleobj.GetMutliSampleCollectionData(BmcSlno)
        If Not IsNothing(Sample) And Sample.Rows.Count > 0 Then
            If Sample.[Select]("TSC_ENTERED='N'").Count > 0 Then
                Sample = Sample.[Select]("TSC_ENTERED='N'").CopyToDataTable()
            End If
        End If

        tbdybarcode.InnerHtml = String.Empty
        Dim HmlString As String = ""
        ViewState("Sample") = Sample
        If Not IsNothing(Sample) And Sample.Rows.Count > 0 Then
            btndel.Style.Remove("display")
            btnbarCode.Style.Remove("display")

            Dim i As Integer = 0
            ' One barcode row is built per distinct combination of SMC_SLNO, BMC_SLNO and SAMPLE,
            ' so repeated test lines for the same sample give a single row. The counter i suffixes
            ' each input id, for example txtsampleNo_0 and txtprintqty_0, and every print quantity
            ' starts at 1.
            For Each dr As DataRow In New DataView(Sample).ToTable(True, "SMC_SLNO", "BMC_SLNO", "SAMPLE").Rows

                ' Values are attribute-encoded before being placed inside the single-quoted value
                ' attributes, so a quote in the data does not end the attribute early.
                HmlString = HmlString & "<tr><td><input type='text' id='txtsampleNo_" & i & "' value='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("SMC_SLNO"))) & "' style='border: none;width: 80%;' /> </td><td><input type='text' id='txtprintqty_" & i & "'style='width: 25%;' value='1' /></td><td><input type='hidden' id='hidbmcslno_" & i & "'style='width: 25%;' value='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("BMC_SLNO"))) & "' /></td><td><input type='hidden' id='hidSampleType_" & i & "'style='width: 25%;' value='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("SAMPLE"))) & "' /></td></tr>"
                i = i + 1
            Next

            tbdybarcode.InnerHtml = HmlString

            RptSample.DataSource = Sample
            RptSample.DataBind()
            btnPrint.Style.Add("display", "inline-block")
        Else
            ' With no rows the barcode body is left empty, and the delete, barcode and print
            ' buttons keep whatever display style they already had.
            tbdybarcode.InnerHtml = HmlString
        End If
    End Sub
    ''' <summary>
    ''' Binds the acceptance repeater for the bill and enables the accept button only when rows come
    ''' back. An empty result disables it, and a Nothing result leaves it unchanged. Each repeater
    ''' item's work group list is then filled with the work group rows whose PD_CODE matches the
    ''' item's hidden sub code, showing WGC_DESC and posting WG_CODE. Items with no match keep their
    ''' list unbound.
    ''' </summary>
    Private Sub LoadDataForAcceptance(bmcslno As String, Outlet As String)
        Dim objSampleCol As New SampleCollectionBLL
        Dim dtAcceptance As DataTable = objSampleCol.GetMultiSampleCollectionDataForAcceptance(bmcslno, LabOutlet, Session("HoCode"))
        If Not IsNothing(dtAcceptance) Then
            If dtAcceptance.Rows.Count > 0 Then
                RptAccept.DataSource = dtAcceptance
                RptAccept.DataBind()
                btnAccept.Attributes.Remove("disabled")
            Else
                btnAccept.Attributes.Add("disabled", "disabled")
            End If
        End If

        Dim objWorkGroup As New SampleCollectionBLL
        Dim dtworkgroupdetails As DataTable = objWorkGroup.GetWorkGroupDetails(Session("HoCode"), LabOutlet)
        For i = 0 To RptAccept.Items.Count - 1
            Dim DRs As DataRow() = dtworkgroupdetails.[Select]("[PD_CODE]='" & CType(RptAccept.Items(i).FindControl("hidsubpdcode"), HtmlControls.HtmlInputHidden).Value & "'")
            If Not IsNothing(DRs) AndAlso DRs.Count > 0 Then
                CType(RptAccept.Items(i).FindControl("selWorkGroup"), HtmlControls.HtmlSelect).DataSource = DRs.CopyToDataTable()
                CType(RptAccept.Items(i).FindControl("selWorkGroup"), HtmlControls.HtmlSelect).DataTextField = "WGC_DESC"
                CType(RptAccept.Items(i).FindControl("selWorkGroup"), HtmlControls.HtmlSelect).DataValueField = "WG_CODE"
                CType(RptAccept.Items(i).FindControl("selWorkGroup"), HtmlControls.HtmlSelect).DataBind()
            End If
        Next
    End Sub
    Private Sub displayExpDeliveryTime()
        Dim aexpDeliveryTime As Date
        Dim aMaxDuration As Integer = 0
        ' The values "-Infinity" and "0" count as no duration, and the panel is hidden. Otherwise
        ' Val reads the leading number as minutes, so "90" at 10:00 shows 11:30 the same day.
        ' Visibility is set both on the server control and by client script.
        If Not IsDBNull(hdnmaxduration.Value.Trim()) And hdnmaxduration.Value.Trim() <> "-Infinity" And hdnmaxduration.Value.Trim() <> "0" Then
            aMaxDuration = Val(hdnmaxduration.Value) 'Mins
            aexpDeliveryTime = DateTime.Now.AddMinutes(aMaxDuration)
            _genFn.RunScript(Me, "$('#divExpTime').show();", True)
            divExpTime.Visible = True
            lblExpTime.InnerText = _genFn.GetDateString(aexpDeliveryTime, "ddd, dd-MMM-yyyy hh:mm tt")
        Else
            _genFn.RunScript(Me, "$('#divExpTime').hide();", True)
        End If

    End Sub

    ''' <summary>
    ''' Shortens text for display. A value whose trimmed length exceeds 30 is cut to its first 30
    ''' untrimmed characters plus "...", so 35 characters become 33. Shorter values are returned
    ''' unchanged, and DBNull becomes an empty string.
    ''' </summary>
    Public Function TrimData(Val As Object) As String

        If IsDBNull(Val) Then
            Return ""
        ElseIf Val.ToString().Trim().Length > 30 Then
            Return Val.ToString().Substring(0, 30) + "..."
        Else
            Return Val
        End If


    End Function
    ''' <summary>
    ''' Rebinds the sample repeater from the ViewState table, so it shows the rows as they were last
    ''' loaded.
    ''' </summary>
    Protected Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click

        Dim Sample As DataTable = CType(ViewState("Sample"), DataTable)
        RptSample.DataSource = Sample
        RptSample.DataBind()

    End Sub
    Protected Sub btnPrint_ServerClick(sender As Object, e As EventArgs) Handles btnPrint.ServerClick

        Try
            Dim DosPrint As Integer = 0
            ' A setting of 0 selects the SamplePrintNew layout, and any other number selects
            ' SampleDosPrint.
            DosPrint = ConfigurationManager.AppSettings("DosPrintInSample")
            If IsNothing(DosPrint) Then
                DosPrint = 0
            End If
            Dim UrlPage = ""
            ' Single quotes are stripped because the URL is later placed inside a single-quoted
            ' script argument.
            Dim Value = hidbmcslno.Value.Replace("'", "")
            If DosPrint = 0 Then
                UrlPage = "ResultPrintPreview.aspx?Page=SamplePrintNew&PrintStat=Y&BillNo=" & Value
            Else
                UrlPage = "ResultPrintPreview.aspx?Page=SampleDosPrint&PrintStat=Y&BillNo=" & Value
            End If

            Dim Sample As DataTable = CType(ViewState("Sample"), DataTable)
            ' The table is put in session under SampleData before the preview script runs, and the
            ' preview opens only when the table has rows. An exception here is logged and shown to
            ' the user as a generic error.
            Session("SampleData") = Sample
            If Sample.Rows.Count > 0 Then
                _genFn.RunScript(Me, "PrintPreview('" & UrlPage & "');", False)
            End If
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Error','Print preview could not be opened')", False)
        End Try

    End Sub

    ''' <summary>
    ''' Predicts the next work number for each work group that still needs one. Only entries whose
    ''' WorkListNo is "N" (in any case) contribute, and their group codes are upper-cased and
    ''' de-duplicated. Groups with no row in the work number table produce no entry, and any
    ''' exception yields Nothing.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GenerateWorkNo(Data As List(Of Dictionary(Of String, String))) As List(Of Dictionary(Of String, String))
        Dim _genFn As New GenFunction
        Try
            Dim objlab As New LabResultBLL
            ' The lab outlet is looked up from the session hospital code. A missing HoCode throws
            ' here and is logged by the handler below.
            Dim LabOutlet As String = objlab.GetLabOutLet(HttpContext.Current.Session("HoCode").ToString().Trim()).Trim()

            Dim Responsedata = New List(Of Dictionary(Of String, String))


            Dim ReslvWgCode As List(Of String) = Data.Where(Function(c)
                                                                Return c("WorkListNo").ToUpper() = "N"
                                                            End Function).[Select](Function(d)
                                                                                       Return d("WorkGroupCode").ToUpper()
                                                                                   End Function).Distinct().ToList()
            Dim objsampbll As New SampleCollectionBLL
            Dim dtWorkNoDetails As DataTable = objsampbll.GetWorkNo(HttpContext.Current.Session("HoCode"), LabOutlet)


            For i = 0 To ReslvWgCode.Count - 1
                If Not IsNothing(dtWorkNoDetails) AndAlso dtWorkNoDetails.Rows.Count > 0 Then
                    ' The first matching row supplies the start character and the last number.
                    Dim lastno As DataRow() = dtWorkNoDetails.[Select]("[WG_CODE]='" & ReslvWgCode(i).ToString() & "'")
                    If Not IsNothing(lastno) AndAlso lastno.Length > 0 Then
                        Dim Retdata = New Dictionary(Of String, String)

                        Dim stchar As Object = lastno(0)("WGC_STARTCHAR")
                        Dim lstVal As Object = lastno(0)("WGN_LASTNO")

                        ' Addition binds tighter than concatenation, so start character "H" with
                        ' last number 41 gives "H42", and LastInt is 42.
                        Dim nextWorkNo As Object = stchar & lstVal + 1

                        Retdata.Add("LastNo", nextWorkNo)
                        Retdata.Add("Code", ReslvWgCode(i))
                        Retdata.Add("LastInt", lstVal + 1)
                        Responsedata.Add(Retdata)

                    End If
                End If


            Next


            Return Responsedata
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl(), ex, "", "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Shifts every character code by 10. It shifts up when the mode is "E" and down for any other
    ''' mode, so applying "E" and then another mode restores the input.
    ''' </summary>
    Private Shared Function Encript(sPassword As String, Optional sMode As String = "E") As String
        Dim q As String
        Dim i As Integer

        q = ""
        For i = 1 To Len(sPassword)
            If sMode = "E" Then
                q = q & Chr(Asc(Mid(sPassword, i, 1)) + 10)
            Else
                q = q & Chr(Asc(Mid(sPassword, i, 1)) - 10)
            End If
        Next i

        Encript = q
    End Function
    ''' <summary>
    ''' Builds one acceptance record per entry and passes them all to AcceptSample in a single call.
    ''' When the hospital requires accept authorization ("Y"), the user is validated from the
    ''' username and password sent with the data; otherwise the session user is used. Either way,
    ''' the user must hold the Process right for SAMPLEACCEPTFROM_SAMPCOLL in module LR.
    ''' </summary>
    <WebMethod()>
    Public Shared Function UpdateAccept(Data As List(Of Dictionary(Of String, String)), Worklist As String) As String
        Dim _genFn As New GenFunction
        Dim _userlevelBuss As New UserProfileBLL()
        Dim UserRights As UserRightsDto
        Dim Result As String = ""
        Try
            Dim UserCode As String = ""
            Dim password As String = ""
            Dim UserName As String = ""
            Dim AcceptSamplelist As New List(Of SampleCollectionDto)

            Dim ObjSampBll As New SampleCollectionBLL
            Dim SampAuth As String = ObjSampBll.GetSampleAcceptAutorization(HttpContext.Current.Session("HoCode").ToString())
            If SampAuth = "Y" Then

                Dim ReslvUsername As List(Of String) = Data.Where(Function(c)
                                                                       Return c("Username") <> ""
                                                                   End Function).[Select](Function(d)
                                                                                              Return d("Username")
                                                                                          End Function).Distinct().ToList()

                ' If no entry carries a username, indexing the empty list throws and the outer
                ' handler returns "Error".
                If (ReslvUsername(0) <> "") Then
                    UserName = ReslvUsername(0)
                    ' The first distinct non-empty password in the batch is used together with the
                    ' username.
                    password = Data.Where(Function(c)
                                              Return c("Password") <> ""
                                          End Function).[Select](Function(d)
                                                                     Return d("Password")
                                                                 End Function).Distinct()(0)
                    Try
                        UserCode = _userlevelBuss.ValidateUser(UserName, password, True)
                    Catch ex As Exception
                        ' A validation failure returns the exception text itself to the caller
                        ' instead of "Error".
                        Return ex.Message
                    End Try
                End If
            Else
                UserCode = HttpContext.Current.Session("UserCode")
                UserName = HttpContext.Current.Session("UserName").ToUpper()
            End If
            UserRights = _userlevelBuss.GetUserRightsByUniqueid(UserCode, "LR", "SAMPLEACCEPTFROM_SAMPCOLL", HttpContext.Current.Session("HoCode"))
            If Not UserRights.Process Then
                Return "You have no Right"
            End If


            For Each model In Data
                Dim objSamplecoll As New SampleCollectionDto
                objSamplecoll.BillSlno = model("BmcSlno").ToString()
                objSamplecoll.BillCnt = model("Bmccnt").ToString()

                ' Work list fields are sent only when Worklist is "Y"; otherwise both are blank
                ' strings.
                If Worklist = "Y" Then
                    objSamplecoll.LastNo = model("LastNo").ToString()
                    objSamplecoll.WorkListNo = model("WorkListNo").ToString()
                Else
                    objSamplecoll.LastNo = ""
                    objSamplecoll.WorkListNo = ""
                End If

                objSamplecoll.MainPdCode = model("Pdcode").ToString()
                objSamplecoll.SubPdCode = model("Pdsubcode").ToString()
                objSamplecoll.SampleNo = model("SmcSlno").ToString()
                objSamplecoll.WorkGroupCode = model("WorkGroupCode").ToString()
                objSamplecoll.UserCode = UserCode
                objSamplecoll.UserName = UserName
                ' Every record carries the session hospital code, so a batch is always accepted
                ' under the current hospital.
                objSamplecoll.MultiHospitalCode = HttpContext.Current.Session("HoCode").ToString()
                AcceptSamplelist.Add(objSamplecoll)
            Next
            Dim ObjSampcolBS As New SampleCollectionBLL
            Dim ReturnVal As Object = ObjSampcolBS.AcceptSample(AcceptSamplelist)
            ' "Success" or "Error" reflects a Boolean result. Any other return type leaves Result
            ' empty, and the empty string is returned.
            If TypeOf (ReturnVal) Is Boolean Then
                If ReturnVal Then
                    Result = "Success"
                Else
                    Result = "Error"
                End If
            End If
            Return Result
        Catch ex As Exception
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " + ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl(), ex, "", "")
            Result = "Error"
            Return Result
        End Try
    End Function
End Class
