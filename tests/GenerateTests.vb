''' <summary>Generate sample numbers.</summary>
Public Class GenerateTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so each test has its own TestSite.
    ''' </summary>
    Private ReadOnly site As New TestSite

    ''' <summary>
    ''' Lists code=number@outlet for each line of one bill in bmc_cnt order, or nothing when no line
    ''' is numbered. The serial is appended to the SQL as an integer.
    ''' </summary>
    Private Shared Function Numbers(ByVal billSlno As Integer) As String()
        Return TestSite.Query("SELECT smc_tscpdcode || '=' || smc_slno || '@' || smc_outlet FROM sample_collection WHERE bmc_slno = " & billSlno & " ORDER BY bmc_cnt").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
    End Function

    <Fact>
    Public Sub GeneratingNumbersTheTickedLinesOneNumberASampleCharacter()
        site.SignIn()
        site.TickBills("000101")
        ' hdnmaxduration is posted as 240 minutes, and the expiry time checked below is taken from
        ' it.
        site.Post("SampleCollection.aspx", "btSave", " Generate ", "hdnmaxduration", "240")
        Assert.Contains("ShowError('Info','Sample number generated successfully')", site.Html)
        ' Test caption numbering: the procedure's barcode character, else the sample type's.
        Assert.Equal({"SGOT=S1001@LB1", "SGPT=S1001@LB1", "FBS=F1002@LB1"}, Numbers(1))
        Assert.Equal({"Bill# 000101 Patient ID PT000101 - Arun Nair",
                      "1 Serum Liver Function Test Sgot 4H Red Top [-]",
                      "2 Serum Liver Function Test Sgpt 4H Red Top [-]",
                      "3 Serum Fasting Blood Sugar Fasting Blood Sugar 2H Red Top [-]"}, site.TestRows())
        ' The alternation accepts the value attribute either before or after the id, so the check
        ' holds whatever the attribute order.
        Assert.Matches("id=""txtSampleNo_1"" value=""S1001""|value=""S1001""[^>]*id=""txtSampleNo_1""", site.Html)
        Assert.Contains("$('#divExpTime').show();", site.Html)
        Assert.Contains("<div id=""divExpTime""", site.Html)
        ' The label is parsed with its exact invariant pattern. It has no seconds, so up to a
        ' minute is lost.
        Dim expected As Date = Date.ParseExact(site.Text("lblExpTime"), "ddd, dd-MMM-yyyy hh:mm tt", Globalization.CultureInfo.InvariantCulture)
        ' Truncation and the time taken by the request can leave the expiry up to about two
        ' minutes short of 240, hence the range 238 to 241.
        Assert.InRange((expected - Date.Now).TotalMinutes, 238, 241)
        ' The collected and acceptance grids and the label rows follow.
        Assert.Equal(2, Regex.Matches(site.Html, "id='txtsampleNo_\d+'").Count)
        ' The acceptance repeater's work group list offers WG1 first.
        Assert.Matches("RptAccept_ctl0\d_selWorkGroup_0""[^>]*>\s*<option value=""WG1"">BIOCHEMISTRY BENCH", site.Html)
    End Sub

    <Fact>
    Public Sub InGroupWiseViewATickedSubGroupNumbersEachOfItsSubTests()
        ' Switches on the group-wise view, in which a sub-group is ticked as one row.
        TestSite.Execute("UPDATE lab_parameter SET lpc_groupwiseview = 'Y'")
        site.SignIn()
        site.TickBills("000104")
        site.Post("SampleCollection.aspx", "btSave", " Generate ")
        Assert.Contains("ShowError('Info','Sample number generated successfully')", site.Html)
        ' Ticking the collapsed group still numbers each sub-test, the same way bill 1 is
        ' numbered.
        Assert.Equal({"SGOT=S1001@LB1", "SGPT=S1001@LB1", "FBS=F1002@LB1"}, Numbers(4))
        ' One hidden sample-number field is written for each of the three sub-tests.
        Assert.Equal(3, Regex.Matches(site.Html, "RptSample_ctl\d+_hidSmcSlno_\d+"" type=""hidden"" value=""[SF]100[12]""").Count)
    End Sub

    <Fact>
    Public Sub NothingTickedAsksForAProcedure()
        site.SignIn()
        site.TickBills("000101")
        ' The three line checkboxes are posted as Nothing, so no line is ticked and the page
        ' refuses to generate.
        site.Post("SampleCollection.aspx", "btSave", " Generate ", "ChkGenSlno_1", Nothing, "ChkGenSlno_2", Nothing, "ChkGenSlno_3", Nothing)
        Assert.Contains("ShowError('Error','Please select a procedure')", site.Html)
        Assert.Empty(Numbers(1))
    End Sub

    <Fact>
    Public Sub ALineWithoutTestLocationIsRefused()
        site.SignIn()
        ' Bill 000106 carries a line that has no test location.
        site.TickBills("000106")
        site.Post("SampleCollection.aspx", "btSave", " Generate ")
        Assert.Contains("ShowError('Warning','Test location cannot be blank ')", site.Html)
        Assert.Empty(Numbers(6))
    End Sub

    <Fact>
    Public Sub AFailingLineLeavesNoNumberOnAnyLineOfTheCall()
        ' Every line uses character S on bill 1, so only the line codes decide which lines match.
        Dim line = Function(cnt As String, subCode As String) New SampleCollectionDto With {.BillSlno = "1", .BillCnt = cnt, .SubPdCode = subCode,
            .SampleNogenerationChar = "S", .UserCode = "U001", .DestinationOutlet = "LB1", .OutsideTest = "N", .OutsideTestRemarks = ""}
        Dim bll As New SampleCollectionBLL
        Assert.False(bll.GenerateMutliSampleNumber(New List(Of SampleCollectionDto) From {line("1", "SGOT"), line("2", "HB")}))
        Assert.Empty(Numbers(1))
        ' Sent alone, the same SGOT line is numbered.
        Assert.True(bll.GenerateMutliSampleNumber(New List(Of SampleCollectionDto) From {line("1", "SGOT")}))
        ' A line that has its number already cannot take a second.
        Assert.False(bll.GenerateMutliSampleNumber(New List(Of SampleCollectionDto) From {line("2", "SGPT"), line("1", "SGOT")}))
        ' The refused call numbered nothing, so SGPT is still unnumbered and only SGOT has a
        ' number.
        Assert.Equal(1, Numbers(1).Length)
    End Sub
End Class
