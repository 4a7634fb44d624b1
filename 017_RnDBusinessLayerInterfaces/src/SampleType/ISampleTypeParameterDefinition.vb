' Declares header and full reads of one parameter definition, both keyed by a Decimal id and
' version.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SampleType
    Public Interface ISampleTypeParameterDefinition


        Function [GetHeader](aParameterDefinitionId As [Decimal], aVersion As [Decimal]) As ParameterDefinitionHeaderDTO

        Function [GetFull](aParameterDefinitionId As [Decimal], aVersion As [Decimal]) As ParameterDefinitionFullDTO

    End Interface
End Namespace
