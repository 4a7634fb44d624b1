' A property bag for specification values that implements IBaseStub.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Stubs


	Public Class SpecificationStub
		Implements IBaseStub

		''' <summary>
		''' The frame reference is nullable, but SpecificationId and SpecificationVersion are not,
		''' so those two default to zero.
		''' </summary>
		Public Property FrameId As Decimal?
		Public Property FrameVersion As Decimal?
		Public Property SpecificationId As Decimal
		Public Property SpecificationVersion As Decimal
		Public Property AllowModify As AllowModify
		Public Property LogHistory As NullableBool
		Public Property LifeCycle As Decimal?
		Public Property LifeCycleVersion As Decimal?
		Public Property Status As Decimal?
		Public Property Active As NullableBool

		Friend Sub New() : End Sub

	End Class

End Namespace
