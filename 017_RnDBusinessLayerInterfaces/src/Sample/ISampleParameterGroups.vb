' Declares the sample-level operations on parameter groups: reads of differing depth keyed by a
' nullable sample id, reanalysis and cancellation of one group, creation of group details from
' sample-type information, and saving an edited list together with the earlier one.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency

Namespace Sample
    Public Interface ISampleParameterGroups

        Function GetHeaders(aSampleID As [Decimal]?) As IQueryable(Of ParameterGroupHeaderDTO)

        Function GetMixedDtos(aSampleId As Decimal) As IQueryable(Of MixedParameterGroupDTO)
        ''' <summary>
        ''' When the flag is omitted it takes its default of True, so a call such as GetAll(id) asks
        ''' for nested types.
        ''' </summary>
        Function [GetAll](aSampleID As [Decimal]?, Optional aIncludeNestedTypes As Boolean = True) As IQueryable(Of ParameterGroupFullDTO)

        Function ReanalyseParameterGroup(aParameterGroupFullDto As ParameterGroupFullDTO) As ParameterGroupFullDTO

        Sub InitAndCreateDetails(aSampleId As [Decimal]?, aSampleTypeInformation As ISampleTypeInformation)

        Sub Update(aNewParameterGroups As List(Of ParameterGroupFullDTO), aOldParameterGroups As List(Of ParameterGroupFullDTO))

        Sub Cancel(aParameterGroup As ParameterGroupFullDTO)
        ''' <summary>
        ''' Unlike the parameter and method versions, this takes a parent id rather than a sample
        ''' id, and takes no test plan item.
        ''' </summary>
        Function GetAssignmentResult(aParentId As Decimal, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean
    End Interface
End Namespace
