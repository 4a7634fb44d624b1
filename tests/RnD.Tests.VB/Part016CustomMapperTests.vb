Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports Xunit

''' <summary>
''' Tests of CustomMapper's overloads between entity records and DTOs, covering the compiled
''' projection, dispatch on run-time types and list mapping.
''' </summary>
Public Class Part016CustomMapperTests

    <Fact>
    Public Sub MapCopiesAnEntityIntoANewDtoAndBack()
        Dim lEntity As New RndvCy With {.VERSION = 3D, .CHART_TITLE = "Viscosity", .DATAPOINT_CNT = 12D, .ASSIGN_CF = "AssignChart"}

        ' A typed Nothing picks the entity-to-ChartTypeFullDTO overload, and the mapper creates
        ' the DTO itself when no target is given.
        Dim lDto As ChartTypeFullDTO = CustomMapper.Map(lEntity, CType(Nothing, ChartTypeFullDTO))
        Assert.Equal(3D, lDto.ObjectVersion)
        Assert.Equal("Viscosity", lDto.ChartTitle)
        Assert.Equal(12D, lDto.DatapointCount)
        Assert.Equal("AssignChart", lDto.AssignmentCustomFunction)

        lDto.ChartTitle = "Density"
        Dim lTarget As New RndvCy
        ' Mapping back into an existing entity returns that same instance. VERSION keeps its
        ' value, so fields other than the edited title also go back.
        Assert.Same(lTarget, CustomMapper.Map(lDto, lTarget))
        Assert.Equal("Density", lTarget.CHART_TITLE)
        Assert.Equal(3D, lTarget.VERSION)
    End Sub

    <Fact>
    Public Sub TheCompiledProjectionMapsAsTheExpressionDoes()
        Dim lEntity As New RndvCy With {.VERSION = 2D, .X_AXIS_TITLE = "Time"}
        ' The compiled projection is called straight as a delegate and checked on a field the Map
        ' test does not set.
        Dim lDto As ChartTypeFullDTO = CustomMapper.RndvCy_FullDtoCompiled(lEntity)
        Assert.Equal("Time", lDto.XAxisTitle)
        Assert.Equal(2D, lDto.ObjectVersion)
    End Sub

    <Fact>
    Public Sub MapUnderTypeParametersUsesTheOverloadOfTheRunTimeTypes()
        Dim lEntity As Object = New RndvCy With {.CHART_TITLE = "pH"}
        ' The static types are Object and the header DTO, yet the full-DTO target is filled, so
        ' the overload is chosen by run-time types. A plain Object source has no overload and
        ' throws NotSupportedException.
        Dim lDto As ChartTypeHeaderDTO = CustomMapper.Map(Of Object, ChartTypeHeaderDTO)(lEntity, New ChartTypeFullDTO)
        Assert.IsType(Of ChartTypeFullDTO)(lDto)
        Assert.Equal("pH", lDto.ChartTitle)
        Assert.Throws(Of NotSupportedException)(Function() CustomMapper.Map(Of Object, ChartTypeFullDTO)(New Object, Nothing))
    End Sub

    <Fact>
    Public Sub ListsMapItemByItemIntoTheTargetList()
        Dim lSource As New List(Of RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentDTO) From {
            New RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentDTO With {.ShortDescription = "Water"},
            New RnD.BusinessLayer.Interfaces.FWB.Model.FormulationComponentDTO With {.ShortDescription = "Salt"}}
        ' Items map one by one and keep their source order, since the assert compares sequences.
        Dim lTarget As List(Of RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO) = CustomMapper.Map(lSource, New List(Of RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO))
        Assert.Equal({"Water", "Salt"}, lTarget.Select(Function(aItem) aItem.ShortDescription))
    End Sub

    <Fact>
    Public Sub ASpecSetDtoMapsToTheTableItsTypeNames()
        Dim lSpec As New SpecSetDTO With {.Type = "B", .Sample = 7D, .ParameterGroupNode = 1D, .LowLimit = 0.5}
        ' MapDto chooses the entity type from SpecSetDTO.Type: "B" gives RndvScPaSpb, but "b"
        ' gives Nothing, so the match is case-sensitive.
        Dim lEntity = Assert.IsType(Of RndvScPaSpb)(CustomMapper.MapDto(lSpec))
        Assert.Equal(7D, lEntity.SC)
        Assert.Equal(1D, lEntity.PGNODE)
        Assert.Equal(0.5, lEntity.LOW_LIMIT)
        lSpec.Type = "b"
        Assert.Null(CustomMapper.MapDto(lSpec))
    End Sub

End Class
