Namespace Cylaza.Mediware.CAS.Domain
    Public Class LabResultBLL

        ''' <summary>The hospital's lab outlet code, "" when it has none.</summary>
        Public Function GetLabOutLet(ByVal hoCode As String) As String
            ' No matching row gives Nothing, which If turns into "". With several outlets the
            ' lowest LB_CODE is taken.
            Return If(Db.Scalar("SELECT lb_code FROM lab_outlet WHERE ho_code = @p0 ORDER BY lb_code LIMIT 1", hoCode), "").ToString()
        End Function

        ''' <summary>The outlet's lab parameters; Nothing when it has none.</summary>
        Public Function GetLabParameter(ByVal hoCode As String, ByVal outlet As String) As LABParameterSettingDTO
            Dim dt As DataTable = Db.Query("SELECT * FROM lab_parameter WHERE ho_code = @p0 AND lb_code = @p1", hoCode, outlet)
            ' Callers must check for Nothing before reading a parameter; when several rows match
            ' only the first is used.
            If dt.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = dt.Rows(0)
            ' Text columns go through ToString, so NULL becomes "". The day count goes through
            ' CInt, which throws on a NULL LPN_FRMDATEBEFORECRNDATE.
            Return New LABParameterSettingDTO With {
                .SCRequired = row("lpc_screquired").ToString(),
                .WorkListRequired = row("lpc_worklistrequired").ToString(),
                .BacodeQtyFromProgroup = row("lpc_bacodeqtyfromprogroup").ToString(),
                .GroupwiseView = row("lpc_groupwiseview").ToString(),
                .SampNoGenType = row("lpc_sampnogentype").ToString(),
                .DiagnosticCenter = row("lpc_diagnosticcenter").ToString(),
                .InterfaceFrmDateBeforeCrnDate = CInt(row("lpn_frmdatebeforecrndate"))}
        End Function

        ''' <summary>How many rights rows grant the user that right.</summary>
        Public Function GetUserRightsCount(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal appCode As String, ByVal modType As String, ByVal rightName As String) As Integer
            ' count(*) always yields one row, so CInt always gets a number; above zero means the
            ' right is held.
            Return CInt(Db.Scalar("SELECT count(*) FROM user_right WHERE ho_code = @p0 AND user_code = @p1 AND app_code = @p2 AND mod_type = @p3 AND right_name = @p4",
                                  hoCode, userCode, appCode, modType, rightName))
        End Function

        ''' <summary>The lab procedure groups the user collects for.</summary>
        Public Function GetProcedureGroups(ByVal moduleCode As String, ByVal userCode As String) As DataTable
            ' Only groups linked to the user in USER_PROCEDURE_GROUP come back, so a user with no
            ' links gets an empty table.
            Return Db.Query("SELECT g.pg_code, g.pgc_desc FROM procedure_group g JOIN user_procedure_group u ON u.pg_code = g.pg_code WHERE u.user_code = @p0 ORDER BY g.pgc_desc", userCode)
        End Function

        Public Function GetNursingStationList(ByVal nsCode As String, ByVal hoCode As String) As DataTable
            ' An empty nsCode lists every station of the hospital; any other value narrows the
            ' list to that one code.
            Return Db.Query("SELECT ns_code, nsc_desc FROM nursing_station WHERE ho_code = @p0 AND (@p1 = '' OR ns_code = @p1) ORDER BY nsc_desc", hoCode, nsCode)
        End Function

        ''' <summary>Y when sample collection waits for the consolidated bill of an OP-credit bill.</summary>
        Public Function GetSampleCollectParam() As String
            ' With no LAB_SETTING row the answer is N.
            Return If(Db.Scalar("SELECT value FROM lab_setting WHERE name = 'SAMPLE_COLLECT_NEEDS_CONSOLIDATED_BILL'"), "N").ToString()
        End Function

        ''' <summary>The bill's doctor and the patient's service number.</summary>
        Public Function GetDocNameForBill(ByVal bmcSlno As String) As DataTable
            ' The bill is matched on BMC_SLNO as text, so the string key works with the column's
            ' stored type. A bill with no doctor gets "" through the LEFT JOIN and coalesce.
            Return Db.Query("SELECT coalesce(d.doc_name, '') AS doc_name, p.ptc_servno FROM bill b JOIN patient p ON p.pt_no = b.pt_no LEFT JOIN doctor d ON d.do_code = b.do_code WHERE b.bmc_slno::text = @p0", bmcSlno)
        End Function

        ''' <summary>The patient's latest visit.</summary>
        Public Function GetLastVisitNo(ByVal ptNo As String) As DataTable
            ' Ordering by VSD_DATE descending with LIMIT 1 gives at most one row; a patient
            ' without visits gets an empty table.
            Return Db.Query("SELECT vsc_slno, vsd_date FROM visit WHERE pt_no = @p0 ORDER BY vsd_date DESC LIMIT 1", ptNo)
        End Function
    End Class
End Namespace
