Imports System.Reflection
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Common
Imports Xunit

Public Class Part016FormattingTests

    ''' <summary>
    ''' Formats that need no lookup: a numeric value that rounds up to 10 keeps its integer digits,
    ''' fixed-length text whose width is its own length keeps a leading sign, and an integer format
    ''' shows a value below the Integer range as '#'.
    ''' </summary>
    <Theory>
    <InlineData(9.9999, Nothing, "N3", "10")>
    <InlineData(Nothing, "<12", "C3", "<12")>
    <InlineData(-3000000000.0, Nothing, "I5", "#####")>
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

End Class
