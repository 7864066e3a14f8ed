Imports System.Web.UI.HtmlControls

''' <summary>
''' The print view of the collected samples that btnPrint_ServerClick put in Session("SampleData"): the rows of
''' the bills (BMC_SLNO) in BillNo, as a table (Page=SamplePrintNew) or as plain text lines (Page=SampleDosPrint).
''' </summary>
Partial Public Class ResultPrintPreview
    Inherits System.Web.UI.Page

    Protected WithEvents divSamples As HtmlGenericControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Call New GenFunction().CheckSession()
        Dim bills() As String = If(Request("BillNo"), "").Split(","c)
        Dim sample As DataTable = TryCast(Session("SampleData"), DataTable)
        Dim rows = If(sample Is Nothing, New DataRow() {}, sample.Select().Where(Function(r) bills.Contains(r("BMC_SLNO").ToString())).ToArray())
        Dim line = Function(r As DataRow) {r("SMC_SLNO").ToString(), r("SAMPLE").ToString(), r("SUB").ToString(), CDate(r("SMC_DATE")).ToString("dd/MM/yyyy hh:mm tt", Globalization.CultureInfo.InvariantCulture)}
        If Request("Page") = "SampleDosPrint" Then
            divSamples.InnerHtml = "<pre>" & HttpUtility.HtmlEncode(String.Join(vbCrLf, rows.Select(Function(r) String.Format("{0,-12} {1,-15} {2,-30} {3}", line(r))))) & "</pre>"
        Else
            divSamples.InnerHtml = "<table><tr><th>Sample No</th><th>Sample</th><th>Test</th><th>Date</th></tr>" &
                String.Concat(rows.Select(Function(r) "<tr><td>" & String.Join("</td><td>", line(r).Select(Function(v) HttpUtility.HtmlEncode(v))) & "</td></tr>")) & "</table>"
        End If
    End Sub
End Class
