Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Enums
Imports Moq
Imports Xunit

Public Class Part016CalculationTests

    ''' <summary>A BOM row's calculated quantity takes the formula's number, whether the evaluator gives it as a Double or a Decimal.</summary>
    <Fact>
    Public Sub BomRowCalculation_StoresTheNumberInTheQuantity()
        Dim lItem As New BillOfMaterialItemFullDTO With {.Quantity = 1D}
        Dim lRow As IBomGridRowEvaluator = New BomGridRowEvaluator(lItem, 0, Nothing)
        lRow.SetPropertyValue("Quantity", New NumericValue(2.5))
        lRow.SetPropertyValue("MaximumQuantity", New DecimalValue(3D))
        Assert.Equal(2.5D, lItem.Quantity)
        Assert.Equal(3D, lItem.MaximumQuantity)
    End Sub

    ''' <summary>A formula reads a defined name of the method's spreadsheet that points at a cell of its second sheet.</summary>
    <Fact>
    Public Sub MethodSheetEvaluation_ReadsADefinedNameOnTheSecondSheet()
        Dim lSpreadSheet As New SpreadSheetDTO With {.Sheets = New List(Of WorkSheetDTO) From {SheetWithA1("First", "4"), SheetWithA1("Second", "3")}}
        lSpreadSheet.Names.Add(New SpreadsheetNameDTO With {.Name = "Rate", .Value = "Second!$A$1"})
        Dim lMethod As New MethodFullDTO With {.MethodCells = New List(Of MethodCellHeaderDTO) From {
            New MethodCellHeaderDTO With {.CellId = 1, .Cell = "Mass", .ValueF = 2.5, .CellType = CellType.SingleLineEditBox},
            New MethodCellHeaderDTO With {.CellId = 2, .Cell = "Volume", .CalculationFormula = "Mass * Sheet['Rate']", .CellType = CellType.CalculatedField},
            New MethodCellHeaderDTO With {.CellId = 3, .Cell = "Sheet", .CellType = CellType.SpreadSheet, .SpreadSheet = lSpreadSheet}}}
        Assert.Equal(7.5D, New MethodSheetEvaluator(Nothing).EvaluateCalculations(lMethod, 2).ValueF)
    End Sub

    ''' <summary>Two dates on their months' last days are whole months apart, also where the later month is the shorter one.</summary>
    <Theory>
    <InlineData(2020, 1, 31, 2020, 2, 29, 1.0)>
    <InlineData(2020, 1, 31, 2020, 3, 31, 2.0)>
    <InlineData(2020, 3, 31, 2020, 4, 30, 1.0)>
    Public Sub MonthsBetween_MonthEnds_CountsWholeMonths(aYear1 As Integer, aMonth1 As Integer, aDay1 As Integer, aYear2 As Integer, aMonth2 As Integer, aDay2 As Integer, aExpected As Double)
        Assert.Equal(aExpected, New Date(aYear2, aMonth2, aDay2).MonthsBetween(New Date(aYear1, aMonth1, aDay1)))
    End Sub

    ''' <summary>A formula with isnull that fails, is calculated once more and fails again asks for no further recalculation.</summary>
    <Fact>
    Public Sub AnIsNullFormulaFailingItsRetry_AsksForNoMoreRecalculation()
        Dim lGetter As New Mock(Of ICellValueTypeGetter)
        lGetter.Setup(Function(g) g.GetCellValueType(It.IsAny(Of String))).Returns(CellValueType.Text)
        Dim lCell As New CalculatedMethodCellEvaluator(New MethodCellHeaderDTO With {.CalculationFormula = "isnull(Mass, 0)"}, lGetter.Object, Nothing)
        lCell.CalculationFailed()
        Assert.True(lCell.RecalculationNeeded)
        lCell.SetResult(RnD.EmptyValue.Instance)
        Assert.False(lCell.RecalculationNeeded)
    End Sub

    Private Shared Function SheetWithA1(aName As String, aValue As String) As WorkSheetDTO
        Return New WorkSheetDTO With {.Name = aName, .Rows = New List(Of SheetRowDTO) From {
            New SheetRowDTO With {.ID = 0, .Cells = New List(Of SheetCellDTO) From {New SheetCellDTO With {.ID = 0, .Value = aValue}}}}}
    End Function

End Class
