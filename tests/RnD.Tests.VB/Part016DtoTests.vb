Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports Xunit

''' <summary>
''' Tests of DTO equality, a record round trip, a column comparer, method metadata, a pivot header
''' builder and SQL literal parsing; several reach non-public members through reflection.
''' </summary>
Public Class Part016DtoTests

    <Fact>
    Public Sub RequestClassesMatchByTheirRequestType()
        Dim lOld As New RequestClassDTO With {.RequestType = "STAB", .Description = "Stability"}
        ' Equality looks only at RequestType, so a changed Description still compares equal.
        ' Comparing with Nothing gives False rather than throwing.
        Assert.True(lOld = New RequestClassDTO With {.RequestType = "STAB", .Description = "Renamed"})
        Assert.True(lOld <> New RequestClassDTO With {.RequestType = "QC"})
        Assert.False(lOld = Nothing)
    End Sub

    <Fact>
    Public Sub ASampleTypeMapsToItsDtoAndBackToTheRecord()
        Dim lRecord As New RndvSt With {.ST = 12D, .VERSION = 2D, .SHORT_DESC = "Tablet", .SHELF_LIFE_VAL = 36D, .SHELF_LIFE_UNIT = "MONTH"}
        Dim lDto As SampleTypeFullDTO = CustomMapper.Map(lRecord, CType(Nothing, SampleTypeFullDTO))
        Assert.Equal(12D, lDto.ID)

        lDto.ShortDescription = "Capsule"
        Dim lTarget As New RndvSt
        Assert.Same(lTarget, CustomMapper.Map(lDto, lTarget))
        ' ID, version and shelf-life value survive the round trip, while the edited short
        ' description replaces the original one.
        Assert.Equal({12D, 2D, 36D}, {lTarget.ST, lTarget.VERSION, lTarget.SHELF_LIFE_VAL})
        Assert.Equal("Capsule", lTarget.SHORT_DESC)
        Assert.Equal("MONTH", lTarget.SHELF_LIFE_UNIT)
    End Sub

    <Fact>
    Public Sub ColumnsThatCompareEqualHashAlikeWhenOneNameIsNothing()
        Dim lComparer As New RnD.BusinessLayer.EF.Layout.PropertyMetadataDTOEqualityComparer
        Dim lNoName As New PropertyMetadataDTO With {.Name = Nothing, .ColumnId = "SC", .ColumnType = "SC_VTP"}
        Dim lEmptyName As New PropertyMetadataDTO With {.Name = "", .ColumnId = "SC", .ColumnType = "SC_VTP"}
        ' The comparer treats a Nothing name and an empty name as equal. Their hash codes must
        ' match as well, or Distinct, which groups by hash first, would keep both items.
        Assert.True(lComparer.Equals(lNoName, lEmptyName))
        Assert.Equal(lComparer.GetHashCode(lNoName), lComparer.GetHashCode(lEmptyName))
        Assert.Single({lNoName, lEmptyName}.Distinct(lComparer))
    End Sub

    ''' <summary>
    ''' DoNothing and Twice are the reflection targets for the MethodMetaData test: a Sub with no
    ''' result and a Function that doubles its argument. They are Public Shared so that GetMethod
    ''' with default binding finds them.
    ''' </summary>
    Public Shared Sub DoNothing()
    End Sub

    Public Shared Function Twice(aValue As Integer) As Integer
        Return aValue * 2
    End Function

    <Fact>
    Public Sub MethodMetaDataTellsSubsFromFunctions()
        Dim lSub As New RnD.BusinessLayer.EF.MetaData.MethodMetaData(GetType(Part016DtoTests).GetMethod("DoNothing"))
        Dim lFunction As New RnD.BusinessLayer.EF.MetaData.MethodMetaData(GetType(Part016DtoTests).GetMethod("Twice"))
        Assert.False(lSub.IsFunction)
        ' CallMe on a Sub returns Nothing. The Function called with 21 returns 42. Nothing is
        ' passed as the target because both methods are Shared.
        Assert.Null(lSub.CallMe(Nothing, New Object() {}))
        Assert.True(lFunction.IsFunction)
        Assert.Equal(42, lFunction.CallMe(Nothing, New Object() {21}))
    End Sub

    <Fact>
    Public Sub APivotHeaderListsAnAttributesValuesWithoutALeadingSeparator()
        Dim lRequest As New RequestFullDTO With {.Attributes = New List(Of AttributeDTO) From {
            New AttributeDTO With {.ID = 7D, .Value = "A", .Format = "F1"},
            New AttributeDTO With {.ID = 7D, .Value = "B", .Format = "F2"}}}
        ' The layout tuple holds a column type, an attribute id as text, and a label. Id "7"
        ' matches both attributes, so their values join as "A, B" with no leading separator, and
        ' their formats join as "F1,F2".
        Dim lLayout As New List(Of Tuple(Of String, String, String)) From {Tuple.Create("AU_VTP", "7", "Batch")}
        ' PivotTableHeaderSource is a non-public nested type, so it is reached by reflection.
        ' GetLayoutResult is invoked with a Nothing target, as a shared method.
        Dim lSource = GetType(RnD.BusinessLayer.EF.PivotTable.Helpers.PivotTableHelper).GetNestedType("PivotTableHeaderSource", Reflection.BindingFlags.NonPublic)
        Dim lRows = DirectCast(lSource.GetMethod("GetLayoutResult").Invoke(Nothing, New Object() {lRequest, lLayout}), List(Of RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid.RndSuitePivotTableHeaderCellRowsDTO))
        Assert.Equal("A, B", lRows.Single().DisplayedValue)
        Assert.Equal("F1,F2", lRows.Single().FormatValue)
    End Sub

    <Fact>
    Public Sub AQuotedSqlLiteralBecomesAParameterHoldingItsText()
        Dim lParse = GetType(RnD.BusinessLayer.EF.QueryObject.SqlQueryMethods).GetMethod("ParseSQL", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The doubled quote inside the literal is an escaped quote. The whole literal becomes @p0,
        ' and its parameter holds the unescaped text O'Brien.
        Dim lResult = DirectCast(lParse.Invoke(Nothing, New Object() {"SELECT NAME FROM CUSTOMERS WHERE NAME = 'O''Brien'", Nothing}), Tuple(Of String, List(Of Data.SqlClient.SqlParameter)))
        Assert.Equal("SELECT NAME FROM CUSTOMERS WHERE NAME = @p0", lResult.Item1)
        Assert.Equal("O'Brien", lResult.Item2.Single().Value)
    End Sub

End Class
