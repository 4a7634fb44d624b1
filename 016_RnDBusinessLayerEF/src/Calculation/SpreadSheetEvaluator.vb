' Base for calculator cells backed by a spreadsheet DTO that the subclass supplies through
' GetSpreadSheet. Expressions address it only through GetStringProperty. Text matching the cell
' pattern is read from the first worksheet after a range check. Any other text is looked up among
' the defined names and resolved to a sheet and cell. Cell text becomes a numeric value when it
' parses and a string otherwise; absent rows, cells or values yield EmptyValue.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces

Namespace Calculation
    Public MustInherit Class SpreadSheetEvaluator
        Implements IVariableCell

        ''' <summary>
        ''' Created on first use by the SpreadSheetUtilities property.
        ''' </summary>
        Private mSpreadSheetUtilities As ISpreadSheetUtilities = Nothing

        Public MustOverride ReadOnly Property Id As String Implements IVariableCell.Id

        Protected MustOverride Function GetSpreadSheet() As SpreadSheetDTO

        Public MustOverride Function GetCellDTO() As BaseDTO Implements IHasDTO.GetCellDTO

        ''' <summary>
        ''' Spreadsheets have no index, plain property or terminal value by default; subclasses may
        ''' override these.
        ''' </summary>
        Public Overridable Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException
        End Function

        Public Overridable Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            Throw New NoSpecificPropertyException(aProperty)
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            ' Direct references are limited to rows 0 to 2000 and columns 0 to 50 inclusive, so
            ' row 2001 or column 51 throws InvalidCellReference. They are read only from
            ' Sheets(0).
            If SpreadSheetUtilities.IsValidCell(aProperty) Then
                Dim lMatch As Match = SpreadSheet.SpreadSheetBase.CELL_ID_PATTERN.Match(aProperty)
                Dim lRowNr As Integer = SpreadSheetUtilities.GetRowNumber(lMatch)
                Dim lColumnNr As Integer = SpreadSheetUtilities.GetColumnNumber(lMatch)
                If lRowNr < 0 OrElse lRowNr > 2000 OrElse lColumnNr < 0 OrElse lColumnNr > 50 Then
                    Throw New InvalidCellReference(aProperty)
                Else
                    Return New PrimitiveCellEvaluator(GetValueOfCell(GetSpreadSheet.Sheets(0), lRowNr, lColumnNr))
                End If
            Else
                ' here we should check if it is not a defined name in the Spreadsheet
                Dim lDtoName As Global.RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadsheetNameDTO = GetSpreadSheetNameOrDefault(aProperty)
                If lDtoName Is Nothing Then
                    Throw New NoSpecificPropertyException(aProperty)
                Else
                    Return New PrimitiveCellEvaluator(GetValueOfNamedCell(lDtoName))
                End If
            End If
        End Function

        Private Function GetSpreadSheetNameOrDefault(aName As String) As SpreadsheetNameDTO
            Return GetSpreadSheet.Names.FirstOrDefault(Function(x) x.Name.Equals(aName, StringComparison.InvariantCultureIgnoreCase))
        End Function

        Private Function GetValueOfCell(aSheet As WorkSheetDTO, aRowNr As Integer, aColumnNr As Integer) As IValueType
            ' Rows and cells are found by their ID values rather than list position, so gaps are
            ' allowed; a missing row, a missing cell or a Nothing value falls through to
            ' EmptyValue.
            Dim lRow As SheetRowDTO = aSheet.Rows.FirstOrDefault(Function(x) x.ID = aRowNr)
            Dim lResult As IValueType = EmptyValue.Instance
            If lRow IsNot Nothing Then
                Dim lCell As SheetCellDTO = lRow.Cells.FirstOrDefault(Function(x) x.ID = aColumnNr)
                If lCell IsNot Nothing AndAlso lCell.Value IsNot Nothing Then
                    Dim lNumericValue As Double
                    ' Parsing uses NumberStyles.Any with the project culture; text such as abc
                    ' fails to parse and is kept as a StringValue.
                    If Double.TryParse(lCell.Value, NumberStyles.Any, Constants.CustomConstants.Culture, lNumericValue) Then
                        Return New NumericValue(lNumericValue)
                    Else
                        Return New StringValue(lCell.Value)
                    End If
                End If
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Named references get no row or column range check, unlike direct cell references.
        ''' </summary>
        Private Function GetValueOfNamedCell(lNameDto As SpreadsheetNameDTO) As IValueType
            Try
                Dim lCellReference As ISpreadSheetCellReference = SpreadSheetUtilities.GetCellReference(lNameDto.Value)
                ' Sheet names compare with String.Equals, which is ordinal and case-sensitive; a
                ' name pointing to an unknown sheet yields EmptyValue.
                Dim lSheet As WorkSheetDTO = GetSpreadSheet.Sheets.FirstOrDefault(Function(x) x.Name.Equals(lCellReference.SheetName))
                If lSheet IsNot Nothing Then
                    Return GetValueOfCell(lSheet, lCellReference.Row, lCellReference.Column)
                Else
                    Return EmptyValue.Instance
                End If
            Catch ex As InvalidSpreadSheetCellReference
                Return EmptyValue.Instance
            End Try
        End Function

        Public Overridable Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException
        End Function

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.SpreadSheet
            End Get
        End Property

        Public ReadOnly Property SpreadSheetUtilities As ISpreadSheetUtilities
            Get
                If mSpreadSheetUtilities Is Nothing Then
                    mSpreadSheetUtilities = New Common.SpreadSheetUtilities
                End If
                Return mSpreadSheetUtilities
            End Get
        End Property
    End Class
End Namespace
