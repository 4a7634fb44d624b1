' Contract returning attribute headers for one info field inside an info profile. It is keyed by
' profile id and version, field id and version, and sequence, and every key is nullable.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoProfileInfoFieldAttributes
	Function GetHeaders(aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoFieldId As Decimal?, aInfoFieldVersion As Decimal?, aInfoFieldSequence As Decimal?) As IEnumerable(Of AttributeDTO)
End Interface
