' Describes a plate: a root object that can be assigned to a workspace and carries info cards. It
' reports the ID, version, description and row and column maxima of its plate type. Three settable
' pairs of layout IDs and versions select the well assignment, data entry and validation layouts.
' Samples lists the ISample items on the plate. Besides execution and due dates, it offers five
' generic dates, Date1 to Date5.
Imports System
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
	Public Interface IPlate
		Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IRootId, ICustomisationObjectAssignableToWorkspace, ISynchronizable, IHasInfoCards, ICustomizationExportableObject, IHasAttributes

		ReadOnly Overloads Property ShortDescription As String
		Overloads Property Description As String
		ReadOnly Property PlateType As decimal?
		''' <summary>
		''' MaxRows and MaxColumns are Decimal? here, while IPlateType declares them as non-nullable
		''' Decimal, so a plate may report no size even where its type has one.
		''' </summary>
		ReadOnly Property MaxRows As decimal?
		ReadOnly Property MaxColumns As decimal?
		ReadOnly Property PlateTypeDescription As String
		ReadOnly Property PlateTypeVersion As decimal?
		ReadOnly Property CreationDate As DateTimeOffset?
		ReadOnly Property CreatedById As decimal?
		ReadOnly Property StatusDescription As String
		ReadOnly Property LifeCycleDescription As String
		ReadOnly Property ObjectType As ObjectType
		Overloads ReadOnly Property AccessRight As AccessRight
		ReadOnly Overloads Property Attributes As IReadOnlyCollection(Of IAttribute)
		Overloads Property ExecutionStartDate As DateTimeOffset?
		Overloads Property ExecutionEndDate As DateTimeOffset?
		Property Date1 As DateTimeOffset?
		Property Date2 As DateTimeOffset?
		Property Date3 As DateTimeOffset?
		Property Date4 As DateTimeOffset?
		Property Date5 As DateTimeOffset?
		Overloads Property DueDate As DateTimeOffset?
		''' <summary>Returns or sets the ID of the Well Assignment Layout</summary>
		''' <value>The ID of the Well Assignment Layout</value>
		''' <returns>The ID of the Well Assignment Layout</returns>
		Property WellAssignmentLayout As decimal?
		Property WellAssignmentLayoutVersion As decimal?
		Property WellDataEntryLayout As decimal?
		Property WellDataEntryLayoutVersion As decimal?
		Property WellValidationLayout As decimal?
		Property WellValidationLayoutVersion As decimal?
		Property Responsible As decimal?
		Property Priority As decimal?
		ReadOnly Property PlateHeaderCF As String
		ReadOnly Property Complete As NullableBool
		ReadOnly Overloads Property AccessRights As IReadOnlyCollection(Of IAccessRight)
		ReadOnly Property Samples As IReadOnlyCollection(Of ISample)

	End Interface
End Namespace
