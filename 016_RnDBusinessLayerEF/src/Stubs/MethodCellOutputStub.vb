' Extends MethodCellStub with output data. The copy constructor takes over the twelve identifying
' properties of an existing cell stub. The added properties hold Save-prefixed node, version and
' reanalysis values, a Y index, a cell value string, and spreadsheet output position and ids.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Stubs
    Public Class MethodCellOutputStub
        Inherits MethodCellStub
        Implements IBaseStub

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Copies each listed property from the given stub, which must not be Nothing because the
        ''' first read would fail. Properties added by this class keep their defaults.
        ''' </summary>
        Friend Sub New(aMethodCellStub As MethodCellStub)
            Me.SampleId = aMethodCellStub.SampleId
            Me.ParameterGroup = aMethodCellStub.ParameterGroup
            Me.ParameterGroupNode = aMethodCellStub.ParameterGroupNode
            Me.Parameter = aMethodCellStub.Parameter
            Me.ParameterNode = aMethodCellStub.ParameterNode
            Me.Method = aMethodCellStub.Method
            Me.MethodNode = aMethodCellStub.MethodNode
            Me.Reanalysis = aMethodCellStub.Reanalysis
            Me.Cell = aMethodCellStub.Cell
            Me.CellType = aMethodCellStub.CellType
            Me.CellNode = aMethodCellStub.CellNode
            Me.SpreadSheet = aMethodCellStub.SpreadSheet

        End Sub

        ''' <summary>
        ''' Node and reanalysis values are nullable, but version values are plain Decimal, so an
        ''' unset version reads as 0 rather than Nothing.
        ''' </summary>
        Property SaveParameterGroupNode As Decimal?
        Property SaveParameterProfileVersion As Decimal
        Property SaveParameterNode As Decimal?
        Property SaveParameterDefinitionVersion As Decimal
        Property SaveMethodNode As Decimal?
        Property SaveMethodDefinitionVersion As Decimal
        Property SaveEquipmentVersion As Decimal
        Property SaveIdNode As Decimal?
        Property SaveReanalysis As Decimal?

        Property IndexY As Decimal
        Property SpreasheetCellValue As String

        ''' <summary>
        ''' Each output coordinate and id is nullable, so any of them can be left unset on its own.
        ''' </summary>
        Property SpreadSheetOutputRow As Decimal?
        Property SpreadSheetOutputColumn As Decimal?
        Property SpreadSheetId As Decimal?
        Property SpreadsheetWorksheetId As Decimal?
    End Class
End Namespace
