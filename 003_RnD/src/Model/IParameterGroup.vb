' Describes a parameter group within a sample, identified by Sample, ParameterGroup and
' ParameterGroupNode, with a context number and five text context keys. Executor, planner and
' assigner are held as ID properties with read-only user name properties beside them. The group's
' IParameter items come through Parameters, and ResetParametersCache is its only method.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IParameterGroup
		Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, ICustomizationObjectHasValues, ISynchronizable, ICustomizationObjectWithTranslations, ICustomizationExportableObject, IHasAttributes

		ReadOnly Property Sample As Decimal?
		ReadOnly Property ParameterGroup As Decimal?
		ReadOnly Property ParameterGroupNode As Decimal?
		ReadOnly Property Context As Decimal
		ReadOnly Property ContextKey1 As String
		ReadOnly Property ContextKey2 As String
		ReadOnly Property ContextKey3 As String
		ReadOnly Property ContextKey4 As String
		ReadOnly Property ContextKey5 As String
		ReadOnly Property ExecutorUserName As String
		ReadOnly Property PlannedExecutorUserName As String
		ReadOnly Property AssignedByUserName As String
		ReadOnly Property Reanalysis As Decimal?
		Overloads ReadOnly Property AccessRight As AccessRight
		Overloads Property ShortDescription As String
		Overloads Property Description As String
		Property ParameterProfileVersion As Decimal?
		Property ExecutionStartDate As DateTimeOffset?
		Property ExecutionEndDate As DateTimeOffset?
		''' <summary>
		''' Executor and PlannedExecutor are settable IDs, but ExecutorUserName and
		''' PlannedExecutorUserName are read-only, so this contract gives no way to set a matching
		''' name when an ID changes.
		''' </summary>
		Property Executor As Decimal?
		Property PlannedExecutor As Decimal?
		Property ManuallyEntered As NullableBool
		Property AssignDate As DateTimeOffset?
		Property AssignedBy As Decimal?
		Property ManuallyAdded As NullableBool
		Property ConfirmAssign As NullableBool
		Property AllowAnyParameter As NullableBool
		Property NeverCreateMethods As NullableBool
		''' <summary>
		''' Delay is a non-nullable Decimal here, while IParameterDefinition and IParameterProfile
		''' declare Delay as Decimal?, so zero rather than null is the only empty value a group can
		''' hold.
		''' </summary>
		Property Delay As Decimal
		Property DelayUnit As DelayUnit
		Property LastComment As String
		Property ParameterGroupClass As String
		Overloads Property LogHistory As NullableBool
		Overloads ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
		Overloads ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
		ReadOnly Property Parameters As IReadOnlyCollection(Of IParameter)

		Sub ResetParametersCache()
	End Interface
End Namespace
