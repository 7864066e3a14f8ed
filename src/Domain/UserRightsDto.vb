Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>Whether a user holds one right.</summary>
    Public Class UserRightsDto
        Public Property Process As Boolean
    End Class
End Namespace
