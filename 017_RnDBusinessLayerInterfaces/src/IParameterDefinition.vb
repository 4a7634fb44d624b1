' Works on one parameter definition, addressed by id and version. It reads the definition in full
' and creates a definition or a new version. It returns the editable version and saves changes as
' a new-versus-old pair. It also lists the assigned method definitions and the attribute value
' lists.
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterDefinition

    Function GetFull(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As ParameterDefinitionFullDTO
    Sub UpdateParameterDefinition(aNewParameterDefinition As ParameterDefinitionFullDTO, aOldParameterDefinition As ParameterDefinitionFullDTO)
    Function GetAssignedMethodDefinitions(aId As Decimal?, aVersion As Decimal?) As List(Of MethodDefinitionHeaderDTO)
    Function CreateParameterDefinition() As ParameterDefinitionFullDTO
    Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As ParameterDefinitionFullDTO
    Function GetEditableVersion(aId As Decimal?) As ParameterDefinitionFullDTO
    Function GetParameterDefinitionAttributes(ByVal id As Decimal, ByVal version As Decimal) As IEnumerable(Of AttributeValueListDTO)

End Interface
