''' <summary>Pick bills: the tests table, the collected and acceptance grids.</summary>
Public Class PickBillTests
    Private ReadOnly site As New TestSite

    <Fact>
    Public Sub TickingBillsShowsTheirTestLines()
        site.SignIn()
        site.TickBills("000101")
        site.TickBills("000101", "000103")
        ' The bills come by serial, highest first; a post-test line waits for a sample of its bill.
        Assert.Equal({"Bill# 000103 Patient ID PT000103 - Charles Joseph",
                      "1 Serum Fasting Blood Sugar Fasting Blood Sugar 2H Red Top [x]",
                      "2 Serum Post Prandial Blood Sugar Post Prandial Blood Sugar 2H Red Top [ ]",
                      "3 Urine Urine Routine Urine Routine 3H Urine Cup [x]",
                      "Bill# 000101 Patient ID PT000101 - Arun Nair",
                      "4 Serum Liver Function Test Sgot 4H Red Top [x]",
                      "5 Serum Liver Function Test Sgpt 4H Red Top [x]",
                      "6 Serum Fasting Blood Sugar Fasting Blood Sugar 2H Red Top [x]"}, site.TestRows())
        Assert.Matches("id=""txtlocation_4""[^>]*value=""Main Lab""", site.Html)
        ' Drawn afresh for the bills ticked now: line 1 keeps no value of the grid drawn before.
        Assert.Matches("id=""hidsubpdcode_1"" type=""hidden"" value=""FBS""", site.Html)
        Assert.Matches("id=""hidbmc_slno_1"" type=""hidden"" value=""3""", site.Html)
        ' The header carries the patient's last visit and doctor for the allergy image.
        Assert.Contains("data-ptno='PT000103' data-VisitNo='V0001'", site.Html)
        Assert.Contains("data-DoCode='D01'", site.Html)
        Assert.DoesNotContain("Consolidate bill", site.Html)
        ' A patient's name or a test's name stored with markup shows as text, in the bill list and the tests table.
        TestSite.Execute("UPDATE patient SET ptc_name = '<i>Arun</i>' WHERE pt_no = 'PT000101'; UPDATE procedure SET pdc_desc = '<i>LFT</i>' WHERE pd_code = 'LFT'")
        site.SignIn()
        site.TickBills("000101")
        Assert.DoesNotMatch("(?i)<i>", site.Html)
        Assert.Contains("&lt;i&gt;Arun&lt;/i&gt;", site.Html)
    End Sub

    <Fact>
    Public Sub GroupWiseViewCollapsesASubGroupAndMarksABillWithASubTestTwice()
        TestSite.Execute("UPDATE lab_parameter SET lpc_groupwiseview = 'Y'")
        site.SignIn()
        site.TickBills("000101", "000104", "000105")
        Assert.Equal({"Bill# 000105 Patient ID PT000105 - Eldho Varghese",
                      "1 Whole Bloo... Complete Blood Count 90M Lavender T... [x]",
                      "2 Whole Bloo... Complete Blood Count 90M Lavender T... [x]",
                      "3 Whole Bloo... Complete Blood Count 90M Lavender T... [ ]",
                      "4 Whole Bloo... Complete Blood Count 90M Lavender T... [ ]",
                      "Bill# 000104 Patient ID PT000104 - Divya Pillai",
                      "5 Serum Liver Function Test 4H Red Top [x]",
                      "6 Serum Health Package 2H Red Top [x]",
                      "Bill# 000101 Patient ID PT000101 - Arun Nair",
                      "7 Serum Fasting Blood Sugar 2H Red Top [x]",
                      "8 Serum Liver Function Test 4H Red Top [x]",
                      "9 Serum Liver Function Test 4H Red Top [x]"}, site.TestRows())
        Assert.Matches("id=""hdnsbgrptest_5"" type=""hidden"" value=""Y""", site.Html)
        ' Only the bill with a sub-test twice offers to collect it alone.
        Assert.Equal({"000105"}, Regex.Matches(site.Html, "BtnSingleCollection_\d+""[^>]*data-bmno=""(\d+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray())
    End Sub

    <Fact>
    Public Sub AnOutpatientCreditBillWithoutConsolidatedBillWarns()
        site.SignIn()
        site.TickBills("000107")
        Assert.DoesNotContain("Consolidate bill", site.Html)
        site.TickBills("000105")
        Assert.Contains("ShowError('Warning','Consolidate bill is not generated.');", site.Html)
        ' With the parameter on, collection waits for the consolidated bill.
        TestSite.Execute("UPDATE lab_setting SET value = 'Y'")
        site.TickBills("000105")
        Assert.Contains("Consolidate bill is not generated.please generate the bill to continue.", site.Html)
        Assert.Matches("id=""DoctorContentPlaceHolder_btnTempButton""[^>]*disabled=""disabled""", site.Html)
    End Sub

    <Fact>
    Public Sub TheAcceptanceGridHoldsCollectedLinesOfTheOutletNotYetAccepted()
        TestSite.Execute("INSERT INTO sample_collection (bmc_slno, bmc_cnt, smc_tscpdcode, smc_slno, smc_date, smc_user, smc_outlet, smc_accepted) VALUES " &
                         "(1, 1, 'SGOT', 'S1', now(), 'U001', 'LB1', 'N'), (1, 2, 'SGPT', 'S1', now(), 'U001', 'LB2', 'N'), (1, 3, 'FBS', 'F2', now(), 'U001', 'LB1', 'Y')")
        Dim bll As New SampleCollectionBLL
        Assert.Equal(3, bll.GetMutliSampleCollectionData("'1'").Rows.Count)
        Dim rows = bll.GetMultiSampleCollectionDataForAcceptance("'1','2'", "LB1", "H01").Rows
        Assert.Equal({"SGOT"}, rows.Cast(Of DataRow).Select(Function(r) r("SMC_TSCPDCODE").ToString()).ToArray())
        Assert.Equal("SGOT", rows(0)("SUB"))
        Assert.Empty(bll.GetMultiSampleCollectionDataForAcceptance("'1'", "LB1", "H02").Rows)
    End Sub
End Class
