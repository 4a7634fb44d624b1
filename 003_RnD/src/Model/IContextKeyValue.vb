' Defines a read-only context entry made of a sequence, a key type, a description, an optional
' numeric key and a string value.
Namespace Model
    Public Interface IContextKeyValue
        Inherits IStandardCustomizationObject

        ReadOnly Property Sequence As Decimal
        ReadOnly Property KeyType As Common.Enums.ContextKeyType
        ReadOnly Property Description As String
        ReadOnly Property Key As Nullable(Of Decimal)
        ReadOnly Property Value As String
    End Interface
End Namespace
