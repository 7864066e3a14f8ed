''' <summary>Print the sample list and queue barcode labels.</summary>
Public Class PrintTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test has its own TestSite.
    ''' </summary>
    Private ReadOnly site As New TestSite

    ''' <summary>Numbers the lines (count, sub-test, character) of bill 3: FBS and PPBS serum, URE urine.</summary>
    Private Shared Sub CollectBillThree()
        ' Each row is (BillCnt, SubPdCode, SampleNogenerationChar). Each character is a different
        ' sample, so the running number advances for each one, and the lines become F1001, P1002
        ' and R1003.
        Dim lines = {({"1", "FBS", "F"}), ({"2", "PPBS", "P"}), ({"3", "URE", "R"})}.Select(Function(l) New SampleCollectionDto With {.BillSlno = "3", .BillCnt = l(0),
            .SubPdCode = l(1), .SampleNogenerationChar = l(2), .UserCode = "U001", .DestinationOutlet = "LB1", .OutsideTest = "N", .OutsideTestRemarks = ""}).ToList()
        ' The label tests read these numbers, so generation has to succeed before any of them
        ' runs.
        Assert.True(New SampleCollectionBLL().GenerateMutliSampleNumber(lines))
    End Sub

    ''' <summary>
    ''' Reads each queued label as one bar-separated row, in insertion order (bq_id).
    ''' </summary>
    Private Shared Function Labels() As String()
        Return TestSite.Query("SELECT concat_ws('|', bqc_sampleno, bqn_copies, bqc_age, bqc_billtype, bqc_gender, bqc_ptype, bqc_samplechar, bqc_sampletype, bqc_docname) FROM barcode_queue ORDER BY bq_id").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub PrintPreviewListsTheSampleNumbersOfTheBill()
        site.SignIn()
        site.TickBills("000101")
        site.Post("SampleCollection.aspx", "btSave", " Generate ")
        ' The print postback answers with script that opens the preview for bill serial 1, not for
        ' the printed number 000101.
        site.PostBack("btnPrint")
        Assert.Contains("PrintPreview('ResultPrintPreview.aspx?Page=SamplePrintNew&PrintStat=Y&BillNo=1');", site.Html)
        Dim preview As String = site.Get("ResultPrintPreview.aspx?Page=SamplePrintNew&PrintStat=Y&BillNo=1")
        ' One table row is written for each of the three numbered lines.
        Assert.Equal(3, Regex.Matches(preview, "<tr><td>[SF]100[12]</td><td>SERUM</td><td>(SGOT|SGPT|FASTING BLOOD SUGAR)</td>").Count)
        ' SampleDosPrint lays the same data out as spaced text instead of a table.
        Assert.Matches("F1002 +SERUM +FASTING BLOOD SUGAR", site.Get("ResultPrintPreview.aspx?Page=SampleDosPrint&PrintStat=Y&BillNo=1"))
        ' Bill 2's preview contains none of bill 1's numbers.
        Assert.DoesNotContain("S1001", site.Get("ResultPrintPreview.aspx?Page=SamplePrintNew&PrintStat=Y&BillNo=2"))
    End Sub

    <Fact>
    Public Sub BarCodePrintQueuesOneLabelEntryASample()
        CollectBillThree()
        site.SignIn()
        ' VisNo carries the bill serial already quoted, in the form a SQL IN list takes.
        Dim entry = Function(no As String, qty As String, type As String) New Dictionary(Of String, String) From {
            {"SampleNo", no}, {"PrintQty", qty}, {"BmcSlno", "3"}, {"VisNo", "'3'"}, {"sampletype", type}}
        ' An empty reply means the labels were queued. Each entry gives one queue row, with
        ' PrintQty as its number of copies.
        Assert.Equal("", site.PageMethod("BarCodePrint", New With {.SubData = {entry("F1001", "2", "SERUM"), entry("R1003", "1", "URINE")}}))
        Assert.Equal({"F1001|2|38Y|Cash|Male|OP|BIO(F)|SERUM|Dr. Asha Menon", "R1003|1|38Y|Cash|Male|OP|BIO(F)|URINE|Dr. Asha Menon"}, Labels())
    End Sub

    <Fact>
    Public Sub BarCodePrintGroupQueuesTheGroupsCopiesOfEachCollectedSample()
        CollectBillThree()
        site.SignIn()
        ' SubData is a quoted list of bill serials, and every collected sample on those bills is
        ' queued.
        Assert.Equal("", site.PageMethod("BarCodePrintGroup", New With {.SubData = "'3'"}))
        ' Each sample is queued twice, with one copy each time. The rows are sorted before
        ' comparison because their queue order is not asserted.
        Assert.Equal({"F1001|1|38Y|Cash|Male|OP|BIO(F)|SERUM|Dr. Asha Menon", "F1001|1|38Y|Cash|Male|OP|BIO(F)|SERUM|Dr. Asha Menon",
                      "P1002|1|38Y|Cash|Male|OP|BIO(P)|SERUM|Dr. Asha Menon", "P1002|1|38Y|Cash|Male|OP|BIO(P)|SERUM|Dr. Asha Menon",
                      "R1003|1|38Y|Cash|Male|OP|BIO(R)|URINE|Dr. Asha Menon", "R1003|1|38Y|Cash|Male|OP|BIO(R)|URINE|Dr. Asha Menon"}, Labels().OrderBy(Function(s) s).ToArray())
    End Sub

    ''' <summary>With LabResultBarcodeBasedonSample other than 0 in the site's web.config (set for this test
    ''' alone), an entry gives one label a sample group (SM_CODE) of the bill.</summary>
    <Fact>
    Public Sub BarCodePrintBySampleGroupGivesEachGroupItsOwnCharacters()
        CollectBillThree()
        ' Finds the site's web.config by going up two levels from the test binaries.
        Dim config As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src", "web.config")
        Dim original As String = IO.File.ReadAllText(config)
        ' The Finally block restores the original text even when the page call or an assertion
        ' throws, so later tests run on the usual setting.
        Try
            ' If the exact key-and-value text is not found, Replace leaves the file unchanged and
            ' the test runs on the setting as it is.
            WriteConfig(config, original.Replace("key=""LabResultBarcodeBasedonSample"" value=""0""", "key=""LabResultBarcodeBasedonSample"" value=""1"""))
            site.SignIn()
            Dim entry As New Dictionary(Of String, String) From {{"SampleNo", "F1001"}, {"PrintQty", "1"}, {"BmcSlno", "3"}, {"VisNo", "'3'"}, {"sampletype", "SERUM"}}
            Assert.Equal("", site.PageMethod("BarCodePrint", New With {.SubData = {entry}}))
        Finally
            WriteConfig(config, original)
        End Try
        ' Labels are read after the restore. F1001 is split by sample group, giving one label for
        ' FBS,PPBS and one for URE. There is one field fewer, because concat_ws drops the null
        ' sample type.
        Assert.Equal({"F1001|1|38Y|Cash|Male|OP|FBS,PPBS|Dr. Asha Menon", "F1001|1|38Y|Cash|Male|OP|URE|Dr. Asha Menon"}, Labels())
    End Sub

    ''' <summary>Writes the site's web.config and waits until the site has started again on it, which ends the
    ''' signed-in session.</summary>
    Private Sub WriteConfig(ByVal config As String, ByVal text As String)
        ' A signed-in session has to exist first, because losing it is how the restart is
        ' detected.
        site.SignIn()
        IO.File.WriteAllText(config & ".new", text)
        ' Writing to a side file and swapping it in with File.Replace means the site never reads a
        ' partly written config.
        IO.File.Replace(config & ".new", config, Nothing)
        ' Polls up to 100 times at 300 ms intervals, about 30 seconds in all. If the sign-in form
        ' never appears, the loop simply ends and the method returns.
        For i As Integer = 1 To 100
            Threading.Thread.Sleep(300)
            If site.Get("SampleCollection.aspx").Contains("name=""txtPassword""") Then Exit Sub
        Next
    End Sub
End Class
