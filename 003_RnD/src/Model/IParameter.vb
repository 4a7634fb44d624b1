' Describes a parameter as placed within a sample by Sample, ParameterGroup and their node values,
' with ValueF and ValueS holding its numeric and text results. Three spec flags and three limit
' flags, lettered A to C, are reported as ValidationType values. The parameter's methods and spec
' sets are reachable as read-only collections. ResetMethodsCache is the only method the contract
' declares.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
	''' <summary>Represents a parameter.</summary>
	Public Interface IParameter
		Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, ISupportsValueSaving, IHasUnitAndFormat, IHasExecutors, IAssignableToChart, ISynchronizable, ICustomizationObjectWithTranslations, ICustomizationExportableObject

		ReadOnly Property Sample As Decimal?
		ReadOnly Property ParameterGroup As Decimal?
		ReadOnly Property ParameterGroupNode As Decimal?
		ReadOnly Property Parameter As Decimal?
		ReadOnly Property Version As Decimal?
		ReadOnly Property ParameterNode As Decimal?
		ReadOnly Property ParameterGroupShortDescription As String
		ReadOnly Property ValidSpecsA As ValidationType
		ReadOnly Property ValidSpecsB As ValidationType
		ReadOnly Property ValidSpecsC As ValidationType
		ReadOnly Property ValidLimitsA As ValidationType
		ReadOnly Property ValidLimitsB As ValidationType
		ReadOnly Property ValidLimitsC As ValidationType
		ReadOnly Property StatusDescription As String
		ReadOnly Property AssignedByUsername As String
		ReadOnly Property Reanalysis As Decimal?
		Property ConfirmUid As NullableBool
		Property ShortDescription As String
		Property Description As String
		''' <summary>
		''' ValueF and ValueS are separate settable properties, so a parameter can carry a number, a
		''' text, both or neither at the same time.
		''' </summary>
		Property ValueF As Double?
		Property ValueS As String
		Property AllowAnyMethod As NullableBool
		Property ManuallyEntered As NullableBool
		Property ManuallyAdded As NullableBool
		Property AssignDate As DateTimeOffset?
		Property AssignedBy As Decimal?
		Property CalculationMethod As CalculationMethod
		Property ExecutionEndDate As DateTimeOffset?
		Property ExecutionStartDate As DateTimeOffset?
		ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
		ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
		ReadOnly Property Methods As IReadOnlyCollection(Of IMethod)
		ReadOnly Property Specs As IReadOnlyCollection(Of ISpecSet)

		Sub ResetMethodsCache()

	End Interface
End Namespace
