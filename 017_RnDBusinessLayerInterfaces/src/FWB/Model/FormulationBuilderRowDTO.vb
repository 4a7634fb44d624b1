' One material row of a builder sheet, holding its cells, prices and attributes, with parentId,
' hasChildren, Level and Order describing where it sits in a hierarchy.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Interfaces

Namespace FWB.Model
    Public Class FormulationBuilderRowDTO
        Inherits BaseDTO

        Public Property Cells As List(Of FormulationBuilderRowCellDTO)
        Public Property Prices As List(Of FormulationPriceDTO)
        Public Property Attributes As List(Of FormulationBuilderAttributeDTO)

        ''' <summary>
        ''' Creates all three lists, so a new row starts with empty collections rather than Nothing
        ''' and callers can Add to them at once.
        ''' </summary>
        Public Sub New()
            Me.Cells = New List(Of FormulationBuilderRowCellDTO)
            Me.Attributes = New List(Of FormulationBuilderAttributeDTO)
            Me.Prices = New List(Of FormulationPriceDTO)
        End Sub

        ''' <summary>
        ''' MaxLength caps MaterialValue at 20 characters and Description at 80.
        ''' </summary>
        <MaxLength(20)>
        Public Property MaterialValue As String
        <MaxLength(80)>
        Public Property Description As String
        Public Property SP As Decimal
        Public Property SP_Version As Decimal
        Public Property parentId As Decimal?
        Public Property id As Decimal
        Public Property hasChildren As Boolean
        Public Property Level As Decimal
        Public Property Order As Decimal
    End Class

End Namespace
