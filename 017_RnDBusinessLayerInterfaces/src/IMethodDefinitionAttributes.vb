Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodDefinitionAttributes
''' <summary>
''' Gets the attribute headers for the method definition matching both this id and version.
''' </summary>
Function GetHeaders(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As IEnumerable(Of AttributeDTO)
End Interface
