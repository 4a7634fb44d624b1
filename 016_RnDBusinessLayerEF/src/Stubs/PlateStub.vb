' A plain property bag for plate values that implements IBaseStub and has no logic of its own.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Stubs


Public Class PlateStub
	Implements IBaseStub
	Public Property PlateType As Decimal?
	Public Property PlateTypeVersion As Decimal?
	Public Property PlateId As Decimal
	Public Property Delay As Decimal
	''' <summary>
	''' DelayUnit gives the unit in which Delay is read.
	''' </summary>
	Public Property DelayUnit As DelayUnit
	Public Property MaxRows As Decimal
	Public Property MaxColumns As Decimal
	Public Property Complete As NullableBool
	Public Property InheritAttributes As ThreeState
	Public Property AllowModify As AllowModify
	Public Property LogHistory As NullableBool
	Public Property LifeCycle As Nullable(Of Decimal)
	Public Property LifeCycleVersion As Nullable(Of Decimal)
	Public Property Status As Nullable(Of Decimal)
	Public Property Active As NullableBool
	Public Property Sequence As Decimal
	Public Property DueDate As Nullable(Of DateTimeOffset)

	''' <summary>
	''' The Friend constructor lets only code in this assembly create instances.
	''' </summary>
	Friend Sub New() : End Sub

End Class


End Namespace
