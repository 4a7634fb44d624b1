' Declares the parameter-profile queries for a sample type id and version, whose keys are nullable
' here. It also covers the profiles assignable to a sample under task filters, full sample types,
' and profile relations.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeParameterProfiles


        Function GetHeaders(aSampleTypeId As [Decimal]?, aSampleTypeVersion As [Decimal]?) As IEnumerable(Of ParameterProfileHeaderDTO)

        Function [GetAssignableParameterProfiles](aSampleId As [Decimal]?, taskfilters As List(Of TaskFilterDTO)) As IEnumerable(Of MixedParameterGroupDTO)

        Function GetAll(aSampleTypeId As [Decimal]?, aSampleTypeVersion As [Decimal]?) As IQueryable(Of ParameterProfileHeaderDTO)

        Function GetFull() As IEnumerable(Of SampleTypeFullDTO)

        Function GetHeaderRelations(aSampleTypeId As Decimal?, aSampleTypeVersion As Decimal?) As IQueryable(Of SampleTypeParameterProfileHeaderDTO)

    End Interface
End Namespace
