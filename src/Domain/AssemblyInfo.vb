Namespace Cylaza.Mediware.CAS.Domain
    Public Class AssemblyInfo
        Public Shared Function GetVersionNumber() As String
            Return GetType(AssemblyInfo).Assembly.GetName().Version.ToString()
        End Function
    End Class
End Namespace
