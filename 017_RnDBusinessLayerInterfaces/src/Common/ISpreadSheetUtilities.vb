' Declares spreadsheet cell-name helpers. Row and column numbers are read from a
' regular-expression Match, and a string reference resolves to an ISpreadSheetCellReference.
Imports System.Text.RegularExpressions

Namespace Common
    Public Interface ISpreadSheetUtilities
        Function IsValidCell(aCellName As String) As Boolean
        Function GetRowNumber(aMatch As Match) As Integer
        Function GetColumnNumber(aMatch As Match) As Integer
        Function GetCellReference(aCellReference As String) As ISpreadSheetCellReference
    End Interface
End Namespace
