' Declares the parameter-definition queries. GetHeaders comes in three shapes: by profile id; by
' task filters with skip and take, returning an ODataWrapper page; and by ODataQueryOptions,
' returning an IQueryable. The interface also covers reads by profile context and five String
' keys, and the definitions assignable to a sample's parameter group.
Imports System.Collections.Generic
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeParameterDefinitions

        Function GetHeaders(aParameterProfileId As Decimal?) As IEnumerable(Of ParameterDefinitionHeaderDTO)

        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements As [Decimal]() = Nothing) As ODataWrapper(Of ParameterDefinitionFullDTO)

        Function GetHeaders(aOqo As ODataQueryOptions(Of ParameterDefinitionFullDTO)) As IQueryable(Of ParameterDefinitionFullDTO)

        Function GetParameterDefinitionHeaderAttribute() As IQueryable(Of ParameterDefinitionFullDTO)

        Function GetAll(aParameterProfileId As [Decimal], aVersion As [Decimal], aContext As [Decimal]?, aKey1 As [String], aKey2 As [String], aKey3 As [String], aKey4 As [String], aKey5 As [String]) As IEnumerable(Of ParameterDefinitionFullDTO)


        Function [GetAssignableParameterDefinitions](aSampleId As [Decimal], aParameterGroup As [Decimal], aParameterGroupNode As [Decimal]) As IEnumerable(Of MixedParameterDTO)


        ''' <summary>
        ''' Takes the same profile id, version, context and five String keys as GetAll, except that
        ''' aContext is a non-nullable Decimal here, while GetAll accepts Nothing.
        ''' </summary>
        Function [GetAssignableParameterDefinitions](aParameterProfileId As [Decimal], aParameterProfileVersion As [Decimal], aContext As [Decimal], aKey1 As [String], aKey2 As [String], aKey3 As [String], aKey4 As [String], aKey5 As [String]) As IEnumerable(Of MixedParameterDTO)

        Function GetActiveParameterDefinitionHeaderAttribute() As IQueryable(Of ParameterDefinitionFullDTO)
    End Interface
End Namespace
