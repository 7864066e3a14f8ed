#Region "Imports"
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports System.Threading.Thread
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Reflection
Imports System.Web.Services

#End Region

Partial Public Class LabResult_SampleCollection
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Variables"
    '=============== Variables ====================

#End Region ' End of Variables'

#Region "Functions for Batch"

    'SHOW THE PLACED PROCEDURE ONTO THE DASHBOARD
    Protected Sub btdummy_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btdummy.ServerClick
        ' LoadDetlRep is called before the repeater is scanned, so the checkboxes and hidden
        ' fields read below are whatever RptBillDetails holds once that call returns.
        LoadDetlRep()

        ' Each list below is built as single-quoted values, each followed by a comma, so that
        ' after trimming it can be dropped straight into an SQL-style IN list.
        Dim BillNos = ""
        Dim BillSlnos As String = ""
        Dim billno As String
        Dim icount As Integer = 0
        Dim chars As Char()
        Dim PatientNos As String = ""
        Dim SampleCollectionString As String
        billno = ""


        Dim i As Integer
        ' For each checked row, the hidden bill serial, bill number and patient number are wrapped
        ' in quotes with any embedded quote doubled. For example, checked rows holding 101 and O'K
        ' add "'101','O''K'," to the list.
        For i = 0 To RptBillDetails.Items.Count - 1
            If (CType(Me.RptBillDetails.Items(i).FindControl("chkItems"), HtmlInputCheckBox).Checked = True) Then
                icount = icount + 1
                BillSlnos = BillSlnos & "'" & _
                CType(Me.RptBillDetails.Items(i).FindControl("hidBillSlno"), HtmlInputHidden).Value.Replace("'", "''") & "',"
                BillNos = BillNos & "'" & _
                CType(Me.RptBillDetails.Items(i).FindControl("hidBillNo"), HtmlInputHidden).Value.Replace("'", "''") & "',"
                PatientNos = PatientNos & "'" & _
                CType(Me.RptBillDetails.Items(i).FindControl("hidPatientNo"), HtmlInputHidden).Value.Replace("'", "''") & "',"
            End If
        Next
        ' With nothing checked, the lists stay empty and the print and barcode buttons are hidden.
        ' The rest of the method still runs, using the empty lists.
        If icount = 0 Then
            btnPrint.Visible = False
            btnbarCode.Visible = False
        End If
        ' The comma array is the separator removed by TrimEnd, so "'101','102'," becomes
        ' "'101','102'"; an empty list stays empty.
        chars = New Char(0) {","}

        BillNos = BillNos.TrimEnd(chars)
        ' The quoted bill-number list is kept in a hidden input so it travels back with the next
        ' postback.
        Me.hidBillslno.Value = BillNos
        BillSlnos = BillSlnos.TrimEnd(chars)
        PatientNos = PatientNos.TrimEnd(chars)

        ' This is to set the ID to the Sample Collection Grid
        LoadSampleCollectionGrid(Me.hidbmcslno.Value)

        ' Both the grid load and the acceptance load are keyed on hidbmcslno as it stands at this
        ' point, not on the lists just built.
        LoadDataForAcceptance(Me.hidbmcslno.Value, LabOutlet)
        ' The accept button is shown only when the user-rights count for the
        ' sample-accept-from-collection right is positive. The count is looked up with the
        ' session's HoCode, UserCode and UserName.
        Dim intAccCount = New LabResultBLL().GetUserRightsCount(CStr(Session("HoCode")), CStr(Session("UserCode")), CStr(Session("UserName")), "LR", "S", "SAMPLEACCEPTFROM_SAMPCOLL")
        If intAccCount > 0 Then
            Me.btnAccept.Style.Add("display", "inline")
        End If
        ' This check runs after the rights check and overrides it. When AcceptanceRequired is Y or
        ' N the button is hidden whatever the rights count was, so only other values leave the
        ' rights result in effect.
        If AcceptanceRequired = "Y" Or AcceptanceRequired = "N" Then
            Me.btnAccept.Style.Add("display", "none")
        End If

        ' The returned setting picks the response when the consolidated bill is missing: Y locks
        ' the page, while any other non-null value only warns.
        SampleCollectionString = New LabResultBLL().GetSampleCollectParam() 'for enable/disable based on Bill creation.

        If Not IsNothing(SampleCollectionString) Then
            If Not IsNothing(BillSlnos.Trim()) Then

                ' billno takes the trimmed quoted serial list, so the bill-detail lookup receives
                ' the same "'a','b'" form built in the loop.
                billno = BillSlnos.Trim()

            End If
            ' Only the first returned row is examined. The other selected bills are not checked
            ' individually.
            Dim dtbilldetailsnew As DataTable = New SampleCollectionBLL().GetBillDetailsParam(billno, CStr(Session("HoCode")))
            If Not IsNothing(dtbilldetailsnew) Then
                If dtbilldetailsnew.Rows.Count > 0 Then
                    Dim opc_slno As Object = dtbilldetailsnew.Rows(0)("OPC_SLNO")
                    Dim cacr As Object = dtbilldetailsnew.Rows(0)("BMC_CACR")
                    Dim an As Object = dtbilldetailsnew.Rows(0)("BMC_ER")


                    ' The block applies only when OPC_SLNO is null, BMC_CACR is O and BMC_ER is N.
                    ' If any one of these differs, no warning is raised.
                    If IsDBNull(opc_slno) = True And cacr = "O" And an = "N" Then

                        ' In the Y case the temp, accept and print buttons get the disabled
                        ' attribute, a client script disables every input element, and the method
                        ' exits. That skips the accepted-state check and enableRemark below.
                        If SampleCollectionString = "Y" Then
                            _genFn.RunScript(Me, "ShowError('Warning','Consolidate bill is not generated.please generate the bill to continue.');", True)
                            btnTempButton.Attributes.Add("disabled", "disabled")
                            btnAccept.Attributes.Add("disabled", "disabled")
                            btnPrint.Attributes.Add("disabled", "disabled")
                            _genFn.RunScript(Me, "$('input').prop('disabled',true);", True)
                            Exit Sub
                        Else
                            ' Any value other than Y only shows the warning and lets processing
                            ' continue normally.
                            _genFn.RunScript(Me, "ShowError('Warning','Consolidate bill is not generated.');", True)
                        End If

                    End If

                End If
            End If
        End If
        ' An accepted bill keeps the accept button disabled, even if the rights check above made
        ' it visible.
        If Me.hidaccepted.Value = "Y" Then
            btnAccept.Attributes.Add("disabled", "disabled")
        End If
        ' enableRemark runs on every path except the early exit for a missing consolidated bill.
        _genFn.RunScript(Me, "enableRemark();", True)
    End Sub

    'To load procedure Name, Specimen,etc ...
    Private Sub LoadTest(Optional ByVal BillNo As String = "", Optional ByVal PtNo As String = "", Optional ByVal BsNo As String = "")
        ' ExecuteLabProcedure is called with empty arguments on every call, before either branch
        ' is chosen.
        Dim ObjSC As New SampleCollectionBLL
        ObjSC.ExecuteLabProcedure("", "")
        ' A bill serial selects the detail path. With no serial, DrawTest receives an empty table
        ' and Nothing, so the test area is drawn with no rows.
        If BsNo <> "" Then

            ' The procedure codes are filled only when hdnNSCode is blank after trimming. Trailing
            ' commas are stripped before the codes are passed on, so "A,B," becomes "A,B".
            If hdnNSCode.Value.Trim.Length = 0 Then FillProcedures()
            GetBillDetailsByBillNo(BillNo.Trim(), BsNo, hdnNSCode.Value.TrimEnd(New Char(0) {","}))
        Else

            DrawTest(New DataTable(), Nothing)
        End If

    End Sub

    'To Display Procedure Name etc....
    Private Sub GetBillDetailsByBillNo(ByVal BillNo As String, Optional ByVal BillSlno As String = "", Optional ByVal PgCodes As String = "")
        Dim icurrent As Integer = 0
        Dim jcount As Integer
        Dim _tempTable As New DataTable
        Dim MainName = ""
        Dim MainName2 = ""
        Dim tempName = ""
        Dim ObjSC = New SampleCollectionBLL
        Dim _DvTest As DataView
        Dim dtNew As DataTable
        Dim logGenFn As GenFunction

        Dim drnew As DataRow = Nothing
        Dim dtOut As DataTable

        Try
            ' CheckSession sits inside the Try, so any exception it throws is logged and reported
            ' like a load failure.
            Me._genFn.CheckSession()
            ' The bill details are fetched twice. This first table follows the GroupWiseView
            ' setting and drives the grid; dtOut is always fetched with N and is handed to
            ' DrawTest alongside it.
            Dim _currentTable As DataTable = ObjSC.GetBillDetailsByBillNos(BillNo, BillSlno, Session("HoCode").ToString().Trim(), PgCodes, GroupWiseView)
            dtOut = ObjSC.GetBillDetailsByBillNos(BillNo, BillSlno, Session("HoCode").ToString().Trim(), PgCodes, "N")
            ' Columns.Add with only a name creates a String column, so the minute values computed
            ' below are stored as text.
            _currentTable.Columns.Add("calcduration")
            If _currentTable.Rows.Count > 0 Then
                For icurrent = 0 To _currentTable.Rows.Count - 1
                    drnew = _currentTable.Rows(icurrent)
                    ' calcduration normalises Duration to minutes: D multiplies by 1440, H by 60,
                    ' and any other type is copied unchanged. For example, 2 D gives 2880 and 3 H
                    ' gives 180. Rows with a null Dur_Type keep a null calcduration.
                    If IsDBNull(_currentTable.Rows(icurrent)("Dur_Type")) = False Then
                        If _currentTable.Rows(icurrent)("Dur_Type") = "D" Then
                            drnew("calcduration") = drnew("Duration") * 24 * 60
                        ElseIf _currentTable.Rows(icurrent)("Dur_Type") = "H" Then
                            drnew("calcduration") = drnew("Duration") * 60
                        Else
                            drnew("calcduration") = drnew("Duration")
                        End If
                    End If
                Next
                Dim dvw As New DataView(_currentTable)
                dtNew = dvw.ToTable(True, "PT_NO", "PTC_NAME", "BMD_DATE", "PTN_YEARAGE", "PTN_MONTHAGE", "PTN_DAYAGE", "PTC_SEX", "BMC_SLNO", "BMC_IPOP")

                Dim age As String = ""
                Dim gender = ""

                gender = If(dtNew.Rows(0)("PTC_SEX") = "M", "Male", _
    If(dtNew.Rows(0)("PTC_SEX") = "F", "Female", _
    If(dtNew.Rows(0)("PTC_SEX") = "T", "Transgender", "Others")))

                If dtNew.Rows(0)("PTN_YEARAGE") > 0 Then
                    If age <> "" Then age = age + " / "
                    age = age & dtNew.Rows(0)("PTN_YEARAGE") & "Y"
                End If

                If dtNew.Rows(0)("PTN_MONTHAGE") > 0 Then
                    If age <> "" Then age = age + " "
                    age = age & dtNew.Rows(0)("PTN_MONTHAGE") & "M"
                End If
                If dtNew.Rows(0)("PTN_DAYAGE") > 0 Then
                    If age <> "" Then age = age + " "
                    age = age & dtNew.Rows(0)("PTN_DAYAGE") & "D"
                End If


                ' hidbmcslno must be set here because the sample-count filter at the end of this
                ' method builds its IN list from it.
                Me.hidbmcslno.Value = BillSlno
                Me.hidbillno.Value = BillNo

                ' With GroupWiseView N, the grid table is a distinct projection of the fetched
                ' rows. Otherwise sub-tests are folded under their main test below.
                If GroupWiseView = "N" Then
                    _DvTest = New DataView(_currentTable)
                    _tempTable = _DvTest.ToTable(True, "Sample", "Main", "Sub", "TSC_MAIN_PDCODESUB", "TSC_TESTOUTSIDE", "SMC_SLNO", "TSC_TESTOUTSIDEREMARKS", "Dur_Type", "PPC_CONTAINER", "LABOUTNAME", "LABOUTLET", "BMC_SLNO", "PD_CODE", "TSC_PDCODESUB", "BMC_CNT", "BM_NO", "PDC_POSTTEST", "PDC_BARCODECHAR", "PG_SAMPCH", "SMC_SAMPLECHAR", "calcduration", "Duration", "SBGrptest", "PT_NO", "PTC_NAME", "BMC_IPOP", "BILLREMARK")
                Else

                    ' Every column is added without a type, so all copied values become strings in
                    ' this table.
                    _tempTable.Columns.Add("Sample")
                    _tempTable.Columns.Add("Main")
                    _tempTable.Columns.Add("Main2")
                    _tempTable.Columns.Add("TSC_MAIN_PDCODESUB")
                    _tempTable.Columns.Add("Sub")
                    _tempTable.Columns.Add("TSC_TESTOUTSIDE")
                    _tempTable.Columns.Add("SMC_SLNO")
                    _tempTable.Columns.Add("TSC_TESTOUTSIDEREMARKS")
                    _tempTable.Columns.Add("Dur_Type")
                    _tempTable.Columns.Add("PPC_CONTAINER")
                    _tempTable.Columns.Add("LABOUTNAME")
                    _tempTable.Columns.Add("LABOUTLET")
                    _tempTable.Columns.Add("BMC_SLNO")
                    _tempTable.Columns.Add("PD_CODE")
                    _tempTable.Columns.Add("TSC_PDCODESUB")
                    _tempTable.Columns.Add("BMC_CNT")
                    _tempTable.Columns.Add("BM_NO")
                    _tempTable.Columns.Add("PDC_POSTTEST")
                    _tempTable.Columns.Add("PDC_BARCODECHAR")
                    _tempTable.Columns.Add("PG_SAMPCH")
                    _tempTable.Columns.Add("SMC_SAMPLECHAR")
                    _tempTable.Columns.Add("calcduration")
                    _tempTable.Columns.Add("Duration")
                    _tempTable.Columns.Add("PT_NO")
                    _tempTable.Columns.Add("PTC_NAME")
                    _tempTable.Columns.Add("BMC_IPOP")
                    _tempTable.Columns.Add("SBGrptest")
                    _tempTable.Columns.Add("BillRemark")
                    ' A row whose PD_CODE equals its TSC_MAIN_PDCODESUB is a main test and is
                    ' copied with an empty SBGrptest. Other rows produce one entry per
                    ' BMC_SLNO|main-code key, titled from Main2 and flagged Y. For example, rows
                    ' (5,A,A), (5,B,X), (5,C,X) give an A row and one X row, because C's key "5|X"
                    ' matches the previous key.
                    For jcount = 0 To _currentTable.Rows.Count - 1
                        MainName = _currentTable.Rows(jcount)("PD_CODE")
                        MainName2 = _currentTable.Rows(jcount)("TSC_MAIN_PDCODESUB")
                        drnew = _tempTable.NewRow()
                        If MainName = MainName2 Then
                            drnew("Main") = _currentTable.Rows(jcount)("Main")
                            drnew("Sample") = _currentTable.Rows(jcount)("Sample")
                            drnew("TSC_MAIN_PDCODESUB") = _currentTable.Rows(jcount)("TSC_MAIN_PDCODESUB")
                            drnew("Sub") = _currentTable.Rows(jcount)("Sub")
                            drnew("TSC_TESTOUTSIDE") = _currentTable.Rows(jcount)("TSC_TESTOUTSIDE")
                            drnew("SMC_SLNO") = _currentTable.Rows(jcount)("SMC_SLNO")
                            drnew("TSC_TESTOUTSIDEREMARKS") = _currentTable.Rows(jcount)("TSC_TESTOUTSIDEREMARKS")
                            drnew("Dur_Type") = _currentTable.Rows(jcount)("Dur_Type")
                            drnew("PPC_CONTAINER") = _currentTable.Rows(jcount)("PPC_CONTAINER")
                            drnew("LABOUTNAME") = _currentTable.Rows(jcount)("LABOUTNAME")
                            drnew("LABOUTLET") = _currentTable.Rows(jcount)("LABOUTLET")
                            drnew("BMC_SLNO") = _currentTable.Rows(jcount)("BMC_SLNO")
                            drnew("PD_CODE") = _currentTable.Rows(jcount)("PD_CODE")
                            drnew("TSC_PDCODESUB") = _currentTable.Rows(jcount)("TSC_PDCODESUB")
                            drnew("BMC_CNT") = _currentTable.Rows(jcount)("BMC_CNT")
                            drnew("BM_NO") = _currentTable.Rows(jcount)("BM_NO")
                            drnew("PDC_POSTTEST") = _currentTable.Rows(jcount)("PDC_POSTTEST")
                            drnew("PDC_BARCODECHAR") = _currentTable.Rows(jcount)("PDC_BARCODECHAR")
                            drnew("PG_SAMPCH") = _currentTable.Rows(jcount)("PG_SAMPCH")
                            drnew("SMC_SAMPLECHAR") = _currentTable.Rows(jcount)("SMC_SAMPLECHAR")
                            drnew("calcduration") = _currentTable.Rows(jcount)("calcduration")
                            drnew("Duration") = _currentTable.Rows(jcount)("Duration")
                            drnew("PT_NO") = _currentTable.Rows(jcount)("PT_NO")
                            drnew("PTC_NAME") = _currentTable.Rows(jcount)("PTC_NAME")
                            drnew("BMC_IPOP") = _currentTable.Rows(jcount)("BMC_IPOP")
                            drnew("SBGrptest") = ""
                            drnew("BillRemark") = _currentTable.Rows(jcount)("BillRemark")
                            _tempTable.Rows.Add(drnew)

                        ElseIf tempName = _currentTable.Rows(jcount)("BMC_SLNO") & "|" & MainName2 Then
                            Continue For
                        Else
                            drnew("Main") = _currentTable.Rows(jcount)("Main2")
                            drnew("Sample") = _currentTable.Rows(jcount)("Sample")
                            drnew("TSC_MAIN_PDCODESUB") = _currentTable.Rows(jcount)("TSC_MAIN_PDCODESUB")
                            drnew("Sub") = _currentTable.Rows(jcount)("Sub")
                            drnew("TSC_TESTOUTSIDE") = _currentTable.Rows(jcount)("TSC_TESTOUTSIDE")
                            drnew("SMC_SLNO") = _currentTable.Rows(jcount)("SMC_SLNO")
                            drnew("TSC_TESTOUTSIDEREMARKS") = _currentTable.Rows(jcount)("TSC_TESTOUTSIDEREMARKS")
                            drnew("Dur_Type") = _currentTable.Rows(jcount)("Dur_Type")
                            drnew("PPC_CONTAINER") = _currentTable.Rows(jcount)("PPC_CONTAINER")
                            drnew("LABOUTNAME") = _currentTable.Rows(jcount)("LABOUTNAME")
                            drnew("LABOUTLET") = _currentTable.Rows(jcount)("LABOUTLET")
                            drnew("BMC_SLNO") = _currentTable.Rows(jcount)("BMC_SLNO")
                            drnew("PD_CODE") = _currentTable.Rows(jcount)("PD_CODE")
                            drnew("TSC_PDCODESUB") = _currentTable.Rows(jcount)("TSC_PDCODESUB")
                            drnew("BMC_CNT") = _currentTable.Rows(jcount)("BMC_CNT")
                            drnew("BM_NO") = _currentTable.Rows(jcount)("BM_NO")
                            drnew("PDC_POSTTEST") = _currentTable.Rows(jcount)("PDC_POSTTEST")
                            drnew("PDC_BARCODECHAR") = _currentTable.Rows(jcount)("PDC_BARCODECHAR")
                            drnew("PG_SAMPCH") = _currentTable.Rows(jcount)("PG_SAMPCH")
                            drnew("SMC_SAMPLECHAR") = _currentTable.Rows(jcount)("SMC_SAMPLECHAR")
                            drnew("calcduration") = _currentTable.Rows(jcount)("calcduration")
                            drnew("Duration") = _currentTable.Rows(jcount)("Duration")
                            drnew("PT_NO") = _currentTable.Rows(jcount)("PT_NO")
                            drnew("PTC_NAME") = _currentTable.Rows(jcount)("PTC_NAME")
                            drnew("BMC_IPOP") = _currentTable.Rows(jcount)("BMC_IPOP")
                            drnew("SBGrptest") = "Y"
                            drnew("BillRemark") = _currentTable.Rows(jcount)("BillRemark")
                            _tempTable.Rows.Add(drnew)
                        End If
                        ' The key is updated after every row that is not skipped. A skipped row
                        ' would write the same key anyway.
                        tempName = _currentTable.Rows(jcount)("BMC_SLNO") & "|" & MainName2
                    Next

                    ' The distinct projection removes rows that became identical after folding and
                    ' fixes the column order that DrawTest receives.
                    Dim dv = New DataView(_tempTable)
                    _tempTable = dv.ToTable(True, "Sample", "Main", "Sub", "TSC_MAIN_PDCODESUB", "TSC_TESTOUTSIDE", "SMC_SLNO", "TSC_TESTOUTSIDEREMARKS", "Dur_Type", "PPC_CONTAINER", "LABOUTNAME", "LABOUTLET", "BMC_SLNO", "PD_CODE", "TSC_PDCODESUB", "BMC_CNT", "BM_NO", "PDC_POSTTEST", "PDC_BARCODECHAR", "PG_SAMPCH", "SMC_SAMPLECHAR", "calcduration", "Duration", "SBGrptest", "PT_NO", "PTC_NAME", "BMC_IPOP", "BILLREMARK")
                End If
                ' DrawTest gets the display table plus the always-ungrouped dtOut table.
                DrawTest(_tempTable, dtOut)

                'Following code is to deal with the enabling of the TempButton when there is No Sample
                Dim tsCount As Integer = _currentTable.Select("[BMC_SLNO] IN (" & Me.hidbmcslno.Value & ") AND [SMC_SLNO] IS NULL").Count
                ' If any test still lacks a sample, the temp button is enabled and delete is
                ' hidden. If every test has a sample, the reverse applies.
                If tsCount > 0 Then
                    Me.btnTempButton.Disabled = False
                    Me.btndel.Visible = False
                Else
                    Me.btnTempButton.Disabled = True
                    Me.btndel.Visible = True
                End If

            End If

        Catch ex As Exception
            logGenFn = New GenFunction
            ' The log entry records the method name, the exception message and the request's raw
            ' URL. The user sees only a generic warning.
            logGenFn.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFn.RunScript(Me, "ShowError('Warning','Error on loading results ');", True)
        End Try
    End Sub

#End Region


End Class
