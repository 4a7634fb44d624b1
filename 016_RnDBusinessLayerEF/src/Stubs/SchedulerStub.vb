' Holds scheduler values and, unlike most stubs here, does not implement IBaseStub.
Imports RnD.Common.Enums

Namespace Stubs


	Public Class SchedulerStub

		Friend Sub New() : End Sub

		''' <summary>
		''' ID is nullable, so a missing scheduler id stays Nothing instead of becoming zero.
		''' </summary>
		Public Property ID As Nullable(Of Decimal)

		Public Property SchedulerTemplate As Nullable(Of Decimal)
		Public Property SchedulerTemplateVersion As Nullable(Of Decimal)
		Public Property AllowModify As AllowModify
		Public Property LogHistory As NullableBool
		Public Property LifeCycle As Nullable(Of Decimal)
		Public Property LifeCycleVersion As Nullable(Of Decimal)
		Public Property Status As Nullable(Of Decimal)
		Public Property Active As NullableBool

	End Class

End Namespace
