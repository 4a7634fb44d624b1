' Carries the identifiers of a specification, its version, material and context, plus five string
' key slots, as plain properties with no logic.
Namespace Belmebex.Model
Public Class SpecificationContextDTO
    Public Property SpecificationId As Decimal
    Public Property SpecificationVersion As Decimal
    Public Property MaterialId As Decimal
    Public Property ContextId As Decimal
    Public Property SP_Key1 As String
    Public Property SP_Key2 As String
    Public Property SP_Key3 As String
    Public Property SP_Key4 As String
    Public Property SP_Key5 As String
End Class
End Namespace
