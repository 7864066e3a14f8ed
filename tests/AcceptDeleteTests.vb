''' <summary>Delete sample numbers and accept samples, through the page methods.</summary>
Public Class AcceptDeleteTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so every test gets its own TestSite
    ''' and the constructor's numbering and sign-in run again before it.
    ''' </summary>
    Private ReadOnly site As New TestSite

    ''' <summary>Numbers bill 1's lines as Generate does: SGOT and SGPT share S1001, FBS takes F1002.</summary>
    Public Sub New()
        ' Each row is (BillCnt, SubPdCode, SampleNogenerationChar): l(0) becomes the line count,
        ' l(1) the sub-test code and l(2) the character that prefixes the sample number.
        Dim lines = {({"1", "SGOT", "S"}), ({"2", "SGPT", "S"}), ({"3", "FBS", "F"})}.Select(Function(l) New SampleCollectionDto With {.BillSlno = "1", .BillCnt = l(0),
            .SubPdCode = l(1), .SampleNogenerationChar = l(2), .UserCode = "U001", .DestinationOutlet = "LB1", .OutsideTest = "N", .OutsideTestRemarks = ""}).ToList()
        ' Every later assertion on S1001 and F1002 depends on this generation succeeding, so a
        ' failure here stops the test before any page call is made.
        Assert.True(New SampleCollectionBLL().GenerateMutliSampleNumber(lines))
        site.SignIn()
    End Sub

    ''' <summary>
    ''' Returns the first column of each row as text, in the query's own order; a query with no rows
    ''' gives an empty array.
    ''' </summary>
    Private Shared Function Column(ByVal sql As String) As String()
        Return TestSite.Query(sql).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
    End Function

    ''' <summary>
    ''' Builds the record DeleteEntry expects for one line of bill 1. MainPdCode, SubPdCode and
    ''' SampleName all carry the sub-test code, and only the count, code and sample number vary
    ''' between calls.
    ''' </summary>
    Private Shared Function Deletion(ByVal cnt As String, ByVal subCode As String, ByVal sampleNo As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"BillSlno", "1"}, {"MainPdCode", subCode}, {"SubPdCode", subCode}, {"BillCnt", cnt}, {"SampleNo", sampleNo},
            {"Remarks", "haemolysed"}, {"PatientName", "Arun Nair"}, {"PatientID", "PT000101"}, {"Sampledate", "16/12/2026 09:05:00 AM"}, {"SampleName", subCode}}
    End Function

    ''' <summary>
    ''' Builds the record UpdateAccept expects for one line. LastNo 101 and WorkListNo BC101 are the
    ''' values GenerateWorkNo hands out for WG1, and empty user and password are used while
    ''' acceptance authorisation is off.
    ''' </summary>
    Private Shared Function Acceptance(ByVal cnt As String, ByVal subCode As String, ByVal sampleNo As String, ByVal user As String, ByVal password As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"BmcSlno", "1"}, {"Bmccnt", cnt}, {"Pdcode", subCode}, {"Pdsubcode", subCode}, {"SmcSlno", sampleNo},
            {"WorkGroupCode", "WG1"}, {"LastNo", "101"}, {"WorkListNo", "BC101"}, {"Username", user}, {"Password", password}}
    End Function

    <Fact>
    Public Sub DeleteEntryFreesTheLinesAndRecordsTheDeletion()
        ' One wrong sample number and nothing of the call is deleted.
        Assert.Equal("Failure", site.PageMethod("DeleteEntry", New With {.Data = {Deletion("3", "FBS", "F1002"), Deletion("1", "SGOT", "X9")}}))
        ' All three lines are still present after the failed call, so the valid FBS entry sent
        ' alongside the wrong X9 number was not deleted either.
        Assert.Equal(3, Column("SELECT smc_slno FROM sample_collection").Length)
        ' Sent alone with its real number F1002, the FBS line is deleted.
        Assert.Equal("Success", site.PageMethod("DeleteEntry", New With {.Data = {Deletion("3", "FBS", "F1002")}}))
        ' The two serum lines that share S1001 remain, in bmc_cnt order.
        Assert.Equal({"SGOT", "SGPT"}, Column("SELECT smc_tscpdcode FROM sample_collection ORDER BY bmc_cnt"))
        ' The deletion row keeps the line's count, code and number together with the remarks, the
        ' user, the caller's address (loopback from the test client) and the patient and sample
        ' details sent in the call.
        Assert.Equal({"3|FBS|F1002|haemolysed|U001|127.0.0.1|PT000101|Arun Nair|FBS"},
                     Column("SELECT concat_ws('|', bmc_cnt, smc_tscpdcode, smc_slno, sdc_remarks, sdc_user, sdc_machine, pt_no, ptc_name, sdc_samplename) FROM sample_deletion"))
        ' The freed line can be generated again.
        site.TickBills("000101")
        ' The FBS line shows [x] again rather than the [-] that a numbered line shows, which means
        ' it can be numbered again.
        Assert.EndsWith("Fasting Blood Sugar 2H Red Top [x]", site.TestRows().Last())
    End Sub

    <Fact>
    Public Sub GenerateWorkNoGivesEachWorkGroupItsNextNumber()
        ' WorkListNo is sent as a fixed N. The reply is told apart only by WorkGroupCode.
        Dim entry = Function(group As String) New Dictionary(Of String, String) From {{"WorkListNo", "N"}, {"WorkGroupCode", group}}
        ' The page method's JSON comes back as an ArrayList of dictionaries. Each one is flattened
        ' to Code=LastNo/LastInt so that a whole reply can be compared in one assertion.
        Dim numbers = CType(site.PageMethod("GenerateWorkNo", New With {.Data = {entry("WG1"), entry("WG2"), entry("WG1")}}), ArrayList).Cast(Of Dictionary(Of String, Object)) _
            .Select(Function(d) d("Code") & "=" & d("LastNo") & "/" & d("LastInt")).ToArray()
        ' Three requests, two of them for WG1, give two entries, one for each distinct group. For
        ' example, WG1 gets BC101 and its integer 101, and WG2 gets HM201.
        Assert.Equal({"WG1=BC101/101", "WG2=HM201/201"}, numbers)
    End Sub

    <Fact>
    Public Sub UpdateAcceptAcceptsTheLinesAndMovesTheLastNumberOn()
        ' Both lines share sample S1001. With Worklist Y, the work list number is also written
        ' onto the accepted lines.
        Assert.Equal("Success", site.PageMethod("UpdateAccept", New With {.Data = {Acceptance("1", "SGOT", "S1001", "", ""), Acceptance("2", "SGPT", "S1001", "", "")}, .Worklist = "Y"}))
        ' FBS was not sent, so it stays N. concat_ws skips its null columns, which is why its row
        ' ends after N.
        Assert.Equal({"SGOT|Y|U001|WG1|BC101", "SGPT|Y|U001|WG1|BC101", "FBS|N"},
                     Column("SELECT concat_ws('|', smc_tscpdcode, smc_accepted, smc_acceptuser, wg_code, smc_worklistno) FROM sample_collection ORDER BY bmc_cnt"))
        ' The group's last number is left at the 101 sent in LastNo.
        Assert.Equal({"101"}, Column("SELECT wgn_lastno FROM work_group WHERE wg_code = 'WG1'"))
        ' An accepted line is not accepted twice.
        Assert.Equal("Error", site.PageMethod("UpdateAccept", New With {.Data = {Acceptance("1", "SGOT", "S1001", "", "")}, .Worklist = "N"}))
    End Sub

    <Fact>
    Public Sub WithAuthorizationOnTheAcceptingUserMustSignAndHoldTheRight()
        ' This switches on acceptance authorisation for every hospital row. From now on
        ' UpdateAccept checks the supplied credentials.
        TestSite.Execute("UPDATE hospital SET hoc_sampacceptauth = 'Y'")
        ' A wrong password is refused before any right is checked.
        Assert.Equal("Invalid user name or password", site.PageMethod("UpdateAccept", New With {.Data = {Acceptance("3", "FBS", "F1002", "labuser", "wrong")}, .Worklist = "N"}))
        ' These credentials are valid but lack the acceptance right, so the call gets a different
        ' message.
        Assert.Equal("You have no Right", site.PageMethod("UpdateAccept", New With {.Data = {Acceptance("3", "FBS", "F1002", "opuser", "op123")}, .Worklist = "N"}))
        ' Neither refused call changed the line.
        Assert.Equal({"N"}, Column("SELECT smc_accepted FROM sample_collection WHERE bmc_cnt = 3"))
        Assert.Equal("Success", site.PageMethod("UpdateAccept", New With {.Data = {Acceptance("3", "FBS", "F1002", "labuser", "lab123")}, .Worklist = "N"}))
        ' The trailing '' adds a final separator. A null smc_worklistno is skipped and gives
        ' Y|U001|, while an empty string would give Y|U001||, so Worklist N leaves the column
        ' null.
        Assert.Equal({"Y|U001|"}, Column("SELECT concat_ws('|', smc_accepted, smc_acceptuser, smc_worklistno, '') FROM sample_collection WHERE bmc_cnt = 3"))
    End Sub
End Class
