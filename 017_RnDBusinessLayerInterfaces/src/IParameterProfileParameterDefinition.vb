' Fetches one parameter definition entry inside a parameter profile. The profile is found by id,
' version, context and five string keys, and the entry by its sequence.
Imports System.ServiceModel
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterProfileParameterDefinition

    Function GetFull(
        aParameterProfileId As Decimal,
        aParameterProfileVersion As Decimal,
        aContext As Decimal,
        aKey1 As String,
        aKey2 As String,
        aKey3 As String,
        aKey4 As String,
        aKey5 As String,
        aSeq As Decimal) As ParameterProfileParameterDefinitionFullDTO

End Interface
