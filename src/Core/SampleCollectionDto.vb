Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>One test line of a bill on its way through sample collection, acceptance or deletion.</summary>
    Public Class SampleCollectionDto
        Public Property BillNo As String
        ''' <summary>
        ''' Matched as text against BMC_SLNO, together with BillCnt, to find the bill_test or
        ''' sample_collection row. With SampleNogenerationChar it decides which lines share a sample
        ''' number.
        ''' </summary>
        Public Property BillSlno As String
        Public Property MainPdCode As String
        Public Property SubPdCode As String
        Public Property UserCode As String
        Public Property UserName As String
        Public Property MultiHospitalCode As String
        Public Property OriginalOuCode As String
        Public Property BillCnt As String
        Public Property Marked As String
        Public Property OutsideTest As String
        Public Property OutsideTestRemarks As String
        Public Property DestinationOutlet As String
        Public Property UserDomainName As String
        Public Property MachineName As String
        Public Property AppName As String
        Public Property SampleNogenerationChar As String
        ''' <summary>
        ''' Filled in by GenerateMutliSampleNumber; AcceptSample and DeleteSampleNumber use it to
        ''' find the collected row.
        ''' </summary>
        Public Property SampleNo As String
        Public Property Remarks As String
        Public Property PatientName As String
        Public Property PatientID As String
        Public Property Sampledate As Date
        Public Property SampleName As String
        ''' <summary>
        ''' Read with Val in AcceptSample: only a value above zero, such as "15", moves the work
        ''' group's WGN_LASTNO, and never backwards.
        ''' </summary>
        Public Property LastNo As String
        Public Property WorkListNo As String
        Public Property WorkGroupCode As String
    End Class
End Namespace
