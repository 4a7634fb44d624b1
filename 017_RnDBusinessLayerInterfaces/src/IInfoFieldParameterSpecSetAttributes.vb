Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoFieldParameterSpecSetAttributes

	''' <summary>
	''' Parameter attributes are keyed by profile, field, field sequence and parameter sequence.
	''' </summary>
	Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldSequence As Decimal, aParameterSequence As Decimal) As IEnumerable(Of AttributeDTO)

	''' <summary>
	''' The attributes of a parameter of a grid info field, as attributes of the grid's spec set.
	''' </summary>
	Function MapToSpecSetAttributes(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aParameterSequence As Decimal, lParameterAttributes As IEnumerable(Of AttributeDTO)) As IEnumerable(Of AttributeDTO)

	''' <summary>
	''' One attribute (of the given or, for -1, the active version).
	''' </summary>
	Function GetAttribute(aAu As Decimal, aVersion As Decimal, Optional aDownloadValueList As Boolean = True) As AttributeDTO

End Interface
