Namespace Model
''' <summary>
''' Task and TaskVersion together name the owning task version.
''' </summary>
Public Class TaskPreferenceDTO
    Public Property Name As String
    Public Property Value As String
    Public Property Sequence As Decimal
    Public Property Task As Decimal
    Public Property TaskVersion As Decimal
    Public Property DisplayedValue As String
    Public Property DisplayedName As String
End Class
End Namespace
