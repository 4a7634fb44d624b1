' Describes a versioned plate type with row and column maxima, a plate code mask and a plate
' lifecycle, each paired with a version. It names well assignment, data entry and validation
' layouts, the same three pairs IPlate exposes as settable. Every member is read-only, so a plate
' type cannot be changed through this contract.
Imports System
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IPlateType
		Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle

		ReadOnly Property ID As Decimal?
		ReadOnly Property Version As Decimal?
		ReadOnly Property ObjectType As ObjectType
		Overloads ReadOnly Property ShortDescription As String
		ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset)
		ReadOnly Property EffectiveTill As Nullable(Of DateTimeOffset)
		Overloads ReadOnly Property Description As String
		''' <summary>
		''' MaxColumns and MaxRows are non-nullable, so a plate type always reports a number,
		''' possibly zero.
		''' </summary>
		ReadOnly Property MaxColumns As Decimal
		ReadOnly Property MaxRows As Decimal
		ReadOnly Property PlateCodeMask As String
		ReadOnly Property PlateCodeMaskVersion As Decimal?
		ReadOnly Property PlateLifeCycle As Decimal?
		ReadOnly Property PlateLifeCycleVersion As Decimal?
		ReadOnly Property InheritAttribute As ThreeState
		ReadOnly Property ModifyReason As String
		ReadOnly Property LogHistory As NullableBool
		ReadOnly Overloads Property LifeCycleID As Decimal?
		ReadOnly Overloads Property LifeCycleDescription As String
		ReadOnly Property StatusStyle1 As String
		ReadOnly Property WellAssignmentLayout As Decimal?
		ReadOnly Property WellAssignmentLayoutVersion As Decimal?
		ReadOnly Property WellDataEntryLayout As Decimal?
		ReadOnly Property WellDataEntryLayoutVersion As Decimal?
		ReadOnly Property WellValidationLayout As Decimal?
		ReadOnly Property WellValidationLayoutVersion As Decimal?

	End Interface
End Namespace
