Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>One barcode label for the label printer's queue.</summary>
    Public Class SampleCollectionPrintDto
        ''' <summary>
        ''' SaveBarCodeData writes each property of this class to its own column of one
        ''' barcode_queue row, so a new property is stored only once that insert names it.
        ''' </summary>
        Public Property Age As String
        Public Property BillType As String
        Public Property Gender As String
        ''' <summary>
        ''' Stored as BQN_COPIES, the number of copies of this label.
        ''' </summary>
        Public Property NoCopy As Integer
        Public Property Ptno As String
        Public Property Ptname As String
        Public Property SampleNo As String
        Public Property Bilno As String
        Public Property UserCode As String
        Public Property PType As String
        Public Property SampleChar As String
        Public Property SampleDate As Date
        Public Property ServiceNo As String
        Public Property DocName As String
        Public Property bmcslno As String
        Public Property SampleType As String
    End Class
End Namespace
