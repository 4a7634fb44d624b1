' Describes a versioned parameter profile tied to a context number with five text context keys. It
' also holds scheduling data: a frequency type, value and unit, an invert flag and the last
' scheduled time. Delay and DelayUnit mirror those on parameter definitions and groups. Several
' settable NullableBool flags, such as AllowAnyParameter and NeverCreateMethods, also appear as
' settable members of IParameterGroup.
Imports System
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IParameterProfile
		Inherits ICustomizationObjectWithLifeCycle, IStandardCustomizationObject, IHasAttributes

		ReadOnly Property ID As decimal?
		ReadOnly Property Version As decimal?
		ReadOnly Property Context As decimal
		ReadOnly Property ContextDescription As String
		ReadOnly Property ContextKey1 As String
		ReadOnly Property ContextKey2 As String
		ReadOnly Property ContextKey3 As String
		ReadOnly Property ContextKey4 As String
		ReadOnly Property ContextKey5 As String
		Property Delay As decimal?
		Property DelayUnit As DelayUnit
		Property FrequencyType As FrequencyType
		''' <summary>
		''' FrequencyValue is a non-nullable Decimal while Delay is Decimal?, so a profile with no
		''' frequency value can only report zero.
		''' </summary>
		Property FrequencyValue As decimal
		Property FrequencyUnit As String
		Property InvertFrequency As NullableBool
		Property LastScheduled As DateTimeOffset?
		Property Description As String
		Property Sequence As decimal
		Property LogHistory As NullableBool
		ReadOnly Property LifeCycleDescription As String
		Property EffectiveFrom As DateTimeOffset?
		Property EffectiveTill As DateTimeOffset?
		Property Format As String
		Property AllowAnyParameter As NullableBool
		Property IsTemplate As NullableBool
		Property ConfirmAssignment As NullableBool
		Property NeverCreateMethods As NullableBool
		''' <summary>
		''' ID of the Samples Life Cycle
		''' </summary>
		''' <returns>ID of the Samples Life Cycle</returns>
		Property SampleLifeCycleID As decimal?
		Overloads ReadOnly Property ShortDescription As String
		Property StatusStyle1 As String
		Property InheritAttribute As ThreeState
		Overloads ReadOnly Property AccessRight As AccessRight
		Overloads ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
		Overloads ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)

	End Interface
End Namespace
