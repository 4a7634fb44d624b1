' Plain data carriers for the wells of a plate type. A well is located by plate type id, plate
' type version, row number and column number. Each cell in AssignedCells repeats those four values
' and adds its own Cell number, so a cell can be matched back to its well.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
	Public Class PlateTypeWellDTO
		Inherits BaseDTO

		Public Property PlateTypeId As Decimal
		Public Property PlateTypeVersion As Decimal
		Public Property RowNumber As Decimal
		Public Property ColumnNumber As Decimal
		Public Property WellType As Decimal
		Public Property Identification As Decimal
		Public Property MethodDefinitionId As Decimal
		Public Property MethodDefinitionVersion As Decimal
		Public Property MethodSequence As Decimal
		Public Property SampleTypeId As Decimal
		Public Property SampleTypeVersion As Decimal
		Public Property FixedPosition As NullableBool
		''' <summary>
		''' Declared as IEnumerable, so a lazy sequence assigned here is enumerated again on each
		''' read.
		''' </summary>
		Public Property AssignedCells As IEnumerable(Of PlateTypeWellCellDTO)

	End Class

	Public Class PlateTypeWellCellDTO
		Inherits BaseDTO

		Public Property PlateTypeId As Decimal
		Public Property PlateTypeVersion As Decimal
		Public Property RowNumber As Decimal
		Public Property ColumnNumber As Decimal
		Public Property Cell As Decimal

	End Class

End Namespace
