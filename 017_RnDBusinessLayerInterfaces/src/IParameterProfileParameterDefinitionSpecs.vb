' Lists spec sets for a parameter definition within a parameter profile, keyed like the other
' profile lookups by id, version, context and five string keys.
Imports System.ServiceModel
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterProfileParameterDefinitionSpecs

    ''' <summary>
    ''' Unlike the attribute lookup, this takes no parameter definition version: only the definition
    ''' id and sequence narrow the result beyond the profile key.
    ''' </summary>
    Function GetHeaders(
                       aParamProfileId As Decimal?,
                       aParamProfileVersion As Decimal?,
                       aContext As Decimal,
                       akey1 As String,
                       akey2 As String,
                       akey3 As String,
                       akey4 As String,
                       akey5 As String,
                       aParamDefinitionId As Decimal?,
                       aSequence As Decimal?
                       ) As IEnumerable(Of SpecSetDTO)

End Interface
