' Contract listing the cells of one method version and updating a cell's documents from a new and
' an old copy. It also supplies a default layout id.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodCells

	Function GetHeaders(aMethodId As decimal, aMethodVersion As decimal) As List(Of MethodDefinitionMethodCellDTO)
	Sub UpdateMethodCellDocuments(aNewMethodCellDto As MethodDefinitionMethodCellDTO, aOldMethodCellDto As MethodDefinitionMethodCellDTO)
	Function GetDefaultLayoutIdForDocumentListViewMtCell() As decimal

End Interface
