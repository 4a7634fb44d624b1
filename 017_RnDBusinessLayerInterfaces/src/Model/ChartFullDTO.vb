' Extends the chart header with attributes and access rights. EvaluateNestedTypes turns a possibly
' deferred Attributes sequence into a list, so later reads see a fixed collection.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model
    <Global.RnD.Common.Attributes.HasUpshotModel("Validation.Chart")>
    Public Class ChartFullDTO
        Inherits ChartHeaderDTO
        Implements IHasAttributes, IEnumeratorEvaluator
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        <Global.RnD.Common.Attributes.PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)

        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            ' A Nothing Attributes stays Nothing. AccessRights is already a List and needs no
            ' conversion.
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If
        End Sub
    End Class
End Namespace
