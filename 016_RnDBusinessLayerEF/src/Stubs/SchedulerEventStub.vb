' Declares data holders for scheduler events, PPSG rows and PPSG attributes, with no behavior.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Stubs


Friend Class SchedulerEventStub
	Implements IBaseStub
	''' <summary>
	''' Active and LogHistory are Friend fields rather than properties. Code outside this assembly
	''' can't see them, and anything that enumerates properties won't find them.
	''' </summary>
	Friend Active As NullableBool
	Friend LogHistory As NullableBool

	Friend Sub New() : End Sub

	Public Property ScheduleID As Decimal
	Public Property EventID As Decimal

	Public Property EventTemplate As Decimal
	Public Property EventTempaltVersion As Decimal
	Public Property AllowModify As AllowModify
	Public Property LifeCycle As Decimal?
	Public Property LifeCycleVersion As Decimal?
	Public Property Status As Decimal?
End Class

    ''' <summary>
    ''' Adds SP and SP_VERSION to whatever PpsgRowStub already carries.
    ''' </summary>
    Public Class SpPpsgRowStub
        Inherits PpsgRowStub
        Implements IPpsgRowStub
        Public Property SP As Decimal
        Public Property SP_VERSION As Decimal
    End Class

	Public Class PPSGAttributeStub

		Public Property AU As Decimal
		Public Property AU_VERSION As Decimal
		Public Property VALUE As String
		Public Property VALUE_S As String
		Public Property AU_SEQ As Decimal
		Public Property FORMAT As String

	End Class


	''' <summary>
	''' Carries only an attribute id and a sequence number.
	''' </summary>
	Public Class PPSGDynamicAttributeStub

		Public Property AU_ID As Decimal
		Public Property SEQ As Decimal

	End Class


End Namespace
