Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodDefinitionCompetences
''' <summary>
''' Uses the same id-and-version key as the attributes lookup, but returns full competence records.
''' </summary>
Function GetHeaders(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As IEnumerable(Of CompetenceFullDTO)
End Interface
