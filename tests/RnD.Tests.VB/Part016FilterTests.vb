Imports System.Reflection
Imports Moq
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.EF.Task.Expression
Imports RnD.BusinessLayer.EF.Unilink.FilterResolvers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports Xunit

Public Class Part016FilterTests

    ''' <summary>A group whose leading key has no value keeps the operator that joins it to the rest.</summary>
    <Fact>
    Public Sub AnEmptyLeadingKeyOfAGroup_LeavesItsOperatorToTheNextKey()
        Dim lFilters As New List(Of TaskFilterDTO) From {
            New TaskFilterDTO With {.Sequence = 1, .Value = "a"},
            New TaskFilterDTO With {.Sequence = 2, .Value = ""},
            New TaskFilterDTO With {.Sequence = 3, .Value = "c"}}
        Assert.Equal("{1} Or {3}", New Expression(lFilters, "{1} or ({2} and {3})").Optimize().ToString())
    End Sub

    ''' <summary>A sample without the filtered date is passed over, not the whole resolution failed.</summary>
    <Fact>
    Public Sub ADateFilter_SkipsSamplesWithoutThatDate()
        Dim lResolver As New SamplePropertyFilterResolver(Nothing, New Dictionary(Of String, String) From {{"Date1", "2024-03-01T00:00:00+00:00"}}, 1D)
        Dim lKey = lResolver.ExecuteQueryFilters({New SampleFullDTO With {.ID = 1D},
                                                  New SampleFullDTO With {.ID = 2D, .Date1 = New DateTimeOffset(2024, 3, 1, 0, 0, 0, TimeSpan.Zero)}})
        Assert.Equal("2", lKey("ID"))
    End Sub

    ''' <summary>A worksheet whose grid-line state is not set is stored as shown, as it reads back.</summary>
    <Fact>
    Public Sub AWorksheetWithoutAGridLineState_IsStoredWithItsGridLinesShown()
        Dim lSheet = SpreadSheetMapper.Map(Of RndvSpreadSheetOpWs)(New WorkSheetDTO With {.ID = 1D, .Name = "Sheet1"})
        Assert.Null(lSheet.SHOW_GRID_LINES)
        Assert.True(SpreadSheetMapper.Map(lSheet).ShowGridLines)
    End Sub

    ''' <summary>A request's info field is found by its own node number, on its node column.</summary>
    <Fact>
    Public Sub ARequestInfoFieldNodeFilter_MatchesTheFieldNodeColumn()
        Dim lAssembly = GetType(Unilink.EntityLoader).Assembly
        Dim lLoader = Activator.CreateInstance(lAssembly.GetType("RnD.BusinessLayer.EF.Unilink.EntityLoaders.InfoFieldOfRequestEntityLoader"), New Object() {Nothing, Nothing, 1D, Nothing, Nothing})
        Dim lFilter = Activator.CreateInstance(lAssembly.GetType("RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.Property.InfoFieldOfRequestPropertyFilter"), True)
        Assert.True(CBool(lFilter.GetType().GetMethod("Apply").Invoke(lFilter, New Object() {lLoader, "InfoFieldNodeNumber", "2"})))
        Assert.Equal(" WHERE entity.IINODE = @p0", CStr(lLoader.GetType().GetProperty("WhereClause", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(lLoader)))
    End Sub

    ''' <summary>The sample creation screen offers the active tasks of the sample list's task type.</summary>
    <Fact>
    Public Sub SampleCreationPreferences_OfferTheSampleListTasks()
        Dim lTasks As New TaskProvider(New List(Of RndvTk) From {New RndvTk With {.TK = 7D, .TK_TP = "sclist", .SHORT_DESC = "Samples", .ACTIVE = NullableBool.True}}.AsQueryable())
        Dim lPreferences As New Mock(Of IPreferenceProvider)
        lPreferences.Setup(Function(x) x.GetPreferenceValues(It.IsAny(Of List(Of String)))).Returns(New Dictionary(Of String, String))
        Dim lConfiguration = New Task.SampleCreationPreferenceConfiguration(New Mock(Of ILayoutProvider)().Object, lTasks, lPreferences.Object).LoadConfiguration()
        Assert.Equal("7", lConfiguration.PreferenceOptions.Single(Function(x) x.PreferenceName = "sclistTk").Values.Single().PreferenceValue)
    End Sub

End Class
