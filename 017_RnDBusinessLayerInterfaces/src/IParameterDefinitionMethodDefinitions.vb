' Lists the full method definitions attached to one parameter definition version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterDefinitionMethodDefinitions

    Function GetFull(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of MethodDefinitionFullDTO)

End Interface
