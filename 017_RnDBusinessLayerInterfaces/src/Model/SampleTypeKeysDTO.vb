Namespace Model
''' <summary>
''' Sample Type USerId key DTO - for data operations in repositories and services
''' </summary>
Public Class SampleTypeKeysDTO
    ''' <summary>
    ''' ID and Version are non-nullable, so an unset key reads 0.
    ''' </summary>
    Public Property ID As Decimal
    Public Property Version As Decimal
    Public Property Description As String
    Public Property ShortDescription As String
End Class
End Namespace
