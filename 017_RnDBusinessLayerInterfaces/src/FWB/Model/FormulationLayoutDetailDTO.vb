' Describes one column of a formulation layout: which layout, version and request it belongs to,
' its place in the sequence and how the column is shown, sorted, protected and formatted. The
' class is serialized under the element name FormulationLayoutColumnDefinition rather than its own
' class name. Several column flags use NullableBool, so each can be left unset as well as true or
' false.
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace FWB.Model
<YAXSerializeAs("FormulationLayoutColumnDefinition")>
Public Class FormulationLayoutDetailDTO
    Inherits BaseDTO
    Implements IDTOWithSequence

    ''' <summary>
    ''' Request is the only member marked Required, so data-annotation validation fails when it is
    ''' missing.
    ''' </summary>
    <Required>
    Public Property Request As Decimal
    Public Property Layout As Decimal
    Public Property LayoutVersion As Decimal

    ''' <summary>
    ''' Nullable so that a column can have no sequence; this is the ordering value exposed through
    ''' IDTOWithSequence.
    ''' </summary>
    Public Property Sequence As Nullable(Of Decimal) Implements IDTOWithSequence.Sequence
    Public Property LayoutType As LayoutType
    Public Property ShortDescription As String
    Public Property Aggregate As String '// This is the materialtype for these columns. If blank or null, it's valid for all rows (non-glyph type) OR the structure for the glyph rows/columns
    Public Property ColumnID As String
    Public Property ColumnType As String
    Public Property ColumnIDDescription As String
    Public Property ColumnTypeDescription As String
    Public Property ColumnLength As Decimal
    Public Property ColumnOrder As Decimal
    Public Property ColumnAscending As String
    Public Property ColumnAlignmentHeader As Alignment '// The default alignment of the column header for this view
    Public Property ColumnAlignment As Alignment
    Public Property ColumnHidden As NullableBool
    Public Property ColumnProtected As NullableBool
    Public Property ColumnFrozen As NullableBool
    Public Property ColumnResizable As NullableBool
    Public Property ColumnFilterable As NullableBool
    Public Property DisplayFormat As String
    Public Property DisplayStyle As Nullable(Of Decimal)
    Public Property DisplayTitle As String
    Public Property DisplayType As DisplayType
    Public Property DisplayWidth As Nullable(Of Decimal)
    Public Property LogHistory As NullableBool
    ''' <summary>
    ''' Stored as plain text and not evaluated by this class.
    ''' </summary>
    Public Property DefaultFormula As String
End Class
End Namespace
