' Describes a versioned method definition. An ID and Version pair identify it, lifecycle and
' effective-date properties bound its use, and MethodCells exposes the IMethodCell items that
' belong to it. ID, Version, the lifecycle fields, ShortDescription, the access and attribute data
' and MethodCells are read-only; every other property can be set by callers.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IMethodDefinition
		Inherits ICustomizationObjectWithLifeCycle, IStandardCustomizationObject

		ReadOnly Property ID As Decimal?
		ReadOnly Property Version As Decimal?

		Property Description As String
		Property Sequence As Decimal?
		Property LogHistory As NullableBool
		ReadOnly Property LifeCycleID As Decimal?
		ReadOnly Property LifeCycleDescription As String
		Property StatusStyle1 As String
		Property AutoCreateCells As NullableBool
		Property ResultEditable As NullableBool
		Property Executor As Decimal?
		Property Format As String
		Property IsCurrent As NullableBool
		Property EffectiveFrom As DateTimeOffset?
		Property EffectiveTill As DateTimeOffset?
		Property Unit As String
		Property IsTemplate As NullableBool
		Property SampleLifyCycleId As Decimal?
		Property ConfirmComplete As NullableBool
		Property AutoRecalculate As NullableBool
		Overloads ReadOnly Property ShortDescription As String
		Property InheritAttribute As ThreeState
		ReadOnly Property AccessRight As AccessRight
		ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
		ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
		ReadOnly Property MethodCells As IEnumerable(Of IMethodCell)

	End Interface
End Namespace
