' One style setting: a property name and value under a visual style, ordered by a decimal
' sequence, with the values the property may take.
Namespace Model
    Public Interface IStyle
        Inherits IStandardCustomizationObject

        ReadOnly Property VisualStyle As String
        ReadOnly Property PropertyName As String
        ReadOnly Property PropertyValue As String
        ReadOnly Property Sequence As Decimal
        ReadOnly Property PropertyValueOptions As IEnumerable(Of String)

    End Interface
End Namespace
