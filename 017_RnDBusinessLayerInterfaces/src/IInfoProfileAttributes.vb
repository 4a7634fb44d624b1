' Contract returning the attribute headers of one info profile version.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoProfileAttributes
	Function GetHeaders(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As IEnumerable(Of AttributeDTO)
End Interface
