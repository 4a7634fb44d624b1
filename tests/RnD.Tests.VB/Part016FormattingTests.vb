Imports System.Reflection
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports Xunit

Public Class Part016FormattingTests

    ''' <summary>
    ''' Formats that need no lookup: a numeric value that rounds up to 10 keeps its integer digits,
    ''' fixed-length text whose width is its own length keeps a leading sign, and an integer format
    ''' shows a value below the Integer range as '#'. A format without a '.' keeps the default
    ''' precision (zero shows as "0", a float gets 6 decimals).
    ''' </summary>
    <Theory>
    <InlineData(9.9999, Nothing, "N3", "10")>
    <InlineData(Nothing, "<12", "C3", "<12")>
    <InlineData(-3000000000.0, Nothing, "I5", "#####")>
    <InlineData(0.0, Nothing, "I", "0")>
    <InlineData(1.5, Nothing, "F", "1.500000")>
    Public Sub FormatResult_ShowsTheFormattedText(aValue As Double?, aText As String, aFormat As String, aExpected As String)
        Dim lFormatter = DirectCast(Activator.CreateInstance(GetType(ValueFormatter), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {Nothing}, Nothing), ValueFormatter)
        Dim lValue As Decimal? = If(aValue.HasValue, CDec(aValue.Value), CType(Nothing, Decimal?))
        Assert.Equal(aExpected, lFormatter.FormatResult(lValue, aText, aFormat).StringValue)
    End Sub

    ''' <summary>A named cell whose reference is not an upper-case cell id is refused as an invalid reference, which the spreadsheet evaluator reads as empty.</summary>
    <Fact>
    Public Sub GetCellReference_OfALowerCaseCell_IsAnInvalidReference()
        Assert.Throws(Of InvalidSpreadSheetCellReference)(Function() New SpreadSheetUtilities().GetCellReference("Sheet1!b5"))
    End Sub

    ''' <summary>A range given from its right end to its left end writes its cells from the left column (B, index 1) on.</summary>
    <Fact>
    Public Sub SetCells_OfARangeGivenRightToLeft_WritesFromTheLeftColumn()
        Dim lCells As New List(Of SheetCellDTO) From {New SheetCellDTO(), New SheetCellDTO(), New SheetCellDTO()}
        Dim lField As New InfoFieldDTO With {.SpreadSheet = New SpreadSheetDTO With {.Sheets = New List(Of WorkSheetDTO) From {New WorkSheetDTO With {.Name = "Sheet1", .Rows = New List(Of SheetRowDTO)}}}}
        Dim lInfoFields As New SampleSpreadSheetInfoField(Nothing)
        lInfoFields.SetCells(lField, "D1:B1", New List(Of List(Of SheetCellDTO)) From {lCells})
        Assert.Equal(New Decimal() {1D, 2D, 3D}, lCells.Select(Function(aCell) aCell.ID).ToArray())
    End Sub

End Class
