Imports RnD.BusinessLayer.Interfaces.Model

Namespace ParameterDefinition
    ''' <summary>
    ''' Chart types linked to a parameter definition, keyed by its id and version. Update takes the
    ''' new and old lists plus the parent key.
    ''' </summary>
    Public Interface IParameterDefinitionChartTypes

#Region "Methods"

        ''' <summary>
        ''' Returns the chart type headers themselves; GetHeaderRelations returns the link records
        ''' instead.
        ''' </summary>
        Function GetHeaders(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of ChartTypeHeaderDTO)

        ''' <summary>
        ''' Gets a list of all headers (ids and versions) of parameterdefinition chart types given an aId and aVersion
        ''' </summary>
        ''' <param name="aParameterDefinitionId">Id of the aParameterDefinition</param>
        ''' <param name="aParameterDefinitionVersion">Version of the aParameterDefinition</param>
        ''' <returns>A LRptd LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetHeaderRelations(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IQueryable(Of ParameterDefinitionChartTypeDTO)

        ''' <summary>
        ''' Updates the parameterdefinitionCharttypes given the old & new data
        ''' </summary>
        ''' <param name="aOldChartTypes"></param>
        ''' <param name="aNewChartTypes"></param>
        ''' <param name="aParentId"></param>
        ''' <param name="aParentVersion"></param>
        ''' <remarks></remarks>
        Sub Update(aNewChartTypes As List(Of ParameterDefinitionChartTypeDTO), aOldChartTypes As List(Of ParameterDefinitionChartTypeDTO),
                   aParentId As Decimal, aParentVersion As Decimal)

#End Region

    End Interface
End Namespace
