Imports System.Web.UI.HtmlControls

''' <summary>
''' Stand-in for the hospital system's sign-in, which is not part of this page: it checks the user name and
''' password and sets the session values that the sample-collection page reads.
''' </summary>
Partial Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtHoCode As HtmlInputText
    Protected WithEvents txtUserName As HtmlInputText
    Protected WithEvents txtPassword As HtmlInputPassword
    Protected WithEvents btnLogin As HtmlInputSubmit
    Protected WithEvents divMessage As HtmlGenericControl

    Protected Sub btnLogin_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.ServerClick
        Dim userCode As String
        Try
            userCode = New UserProfileBLL().ValidateUser(txtUserName.Value, txtPassword.Value, True)
        Catch ex As ApplicationException
            divMessage.InnerText = ex.Message
            Exit Sub
        End Try
        Session("HoCode") = txtHoCode.Value.Trim()
        Session("UserCode") = userCode
        Session("UserName") = txtUserName.Value.Trim()
        Response.Redirect("~/SampleCollection.aspx")
    End Sub
End Class
