' Reads attribute headers for one method definition attached to a parameter definition; the method
' sequence may be Nothing.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IParameterDefinitionMethodDefinitionAttributes

    Function GetHeaders(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal, aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal, aMethodSequence As Decimal?) As IEnumerable(Of AttributeDTO)

End Interface
