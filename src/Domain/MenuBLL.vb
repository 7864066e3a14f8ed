Namespace Cylaza.Mediware.CAS.Domain
    Public Class MenuBLL
        ''' <summary>The user's rights rows in that application and module type; modCode "" takes them all.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal appCode As String, ByVal modType As String, ByVal modCode As String) As DataTable
            Return Db.Query("SELECT right_name FROM user_right WHERE ho_code = @p0 AND user_code = @p1 AND app_code = @p2 AND mod_type = @p3 AND (@p4 = '' OR right_name = @p4) ORDER BY right_name",
                            hoCode, userCode, appCode, modType, modCode)
        End Function
    End Class
End Namespace
