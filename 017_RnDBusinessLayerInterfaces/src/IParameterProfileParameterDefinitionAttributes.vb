' Reads attribute headers of one parameter definition within a parameter profile. It takes the
' profile key (id, version, context, five string keys) plus the definition id, version and
' sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterProfileParameterDefinitionAttributes

    Function GetHeaders(
        aParamProfileId As Decimal?,
        aParamProfileVersion As Decimal?,
        aContext As Decimal,
        aKey1 As String,
        aKey2 As String,
        aKey3 As String,
        aKey4 As String,
        aKey5 As String,
        aParamDefId As Decimal?,
        aParamVersion As Decimal?,
        aParamDefSequence As Decimal?) As IEnumerable(Of AttributeDTO)

End Interface
