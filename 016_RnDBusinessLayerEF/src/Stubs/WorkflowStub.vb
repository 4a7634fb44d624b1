' A property bag for workflow values that implements IBaseStub.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Stubs

	Public Class WorkflowStub
		Implements IBaseStub

		''' <summary>
		''' The template reference may be Nothing, while WorkflowId always has a value, which
		''' defaults to zero.
		''' </summary>
		Public Property WorkflowTemplateId As Nullable(Of Decimal)
		Public Property WorkflowTemplateVersion As Nullable(Of Decimal)
		Public Property WorkflowId As Decimal
		Public Property AllowModify As AllowModify
		Public Property LogHistory As NullableBool
		Public Property LifeCycle As Nullable(Of Decimal)
		Public Property LifeCycleVersion As Nullable(Of Decimal)
		Public Property Status As Nullable(Of Decimal)
		Public Property Active As NullableBool

		Friend Sub New() : End Sub

	End Class

End Namespace
