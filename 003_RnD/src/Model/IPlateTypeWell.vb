' Describes one well of a plate type, placed by row and column within PlateTypeId and
' PlateTypeVersion and linked by ID and version to a method definition and a sample type. Every
' property is read-only.
Imports RnD.Common.Enums
Imports RnD.Model.BaseTypes

Namespace Model
	Public Interface IPlateTypeWell
		Inherits IStandardCustomizationObject, ISynchronizable

		ReadOnly Property PlateTypeId As Decimal
		ReadOnly Property PlateTypeVersion As Decimal
		ReadOnly Property RowNumber As Decimal
		ReadOnly Property ColumnNumber As Decimal
		ReadOnly Property WellType As Decimal
		ReadOnly Property Identification As Decimal
		ReadOnly Property MethodDefinitionId As Decimal
		ReadOnly Property MethodDefinitionVersion As Decimal
		ReadOnly Property MethodSequence As Decimal
		ReadOnly Property SampleTypeId As Decimal
		ReadOnly Property SampleTypeVersion As Decimal
		ReadOnly Property FixedPosition As NullableBool

	End Interface
End Namespace
