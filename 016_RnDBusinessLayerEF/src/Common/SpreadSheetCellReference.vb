' Parses a sheet-qualified reference such as Sheet1!$B$3 into a sheet name plus a row and a column
' number, and throws InvalidSpreadSheetCellReference when it cannot. The supplied utilities object
' turns the cell part into numbers.
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports PostSharp.Patterns.Diagnostics
Imports System.Text.RegularExpressions

Namespace Common
    Public Class SpreadSheetCellReference
        Implements ISpreadSheetCellReference

        Public Sub New(aCellReference As String, aSpreadSheetUtils As ISpreadSheetUtilities)
            ' The sheet group is greedy, so it runs to the last '!'. The dollar signs are
            ' optional, so absolute and relative forms both match.
            Dim lMatch = NameExtract.Match(aCellReference)

            If lMatch.Success Then
                _SheetName = lMatch.Groups("sheet").Value
                ' The column and row groups may each match empty text. The rejoined cell is
                ' checked again so that input such as 'Sheet1!' is rejected instead of reaching
                ' the number parsing.
                Dim lCell = $"{lMatch.Groups("column").Value}{lMatch.Groups("row").Value}"
                Dim lCellMatch = SpreadSheetBase.CELL_ID_PATTERN.Match(lCell)
                If Not lCellMatch.Success Then
                    Throw New InvalidSpreadSheetCellReference(aCellReference)
                End If

                _Row = aSpreadSheetUtils.GetRowNumber(lCellMatch)
                _Column = aSpreadSheetUtils.GetColumnNumber(lCellMatch)
            Else
                Throw New InvalidSpreadSheetCellReference(aCellReference)
            End If
        End Sub

        Private Shared NameExtract As New Regex("^(?<sheet>.*)!\$?(?<column>[A-z]*)\$?(?<row>[0-9]*)$")
        Public ReadOnly Property SheetName As String Implements ISpreadSheetCellReference.SheetName
        Public ReadOnly Property Row As Integer Implements ISpreadSheetCellReference.Row
        Public ReadOnly Property Column As Integer Implements ISpreadSheetCellReference.Column
    End Class
End Namespace
