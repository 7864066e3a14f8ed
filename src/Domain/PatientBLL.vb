Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL
        ''' <summary>The stored patient number that the typed one stands for: the same number, or the one whose
        ''' digits make the same value (101 for PT000101); the typed text when none is found.</summary>
        Public Function PatientNumberConvert(ByVal typed As String) As String
            Dim text As String = typed.Trim()
            Dim digits As String = If(text Like "*[!0-9]*", "", text.TrimStart("0"c))
            Return If(Db.Scalar("SELECT pt_no FROM patient WHERE upper(pt_no) = upper(@p0) OR (@p1 <> '' AND ltrim(regexp_replace(pt_no, '[^0-9]', '', 'g'), '0') = @p1) ORDER BY upper(pt_no) = upper(@p0) DESC, pt_no LIMIT 1", text, digits), text).ToString()
        End Function

        Public Function GetPatientById(ByVal ptNo As String, ByVal name As String, ByVal mobile As String, ByVal serviceNo As String, ByVal ipNo As String) As DataTable
            Return Db.Query("SELECT * FROM patient WHERE pt_no = @p0", ptNo)
        End Function
    End Class
End Namespace
