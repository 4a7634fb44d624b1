' Holds a long and a short description, a decimal ID and the TypeName that IBaseDTO requires, all
' as plain settable properties.
Imports RnD.Common.Interfaces

Namespace Model
    Public Class PriceDropdownInfoDTO
        Implements IBaseDTO

        Public Property Description() As String
        Public Property ShortDescription() As String
        Public Property ID() As Decimal
        Public Property TypeName() As String Implements IBaseDTO.TypeName
    End Class
End Namespace
