' Converts between spreadsheet column letters and zero-based column indexes, reads row and column
' numbers from a cell-ID regex match, and builds SpreadSheetCellReference objects by passing
' itself in as the converter.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.Common
Imports System.Text.RegularExpressions

Namespace Common
    Public Class SpreadSheetUtilities
        Implements ISpreadSheetUtilities

        Private Const mAlphabetLetterCount As Integer = 26
        Private Const mBaseLetterByteCode As Integer = 65 'A letter.

        Public Function IsValidCell(aCellName As String) As Boolean Implements ISpreadSheetUtilities.IsValidCell
            Return SpreadSheetBase.CELL_ID_PATTERN.IsMatch(aCellName)
        End Function

        Public Function GetColumnNumber(aMatch As Match) As Integer Implements ISpreadSheetUtilities.GetColumnNumber
            ' Group 1 of the cell-ID match is expected to hold the column letters and group 2 the
            ' row digits.
            Return ColumnLetterToColumnIndex(aMatch.Groups(1).Value)
        End Function

        Public Function GetRowNumber(aMatch As Match) As Integer Implements ISpreadSheetUtilities.GetRowNumber
            ' Turns the one-based row into a zero-based one: "3" gives 2. Int32.Parse throws on an
            ' empty or non-numeric group.
            Return CInt(Int32.Parse(aMatch.Groups(2).Value) - 1)
        End Function

        Public Shared Function ColumnLetterToColumnIndex(ByVal colLetter As String) As Integer
            Dim columnNumber As Integer = 0
            ' This is base 26 with no zero digit, where A..Z map to 1..26. For "AB": A gives 1,
            ' then 1*26+2 = 28, and subtracting 1 gives 27. Only uppercase letters land in 1..26.
            Dim asciiBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(colLetter)

            For i As Integer = 0 To asciiBytes.Length - 1
                Dim value As Integer = asciiBytes(i) - 64
                'The number of letters in the alphabet is treated like a counting radix
                columnNumber = columnNumber * mAlphabetLetterCount + value
            Next
            'This column number will be one-based, so decrement to get zero-based
            Return columnNumber - 1
        End Function

        Public Shared Function ColumnIndexToColumnLetter(ByVal colIndex As Integer) As String
            ' This is the inverse, built by recursion. For index 27: 27 >= 26, so it recurses on
            ' 27\26-1 = 0, giving "A", then appends Chr(65 + 27 Mod 26) = "B", making "AB". The -1
            ' makes up for the missing zero digit.
            Return (If(colIndex >= mAlphabetLetterCount, ColumnIndexToColumnLetter((colIndex \ mAlphabetLetterCount) - 1), String.Empty) & Convert.ToChar(mBaseLetterByteCode + colIndex Mod mAlphabetLetterCount))
        End Function

        Public Function GetCellReference(aCellReference As String) As ISpreadSheetCellReference Implements ISpreadSheetUtilities.GetCellReference
            Return New SpreadSheetCellReference(aCellReference, Me)
        End Function

    End Class
End Namespace
