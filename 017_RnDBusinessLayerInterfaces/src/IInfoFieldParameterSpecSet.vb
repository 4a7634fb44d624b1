' Contract building the grid of specs that can be assigned to one info field version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoFieldParameterSpecSet

	''' <summary>
	''' Omitted profile id, version and sequence arrive as zero, because Nothing for a Decimal is 0.
	''' </summary>
	Function GetAssignableSpecsGrid(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, Optional aInfoProfileId As Decimal = Nothing, Optional aInfoProfileVersion As Decimal = Nothing, Optional aInfoFieldSequence As Decimal = Nothing) As PPSGGridFullDTO

End Interface
