' Reads the attributes of one parameter definition version, either as attribute headers or as
' attribute value lists.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterDefinitionAttributes

    Function GetHeaders(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of AttributeDTO)
    Function GetParameterAttributesValueList(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of AttributeValueListDTO)

End Interface
