' Describes a versioned request type that can be planned, assigned to a workspace and carry
' attributes. It has settable effective dates, label format, last value and frequency value.
Imports System
Imports RnD.Common.Enums
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IRequestType
		Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, ICustomizationPlannableEntity, ICustomisationObjectAssignableToWorkspace, IHasAttributes

		ReadOnly Property ID As Decimal?
		ReadOnly Property Version As Decimal?
		ReadOnly Overloads Property ShortDescription As String
		ReadOnly Property StatusDescription As String
		ReadOnly Overloads Property LifeCycleDescription As String
		Overloads Property Description As String
		Property EffectiveFrom As DateTimeOffset?
		Property EffectiveTill As DateTimeOffset?
		Property LastValue As String
		Property LabelFormat As String
		Property AddSampleTypeParameterProfile As ThreeState
		Property ModifyReason As String
		''' <summary>
		''' FrequencyValue is a non-nullable Decimal, as on IParameterProfile, so zero is its only
		''' empty value.
		''' </summary>
		Property FrequencyValue As Decimal
	End Interface
End Namespace
