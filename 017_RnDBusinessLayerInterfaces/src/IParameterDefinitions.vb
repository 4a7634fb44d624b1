' Exposes all parameter definitions as composable queries, in full or header form.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterDefinitions

    Function GetFull() As IQueryable(Of ParameterDefinitionFullDTO)
    Function GetHeaders() As IQueryable(Of ParameterDefinitionHeaderDTO)

End Interface
