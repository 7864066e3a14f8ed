Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Each method opens its own connection through Db. The list-taking writers
    ''' (GenerateMutliSampleNumber, AcceptSample, DeleteSampleNumber) and SaveBarCodeData each do
    ''' all their work in one transaction that is committed only after the last item. A Return False
    ''' or an exception before Commit leaves it uncommitted, and disposing it rolls back every row
    ''' already written.
    ''' </summary>
    Public Class SampleCollectionBLL

        ''' <summary>Y when accepting samples asks for a user name and password.</summary>
        Public Function GetSampleAcceptAutorization(ByVal hoCode As String) As String
            ' A hospital with no row gives N; a NULL column comes back as DBNull, which If keeps,
            ' so its ToString gives "".
            Return If(Db.Scalar("SELECT hoc_sampacceptauth FROM hospital WHERE ho_code = @p0", hoCode), "N").ToString()
        End Function

        ''' <summary>One row per bill of the date range (both days included) holding lab procedures, narrowed by
        ''' each filter that is not empty. nsCodes narrows inpatient bills to those nursing stations, pgCodes
        ''' keeps bills with a procedure of those groups, ipop is I, O or ALL.</summary>
        Public Function GetCurrentDayBill(ByVal patientNo As String, ByVal hoCode As String, ByVal deptCode As String, ByVal nsCodes As String, ByVal pgCodes As String,
                                          ByVal fromDate As Date, ByVal toDate As Date, ByVal labOnly As String, ByVal billNo As String, ByVal patientName As String,
                                          ByVal ipop As String, ByVal serviceNo As String, ByVal mobileNo As String, ByVal externalClinic As String, ByVal referral As String) As DataTable
            ' The range is made half-open: with toDate on the 5th the test is bmd_date < the 6th
            ' at midnight, so bills at any hour of the last day count. pgCodes and nsCodes become
            ' text arrays through Db.Values, and an empty array switches that filter off. The text
            ' filters go through Unquote, and "" switches them off. TSC_URGENT is H when any test
            ' line of the bill is marked H, else NULL.
            Return Db.Query("SELECT b.bmc_ipop AS opip, b.bmc_ipop, b.bm_no AS billno, b.bmc_slno AS billslno, b.bmd_date AS billdate, b.bmc_cacr AS billtype, " &
                            "b.pt_no AS ptno, p.ptc_name AS ptname, p.ptc_pttype, b.bmc_er, b.bmc_ptcode, p.ptn_vldiseases AS vl_diseases, p.ptn_cndiseases AS cn_diseases, " &
                            "(SELECT max(t.tsc_urgent) FROM bill_test t WHERE t.bmc_slno = b.bmc_slno AND t.tsc_urgent = 'H') AS tsc_urgent, n.nsc_desc AS nurstations " &
                            "FROM bill b JOIN patient p ON p.pt_no = b.pt_no LEFT JOIN nursing_station n ON n.ns_code = b.ns_code " &
                            "WHERE b.ho_code = @p0 AND b.bmd_date >= @p1 AND b.bmd_date < @p2 " &
                            "AND EXISTS (SELECT 1 FROM bill_test t JOIN procedure d ON d.pd_code = t.pd_code WHERE t.bmc_slno = b.bmc_slno AND (cardinality(@p3) = 0 OR d.pg_code = ANY(@p3))) " &
                            "AND (cardinality(@p4) = 0 OR b.bmc_ipop <> 'I' OR b.ns_code = ANY(@p4)) " &
                            "AND (@p5 = '' OR upper(b.pt_no) = upper(@p5)) AND (@p6 = '' OR b.bm_no = @p6) AND (@p7 = '' OR p.ptc_name ILIKE '%' || @p7 || '%') " &
                            "AND (@p8 IN ('', 'ALL') OR b.bmc_ipop = @p8) AND (@p9 = '' OR p.ptc_servno = @p9) AND (@p10 = '' OR p.ptc_mobile = @p10) " &
                            "ORDER BY b.bmd_date DESC",
                            hoCode, fromDate.Date, toDate.Date.AddDays(1), Db.Values(pgCodes), Db.Values(nsCodes), Unquote(patientNo), Unquote(billNo),
                            Unquote(patientName), If(ipop, ""), Unquote(serviceNo), Unquote(mobileNo))
        End Function

        ''' <summary>Runs the named database function with args; an empty name runs nothing.</summary>
        Public Function ExecuteLabProcedure(ByVal name As String, ByVal args As String) As Object
            ' In VB a Nothing string equals "", so Nothing also returns "" without opening a
            ' connection.
            If name = "" Then Return ""
            ' args goes in as the single parameter p0. As a stored-procedure command the named
            ' function is called with that one value, and ExecuteScalar gives the first column of
            ' its first row.
            Using conn = Db.Open(), cmd = Db.Command(conn, name, New Object() {args})
                cmd.CommandType = CommandType.StoredProcedure
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>One row per test line of the bills; with groupWiseView Y the lines of one sub-group
        ''' (TSC_MAIN_PDCODESUB) come together.</summary>
        Public Function GetBillDetailsByBillNos(ByVal billNos As String, ByVal billSlnos As String, ByVal hoCode As String, ByVal pgCodes As String, ByVal groupWiseView As String) As DataTable
            ' billSlnos must list at least one bill, since an empty array matches no row; billNos
            ' and pgCodes narrow only when not empty. Ages are taken at the bill date, not today.
            ' SMC_SLNO and SMC_DATE are NULL for a line not yet collected. With groupWiseView
            ' other than Y the CASE is NULL on every row, so lines keep BMC_CNT order within the
            ' bill.
            Return Db.Query("SELECT b.bm_no, b.bmc_slno, t.bmc_cnt, b.bmd_date, b.bmc_ipop, b.bmc_cacr, b.pt_no, p.prefix, p.ptc_name, p.ptc_sex, " &
                            "date_part('year', age(b.bmd_date::date, p.ptd_dob))::int AS ptn_yearage, date_part('month', age(b.bmd_date::date, p.ptd_dob))::int AS ptn_monthage, " &
                            "date_part('day', age(b.bmd_date::date, p.ptd_dob))::int AS ptn_dayage, t.pd_code, m.pdc_desc AS main, g.pdc_desc AS main2, m.pdc_alias AS mainalias, " &
                            "t.tsc_main_pdcodesub, t.tsc_pdcodesub, s.pdc_desc AS sub, st.smc_desc AS sample, st.sm_code, st.smc_samplechar, pg.pg_sampch, pg.pgc_alias, " &
                            "pg.pgn_defabarcodeqty, s.pdc_barcodechar, s.pdc_posttest, s.pdn_duration AS duration, s.pdc_durtype AS dur_type, c.ppc_container, " &
                            "s.lb_code AS laboutlet, o.lbc_name AS laboutname, t.tsc_testoutside, t.tsc_testoutsideremarks, b.bmc_remark AS billremark, sc.smc_slno, sc.smc_date, " &
                            "CASE WHEN t.pd_code <> t.tsc_main_pdcodesub THEN 'Y' ELSE '' END AS sbgrptest " &
                            "FROM bill b JOIN bill_test t ON t.bmc_slno = b.bmc_slno JOIN patient p ON p.pt_no = b.pt_no JOIN procedure m ON m.pd_code = t.pd_code " &
                            "JOIN procedure s ON s.pd_code = t.tsc_pdcodesub JOIN procedure g ON g.pd_code = t.tsc_main_pdcodesub LEFT JOIN procedure_group pg ON pg.pg_code = m.pg_code " &
                            "LEFT JOIN sample_type st ON st.sm_code = s.sm_code LEFT JOIN container c ON c.pp_code = s.pp_code LEFT JOIN lab_outlet o ON o.lb_code = s.lb_code " &
                            "LEFT JOIN sample_collection sc ON sc.bmc_slno = t.bmc_slno AND sc.bmc_cnt = t.bmc_cnt " &
                            "WHERE b.ho_code = @p0 AND b.bmc_slno::text = ANY(@p1) AND (cardinality(@p2) = 0 OR b.bm_no = ANY(@p2)) AND (cardinality(@p3) = 0 OR m.pg_code = ANY(@p3)) " &
                            "ORDER BY b.bmc_slno, CASE WHEN @p4 = 'Y' THEN t.tsc_main_pdcodesub END, t.bmc_cnt",
                            hoCode, Db.Values(billSlnos), Db.Values(billNos), Db.Values(pgCodes), If(groupWiseView, ""))
        End Function

        ''' <summary>Per bill: its consolidated bill (OPC_SLNO, null without one), bill type and emergency flag.</summary>
        Public Function GetBillDetailsParam(ByVal billSlnos As String, ByVal hoCode As String) As DataTable
            ' A bill without a consolidated bill still appears with OPC_SLNO NULL; one with
            ' several consolidated rows appears once per row.
            Return Db.Query("SELECT cb.opc_slno, b.bmc_cacr, b.bmc_er FROM bill b LEFT JOIN consolidated_bill cb ON cb.bmc_slno = b.bmc_slno " &
                            "WHERE b.ho_code = @p0 AND b.bmc_slno::text = ANY(@p1) ORDER BY b.bmc_slno", hoCode, Db.Values(billSlnos))
        End Function

        Private Const CollectedLines As String = "SELECT sc.smc_slno, sc.bmc_slno, sc.bmc_cnt, t.pd_code, sc.smc_tscpdcode, s.pdc_desc AS sub, st.smc_desc AS sample, " &
            "sc.smc_date, sc.smc_marked, t.tsc_entered FROM sample_collection sc JOIN bill_test t ON t.bmc_slno = sc.bmc_slno AND t.bmc_cnt = sc.bmc_cnt " &
            "JOIN bill b ON b.bmc_slno = sc.bmc_slno JOIN procedure s ON s.pd_code = sc.smc_tscpdcode LEFT JOIN sample_type st ON st.sm_code = s.sm_code " &
            "WHERE sc.bmc_slno::text = ANY(@p0) "

        ''' <summary>The collected lines of those bills.</summary>
        Public Function GetMutliSampleCollectionData(ByVal bmcSlnos As String) As DataTable
            ' CObj keeps the String array as one parameter. Passed bare to the ParamArray, its
            ' items would be spread out as @p0, @p1 and so on.
            Return Db.Query(CollectedLines & "ORDER BY sc.bmc_slno, sc.bmc_cnt", CObj(Db.Values(bmcSlnos)))
        End Function

        ''' <summary>The collected lines of those bills bound for the outlet and not yet accepted.</summary>
        Public Function GetMultiSampleCollectionDataForAcceptance(ByVal bmcSlnos As String, ByVal outlet As String, ByVal hoCode As String) As DataTable
            ' Here the array is one of several arguments, so it stays a single parameter without
            ' CObj. SMC_ACCEPTED = 'N' drops lines already accepted.
            Return Db.Query(CollectedLines & "AND sc.smc_outlet = @p1 AND b.ho_code = @p2 AND sc.smc_accepted = 'N' ORDER BY sc.bmc_slno, sc.bmc_cnt", Db.Values(bmcSlnos), outlet, hoCode)
        End Function

        ''' <summary>The work groups of the outlet per test (PD_CODE).</summary>
        Public Function GetWorkGroupDetails(ByVal hoCode As String, ByVal outlet As String) As DataTable
            ' A test in several work groups of the outlet gives one row per group.
            Return Db.Query("SELECT wt.pd_code, w.wg_code, w.wgc_desc FROM work_group_test wt JOIN work_group w ON w.wg_code = wt.wg_code " &
                            "WHERE w.ho_code = @p0 AND w.lb_code = @p1 ORDER BY wt.pd_code, w.wgc_desc", hoCode, outlet)
        End Function

        Public Function GetWorkNo(ByVal hoCode As String, ByVal outlet As String) As DataTable
            Return Db.Query("SELECT wg_code, wgc_startchar, wgn_lastno FROM work_group WHERE ho_code = @p0 AND lb_code = @p1 ORDER BY wg_code", hoCode, outlet)
        End Function

        ''' <summary>Gives each line a sample number: its character followed by the next running number, one number
        ''' for the lines of one bill with the same character; records the collection. All or nothing.</summary>
        Public Function GenerateMutliSampleNumber(ByVal lines As List(Of SampleCollectionDto)) As Boolean
            ' Only a PostgresException becomes False; other failures, such as a lost connection,
            ' still throw.
            Try
                Using conn = Db.Open(), tx = conn.BeginTransaction()
                    ' Keyed by BillSlno|character. A second line of bill 7 with character H reuses
                    ' H1042 instead of drawing again, while another bill or character draws its
                    ' own number.
                    Dim numbers As New Dictionary(Of String, String)
                    For Each line In lines
                        Dim key As String = line.BillSlno & "|" & line.SampleNogenerationChar
                        If Not numbers.ContainsKey(key) Then
                            ' One sequence serves every character, so numbers run on across them
                            ' (H1042, then U1043). nextval is not rolled back, so numbers drawn in
                            ' a failed call are skipped.
                            numbers(key) = line.SampleNogenerationChar & Db.Command(conn, "SELECT nextval('sample_no_seq')", New Object() {}).ExecuteScalar().ToString()
                        End If
                        ' Written into the caller's object, so lines keep their numbers even when
                        ' the call later returns False.
                        line.SampleNo = numbers(key)
                        ' The row is copied from the bill_test line matching serial, count and
                        ' sub-procedure, so exactly one must match. No match, for example a wrong
                        ' SubPdCode, fails the whole call. A Nothing Marked is stored as N.
                        If Db.Execute(conn, "INSERT INTO sample_collection (bmc_slno, bmc_cnt, smc_tscpdcode, smc_slno, smc_date, smc_marked, smc_user, smc_outlet, smc_machine) " &
                                   "SELECT bmc_slno, bmc_cnt, tsc_pdcodesub, @p2, now(), coalesce(@p3, 'N'), @p4, @p5, @p6 FROM bill_test WHERE bmc_slno::text = @p0 AND bmc_cnt::text = @p1 AND tsc_pdcodesub = @p7",
                                   line.BillSlno, line.BillCnt, line.SampleNo, line.Marked, line.UserCode, line.DestinationOutlet, line.MachineName, line.SubPdCode) <> 1 Then Return False
                        ' The outside-test flag and remarks go on the same bill line; a missing
                        ' line also gives False.
                        If Db.Execute(conn, "UPDATE bill_test SET tsc_testoutside = @p2, tsc_testoutsideremarks = @p3 WHERE bmc_slno::text = @p0 AND bmc_cnt::text = @p1",
                                      line.BillSlno, line.BillCnt, line.OutsideTest, line.OutsideTestRemarks) <> 1 Then Return False
                    Next
                    tx.Commit()
                End Using
                Return True
            Catch ex As Npgsql.PostgresException
                ' The transaction was disposed uncommitted when the exception left the Using
                ' block, so nothing of this call stays.
                Return False
            End Try
        End Function

        ''' <summary>Marks the lines accepted by the user with their work group and work number, and moves each
        ''' work group's last number on. All or nothing; True when every line was accepted.</summary>
        Public Function AcceptSample(ByVal lines As List(Of SampleCollectionDto)) As Boolean
            ' There is no Try here: a database error reaches the caller, and the transaction rolls
            ' back on dispose.
            Using conn = Db.Open(), tx = conn.BeginTransaction()
                For Each line In lines
                    ' SMC_ACCEPTED = 'N' makes a second acceptance of the same line touch no row,
                    ' so the call returns False and keeps nothing. An empty or Nothing WorkListNo
                    ' is stored as NULL.
                    If Db.Execute(conn, "UPDATE sample_collection SET smc_accepted = 'Y', smc_acceptuser = @p3, smc_acceptdate = now(), wg_code = @p4, smc_worklistno = NULLIF(@p5, '') " &
                                  "WHERE bmc_slno::text = @p0 AND bmc_cnt::text = @p1 AND smc_slno = @p2 AND smc_accepted = 'N'",
                                  line.BillSlno, line.BillCnt, line.SampleNo, line.UserCode, line.WorkGroupCode, If(line.WorkListNo, "")) <> 1 Then Return False
                    ' Val reads the leading number, so "15" gives 15, while "" or "A7" give 0 and
                    ' skip the update. greatest keeps WGN_LASTNO from going down: 15 arriving
                    ' after 17 leaves 17.
                    If Val(line.LastNo) > 0 Then
                        Db.Execute(conn, "UPDATE work_group SET wgn_lastno = greatest(wgn_lastno, @p1) WHERE wg_code = @p0", line.WorkGroupCode, CInt(Val(line.LastNo)))
                    End If
                Next
                tx.Commit()
            End Using
            Return True
        End Function

        ''' <summary>Takes the sample number off the lines and records each deletion with its remarks, user,
        ''' machine and patient. All or nothing.</summary>
        Public Function DeleteSampleNumber(ByVal lines As List(Of SampleCollectionDto)) As Boolean
            Using conn = Db.Open(), tx = conn.BeginTransaction()
                For Each line In lines
                    ' The record is copied from the collected row, keeping its sample number and
                    ' date, with MainPdCode going into PD_CODE. If the row is gone, for example
                    ' after an earlier deletion or with a wrong SampleNo, nothing is inserted and
                    ' the call returns False.
                    If Db.Execute(conn, "INSERT INTO sample_deletion (bmc_slno, bmc_cnt, pd_code, smc_tscpdcode, smc_slno, smc_date, sdc_remarks, sdc_user, sdc_username, sdc_machine, pt_no, ptc_name, sdc_samplename, sdc_appname) " &
                                  "SELECT sc.bmc_slno, sc.bmc_cnt, @p3, sc.smc_tscpdcode, sc.smc_slno, sc.smc_date, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11 FROM sample_collection sc " &
                                  "WHERE sc.bmc_slno::text = @p0 AND sc.bmc_cnt::text = @p1 AND sc.smc_slno = @p2",
                                  line.BillSlno, line.BillCnt, line.SampleNo, line.MainPdCode, line.Remarks, line.UserCode, line.UserName, line.MachineName,
                                  line.PatientID, line.PatientName, line.SampleName, line.AppName) <> 1 Then Return False
                    ' This must follow the insert, which reads the row this statement removes, so
                    ' every removed row has its deletion record.
                    Db.Execute(conn, "DELETE FROM sample_collection WHERE bmc_slno::text = @p0 AND bmc_cnt::text = @p1 AND smc_slno = @p2", line.BillSlno, line.BillCnt, line.SampleNo)
                Next
                tx.Commit()
            End Using
            Return True
        End Function

        ''' <summary>Queues the labels for the label printer; "" when stored, else the error text.</summary>
        Public Function SaveBarCodeData(ByVal labels As List(Of SampleCollectionPrintDto)) As String
            ' A PostgresException, such as a constraint violation, comes back as its message text;
            ' any other exception still throws.
            Try
                Using conn = Db.Open(), tx = conn.BeginTransaction()
                    For Each label In labels
                        ' A Nothing property goes in as NULL through Db.Command.
                        Db.Execute(conn, "INSERT INTO barcode_queue (bqc_sampleno, bqc_billno, bmc_slno, pt_no, bqc_ptname, bqc_age, bqc_gender, bqc_billtype, bqc_ptype, bqc_samplechar, " &
                                   "bqc_sampletype, bqd_sampledate, bqc_servno, bqc_docname, bqn_copies, bqc_user) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15)",
                                   label.SampleNo, label.Bilno, label.bmcslno, label.Ptno, label.Ptname, label.Age, label.Gender, label.BillType, label.PType, label.SampleChar,
                                   label.SampleType, label.SampleDate, label.ServiceNo, label.DocName, label.NoCopy, label.UserCode)
                    Next
                    tx.Commit()
                End Using
                Return ""
            Catch ex As Npgsql.PostgresException
                Return ex.MessageText
            End Try
        End Function

        ''' <summary>The callers double single quotes for SQL text; parameters take the plain value.</summary>
        Private Shared Function Unquote(ByVal value As String) As String
            ' Trims and turns each '' back into ', so O''Brien becomes O'Brien. Nothing becomes
            ' "", which the queries read as no filter.
            Return If(value, "").Trim().Replace("''", "'")
        End Function
    End Class
End Namespace
