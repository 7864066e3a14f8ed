Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>The lab parameters of one hospital's lab outlet.</summary>
    Public Class LABParameterSettingDTO
        Public Property SCRequired As String
        Public Property WorkListRequired As String
        Public Property BacodeQtyFromProgroup As String
        Public Property GroupwiseView As String
        Public Property SampNoGenType As String
        Public Property DiagnosticCenter As String
        ''' <summary>How many days before today the From date of the bill list starts.</summary>
        Public Property InterfaceFrmDateBeforeCrnDate As Integer
    End Class
End Namespace
