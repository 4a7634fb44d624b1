' Declares the method-definition queries: by parameter definition id and version, the definitions
' assignable to a parameter, and those linked to a sample type.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeMethodDefinitions

        ''' <summary>
        ''' The version is a non-nullable Decimal here, while GetAll below accepts Nothing for it.
        ''' </summary>
        Function GetHeaders(aParameterDefinitionId As Decimal?, aParameterDefinitionVersion As Decimal) As IEnumerable(Of MethodDefinitionHeaderDTO)
        Function [GetAll](aParameterDefinitionId As [Decimal]?, aParameterDefinitionVersion As Decimal?) As IEnumerable(Of MethodDefinitionFullDTO)

        ''' <summary>
        ''' Of the two overloads, this one locates the parameter inside a sample by five keys, and
        ''' the next uses a parameter definition id and version. Both return MixedMethodDTO.
        ''' </summary>
        Function [GetAssignableMethodDefinitions](aSampleId As [Decimal], aParameterGroup As [Decimal], aParameterGroupNode As [Decimal], aParameter As [Decimal], aParameterNode As [Decimal]) As IEnumerable(Of MixedMethodDTO)

        Function [GetAssignableMethodDefinitions](aParameterDefinitionId As [Decimal], aParameterDefinitionVersion As [Decimal]) As IEnumerable(Of MixedMethodDTO)


        Function [GetSampleTypeMethodDefinition](aSampleTypeId As [Decimal], aSampleTypeVersion As [Decimal]) As IEnumerable(Of MethodDefinitionHeaderDTO)
    End Interface
End Namespace
