' Contract for method definitions. It covers reading one full definition, creating a definition,
' branching new or editable versions, and updating from a new and an old copy. It can also check
' whether a definition has cells matching given identifiers.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodDefinition

	Function GetFull(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As MethodDefinitionFullDTO
	Sub UpdateMethodDefinition(aNewMethodDefinition As MethodDefinitionFullDTO, aOldMethodDefinition As MethodDefinitionFullDTO)
	Function CreateMethodDefinition() As MethodDefinitionFullDTO
	''' <summary>
	''' Id and version are nullable here, unlike in GetFull.
	''' </summary>
	Function CreateNewVersion(aMethodDefinitionId As Decimal?, aMethodDefinitionVersion As Decimal?) As MethodDefinitionFullDTO
	Function GetEditableVersion(aId As Decimal?) As MethodDefinitionFullDTO
	''' <summary>
	''' Cell identifiers are passed as strings.
	''' </summary>
	Function HasMethodCells(aMethodDefinition As MethodDefinitionFullDTO, aCellIdentifiers As List(Of String)) As Boolean

   End Interface
