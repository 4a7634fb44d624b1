Imports System.Globalization
Imports System.Reflection
Imports Moq
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Plate
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports Xunit

''' <summary>
''' Test of the non-public plate details reader filling a well's layout field from the plate cell at
''' the well's row and column.
''' </summary>
Public Class Part016PlateTests

    ''' <summary>A well's date cell shows the value of the reanalysis its plate cell names, not the superseded base value.</summary>
    <Fact>
    Public Sub WellDateCell_ShowsTheReanalysisValue()
        Dim lSession As New Mock(Of ISession(Of RnDConnection))
        ' The session's culture decides how the date text is written, so the assert formats the
        ' expected date with the same en-US culture.
        lSession.SetupGet(Function(s) s.UserApplicationCulture).Returns("en-US")
        Dim lCell As New RndvScMeCell With {.VALUE = "2020-01-02", .CELL_TP = CellType.DateControl, .CELL_SHORT_DESC = "Date"}
        ' The base cell and its reanalysis hold different values. The plate cell's REANALYSIS of 1
        ' matches this reanalysis row, so only the reanalysis value should appear.
        lCell.RndvRScMeCell.Add(New RndvRScMeCell With {.REANALYSIS = 1D, .VALUE_S = "2021-03-04"})
        Dim lWell As New PlateWellDto With {.RowNo = 1D, .ColumnNo = 1D}
        Dim lReaderType = GetType(WellLayoutPreference).Assembly.GetType("RnD.BusinessLayer.EF.Plate.PlateDetailsReader", True)
        Dim lReader = Activator.CreateInstance(lReaderType, New Object() {lSession.Object})

        ' The method is non-public and reached by reflection. It receives the well, one plate cell
        ' at row 1 and column 1, and the preference to show only the current analysis.
        lReaderType.GetMethod("FillInWellMethodCellInformation", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lReader, New Object() {lWell,
            New List(Of RndvPlScMeCell) From {New RndvPlScMeCell With {.ROWNR = 1D, .COLNR = 1D, .REANALYSIS = 1D, .RndvScMeCell = lCell}},
            New List(Of WellLayoutPreference) From {New WellLayoutPreference With {.PreferenceName = "DisplayOnlyCurrentRnDSampleAnalysis", .PreferenceValue = "True"}}})

        Assert.Equal(New Date(2021, 3, 4).ToString(New CultureInfo("en-US")), lWell.WellLayoutFields.Single().Value)
    End Sub

End Class
