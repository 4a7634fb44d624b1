' Extends the info field DTO with calculation formulas, BOM layout links, attributes and access
' rights, and serializes it with YAXLib as an InfoField element. The constructor starts Attributes
' and AccessRights as empty lists, while the other collections stay Nothing until something
' assigns them.
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports YAXLib


Namespace Model
    <YAXSerializeAs("InfoField")>
    Public Class InfoFieldFullDTO
        Inherits InfoFieldDTO
        Implements IHasAttributes, IEnumeratorEvaluator

        Sub New()
            Me.Attributes = New List(Of AttributeDTO)
            AccessRights = New List(Of AccessRightDTO)
        End Sub

        Property CalculationFormulas As List(Of CalculationFormulaDTO)

        Property BomItemLayoutAssociations As List(Of InfoFieldLayoutDTO)
        Property BomHeaderLayoutAssociations As List(Of InfoFieldLayoutDTO)
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
        ''' <summary>
        ''' Each entry serializes as an AccessRight element, and the list is left out of comparisons
        ''' and custom exports.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <IgnoreCompareAttribute>
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)

        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Attributes IsNot Nothing Then
                ' Materializes a deferred sequence so that later enumerations don't run it again.
                Me.Attributes = Me.Attributes.ToList
            End If
        End Sub
    End Class
End Namespace
