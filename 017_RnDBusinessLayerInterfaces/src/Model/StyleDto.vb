' Holds one named property value of a visual style, with its sequence and the options offered for
' that value.
Imports RnD.Common.Interfaces

Namespace Model

    Public Class StyleDto
        Inherits BaseDTO

        Public Property VisualStyle As String
        Public Property PropertyName As String
        Public Property PropertyValue As String
        Public Property Sequence As Decimal
        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so it can be enumerated without a null
        ''' check unless reassigned.
        ''' </summary>
        Public Property PropertyValueOptions As IEnumerable(Of String) = New List(Of String)

    End Class

End Namespace
