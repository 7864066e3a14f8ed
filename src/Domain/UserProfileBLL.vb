Namespace Cylaza.Mediware.CAS.Domain
    Public Class UserProfileBLL
        ''' <summary>The user's code for a right user name and password; throws with a message on a wrong pair.</summary>
        Public Function ValidateUser(ByVal userName As String, ByVal password As String, ByVal activeOnly As Boolean) As String
            ' The password is compared as the hex SHA-256 of its UTF-8 bytes, computed in the
            ' database. The user name is trimmed and matched without regard to case, while the
            ' password is used exactly as typed.
            Dim code As Object = Db.Scalar("SELECT user_code FROM app_user WHERE upper(user_name) = upper(@p0) AND usc_password = encode(sha256(convert_to(@p1, 'UTF8')), 'hex')", userName.Trim(), password)
            If code Is Nothing Then Throw New ApplicationException("Invalid user name or password")
            Return code.ToString()
        End Function

        Public Function GetUserRightsByUniqueid(ByVal userCode As String, ByVal appCode As String, ByVal rightName As String, ByVal hoCode As String) As UserRightsDto
            ' Any number of matching rows grants the right; Process is False only for a count of
            ' zero.
            Dim count As Integer = CInt(Db.Scalar("SELECT count(*) FROM user_right WHERE user_code = @p0 AND app_code = @p1 AND right_name = @p2 AND ho_code = @p3", userCode, appCode, rightName, hoCode))
            Return New UserRightsDto With {.Process = count > 0}
        End Function
    End Class
End Namespace
