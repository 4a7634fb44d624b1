' Provides shared helpers for a spreadsheet business object: converting merged-cell lists to and
' from one "~"-joined string, deciding whether a cell DTO carries any content or styling, and
' rounding nullable decimals. The two GetMergedCells overloads undo each other for non-empty
' input, and both return Nothing for empty input. ForceSpreadsheetUpdate clears the shared flag
' mUpdateBasedOnChangeTracking only while its callback runs.
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet

Namespace SpreadSheet
Partial Public Class SpreadSheetBase
    Inherits Base.BusinessObject

#Region "Constructors"
    Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub
#End Region

#Region "Methods"
#Region "Internal"

    ''' <summary>
    ''' Blank or Nothing input returns Nothing rather than an empty list; "A1~B2" gives {"A1",
    ''' "B2"}.
    ''' </summary>
    Friend Shared Function GetMergedCells(aCells As String) As List(Of String)

        If Not String.IsNullOrWhiteSpace(aCells) Then
            Return aCells.Split(New Char() {"~"c}).ToList()
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Joins the items with "~", so {"A1", "B2", "C3"} gives "A1~B2~C3"; Nothing or an empty list
    ''' returns Nothing.
    ''' </summary>
    Friend Shared Function GetMergedCells(aCells As List(Of String)) As String

        Dim mergedCells As String = Nothing

        If aCells IsNot Nothing AndAlso aCells.Count > 0 Then

            mergedCells = aCells.Item(0)

            For i As Int32 = 1 To aCells.Count - 1
                mergedCells = mergedCells & "~" & aCells.Item(i)
            Next

        End If

        Return mergedCells

    End Function

    ''' <summary>
    ''' Nothing counts as empty. A cell with no content or styling is empty only when Enable is
    ''' unset or True, so a disabled but otherwise bare cell counts as non-empty.
    ''' </summary>
    Friend Shared Function IsEmpty(aObj As SheetCellDTO) As Boolean

        If aObj Is Nothing Then Return True

        If aObj.Validation Is Nothing AndAlso
                aObj.BorderBottom Is Nothing AndAlso
                aObj.BorderLeft Is Nothing AndAlso
                aObj.BorderTop Is Nothing AndAlso
                aObj.BorderRight Is Nothing AndAlso
                Not aObj.Bold.GetValueOrDefault() AndAlso
                Not aObj.Italic.GetValueOrDefault() AndAlso
                Not aObj.Underline.GetValueOrDefault() AndAlso
                Not aObj.Wrap.GetValueOrDefault() AndAlso
                Not aObj.FontSize.HasValue AndAlso
                String.IsNullOrWhiteSpace(aObj.Value) AndAlso
                String.IsNullOrWhiteSpace(aObj.Format) AndAlso
                String.IsNullOrWhiteSpace(aObj.Formula) AndAlso
                String.IsNullOrWhiteSpace(aObj.TextAlign) AndAlso
                String.IsNullOrWhiteSpace(aObj.VerticalAlign) AndAlso
                String.IsNullOrWhiteSpace(aObj.Background) AndAlso
                String.IsNullOrWhiteSpace(aObj.Editor) AndAlso
                String.IsNullOrWhiteSpace(aObj.Color) AndAlso
                String.IsNullOrWhiteSpace(aObj.FontFamily) AndAlso
                String.IsNullOrWhiteSpace(aObj.Link) Then
            Return aObj.Enable.GetValueOrDefault(True)
        End If

        Return False

    End Function

    Friend Shared Function NormalizeDecimal(aValue As Decimal?,
                                            Optional ByVal aScale As Int32 = 0) As Decimal?

        If aValue.HasValue Then
            ' AwayFromZero rounds 2.5 at scale 0 to 3, where banker's rounding would give 2.
            Return Decimal.Round(aValue.Value, aScale, MidpointRounding.AwayFromZero)
        Else
            Return aValue
        End If

    End Function

    ''' <summary>
    ''' The Finally block sets the flag back to True even if the callback throws.
    ''' </summary>
    Friend Sub ForceSpreadsheetUpdate(ByVal aCallback As Action)

        mUpdateBasedOnChangeTracking = False
        Try
            aCallback.Invoke()
        Finally
            mUpdateBasedOnChangeTracking = True
        End Try

    End Sub
#End Region
#End Region

#Region "*** Members ***"
#Region "Static"
    ''' <summary>
    ''' The highest row number a cell name may carry; the spreadsheet evaluator accepts rows up to
    ''' the same bound.
    ''' </summary>
    Protected Friend Const MAX_ROWS As Integer = 2000

    ''' <summary>
    ''' The row part allows as many digits as MAX_ROWS has, four, so the pattern accepts "A9999" and
    ''' does not enforce the 2000 bound.
    ''' </summary>
    Protected Friend Shared ReadOnly CELL_ID_PATTERN As Regex = New Regex("^([A-Z]{1," & Common.SpreadSheetUtilities.ColumnIndexToColumnLetter(49).Length & "})([0-9]{1," & MAX_ROWS.ToString.Length & "})$")

#End Region

#Region "Instance"
    Protected mUpdateBasedOnChangeTracking As Boolean = True
    ''' <summary>
    ''' Unanchored, so it finds a GET("...") call anywhere in a formula text.
    ''' </summary>
    Protected ReadOnly GET_FORMULA_PATTERN As Regex = New Regex("GET\("".+""\)")

#End Region
#End Region

End Class
End Namespace
