Namespace Cylaza.Mediware.CAS.Domain
    Public Class AllergiesBLL
        ''' <summary>Up to count of the patient's allergies of one kind (D drug, X other).</summary>
        Public Function RetrieveAsDt(ByVal ptNo As String, ByVal count As Integer, ByVal kind As String) As DataTable
            Return Db.Query("SELECT pt_no, alc_type, alc_desc FROM allergy WHERE pt_no = @p0 AND alc_type = @p1 ORDER BY alc_desc LIMIT @p2", ptNo, kind, count)
        End Function
    End Class
End Namespace
