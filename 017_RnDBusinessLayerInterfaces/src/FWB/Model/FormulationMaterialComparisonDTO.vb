' Node of a material comparison tree for one request, holding a material's identity, parent,
' order, level and displayed value, with child nodes nested in Children.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace FWB.Model
    Public Class FormulationMaterialComparisonDTO
        Public Property RequestId As Decimal
        <MaxRangeDecimal(38)>
        Public Property MaterialUniqueID As Decimal?
        <MaxRangeDecimal(38)>
        Public Property Parent As Decimal?
        <IgnoreCompareAttribute()>
        <MaxRangeDecimal(3)>
        Public Property Order As Decimal
        <MaxRangeDecimal(3)>
        Public Property Level As Decimal
        ''' <summary>
        ''' DataAnnotations validation limits the value to 20 characters and the description to 80.
        ''' </summary>
        <MaxLength(20)>
        Public Property MaterialValue As String
        <MaxLength(80)>
        Public Property MaterialDescription As String

        Public Property DisplayedValue As String
        Public Property Children As List(Of FormulationMaterialComparisonDTO)
    End Class
End Namespace
