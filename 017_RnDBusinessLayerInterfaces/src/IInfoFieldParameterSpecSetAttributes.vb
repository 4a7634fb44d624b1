Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoFieldParameterSpecSetAttributes

	''' <summary>
	''' Parameter attributes are keyed by profile, field, field sequence and parameter sequence.
	''' </summary>
	Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldSequence As Decimal, aParameterSequence As Decimal) As IEnumerable(Of AttributeDTO)

End Interface
