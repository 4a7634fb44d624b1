' Extends the parameter definition header with child collections of attributes and specs.
' EvaluateNestedTypes replaces each non-null sequence with a list, so a deferred query runs once
' and later enumerations see the same items.
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces

Namespace Model
    Public Class ParameterProfileParameterDefinitionFullDTO
        Inherits ParameterProfileParameterDefinitionHeaderDTO
        Implements IEnumeratorEvaluator


#Region "Public Property"

        <ChildObjectAttribute>
        Public Property Attributes As IEnumerable(Of AttributeDTO)

        <ChildObjectAttribute>
        Public Property Specs As IEnumerable(Of SpecSetDTO)

#End Region

        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Attributes IsNot Nothing Then Me.Attributes = Me.Attributes.ToList
            If Me.Specs IsNot Nothing Then Me.Specs = Me.Specs.ToList
        End Sub

    End Class
End Namespace
