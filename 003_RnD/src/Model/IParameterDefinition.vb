' Describes a versioned parameter definition with a default value, unit and format, a delay with
' its unit, and three specification sets lettered A to C, each held as text for specs, limit and
' target. Most properties are settable; ID, Version, the lifecycle fields, ShortDescription and
' the access and attribute data are read-only.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IParameterDefinition
		Inherits ICustomizationObjectWithLifeCycle, IStandardCustomizationObject

		ReadOnly Property ID As Decimal?
		ReadOnly Property Version As Decimal?

		Property Description As String
		Property Sequence As Decimal
		Property LogHistory As NullableBool
		Property IsTemplate As NullableBool
		ReadOnly Property LifeCycleID As Decimal?
		ReadOnly Property LifeCycleDescription As String
		Property StatusStyle1 As String
		Property Unit As String
		Property Format As String
		Property EffectiveFrom As DateTimeOffset?
		Property EffectiveTill As DateTimeOffset?
		Property AllowAnyMethod As NullableBool
		Property DefaultValue As String
		Property Delay As Decimal?
		Property DelayUnit As DelayUnit
		Property SampleLifeCycleID As Decimal?
		Property AlarmOrder As String
		''' <summary>
		''' The A, B and C sets are plain strings here, while IParameter reports ValidSpecsA to C
		''' and ValidLimitsA to C as ValidationType values.
		''' </summary>
		Property SetASpecs As String
		Property SetALimit As String
		Property SetATarget As String
		Property SetBSpecs As String
		Property SetBLimit As String
		Property SetBTarget As String
		Property SetCSpecs As String
		Property SetCLimit As String
		Property SetCTarget As String
		Overloads ReadOnly Property ShortDescription As String
		Property InheritAttribute As ThreeState
		Property CalculationCustomFunction As String
		Property MinimumResults As Decimal
		ReadOnly Property AccessRight As AccessRight
		ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
		ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)

	End Interface
End Namespace
