' Extends a contact header with an image and attributes. EvaluateNestedTypes copies a lazily
' evaluated Attributes sequence into a List, so later reads enumerate stored items instead of
' running the query again; a Nothing value is left as it is.
Namespace Model

    Public Class ContactFullDTO
        Inherits ContactHeaderDTO
        Implements Model.Interfaces.IHasAttributes
        Implements RnD.Common.Interfaces.IEnumeratorEvaluator

        Public Property Image As ContactImageDTO
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements Interfaces.IHasAttributes.Attributes

        Public Sub EvaluateNestedTypes() Implements RnD.Common.Interfaces.IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If
        End Sub

    End Class

End Namespace
