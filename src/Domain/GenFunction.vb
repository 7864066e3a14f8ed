Imports System.Globalization
Imports System.IO

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>Helpers that every part of the page shares: session, client script, log and dates.</summary>
    Public Class GenFunction

        ''' <summary>Sends a request without a signed-in session to the sign-in page.</summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session Is Nothing OrElse context.Session("UserCode") Is Nothing OrElse context.Session("HoCode") Is Nothing Then
                context.Response.Redirect("~/Login.aspx")
            End If
        End Sub

        ''' <summary>Runs the script in the browser after this request, a partial postback included. The flag
        ''' does not change that: both values register the text as script. Mono writes the scripts of a request
        ''' into one block, so each ends with a semicolon.</summary>
        Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal flag As Boolean)
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString("N"), script & ";", True)
        End Sub

        ''' <summary>Appends the message and the exception to the application's log file.</summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal source As String, ByVal detail As String)
            Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, "LabResult.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & " " & source & " " & detail & Environment.NewLine & If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
        End Sub

        ''' <summary>Reads text written in exactly the given format; value is left at Date.MinValue when it does not fit.</summary>
        Public Sub ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String)
            DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Sub

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, CultureInfo.InvariantCulture)
        End Function

        Public Function GetClientIPAddress() As String
            Return HttpContext.Current.Request.UserHostAddress
        End Function
    End Class
End Namespace
