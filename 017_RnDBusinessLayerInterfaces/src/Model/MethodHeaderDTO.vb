' Holds the header data of one method that belongs to a sample, placed under a parameter group and
' parameter, and validated through data-annotation and project attributes. Many properties also
' implement project interfaces, so shared code can reach the id, sample link, values, comment,
' execution dates, lifecycle, parent and ordering keys without knowing this type. Apart from the
' identifier and text overrides, the read-only comment flag and the fixed object type, every
' member is a plain auto-property or a pass-through to the base class.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Attributes

Namespace Model
<HasUpshotModel("Validation.Method")>
Public Class MethodHeaderDTO : Inherits HasComputedAllowModify : Implements Interfaces.IDTOWithLifecycle, Interfaces.IHasSample, Global.RnD.Common.Interfaces.IHasValues, Global.RnD.Common.Interfaces.IHasId, Interfaces.IDTOWithExecDates, Global.RnD.Common.Interfaces.IHasComment, Global.RnD.Common.Interfaces.IHasKeyOrder, Interfaces.IHasParent

	''' <summary>
	''' SampleId is what the IHasSample interface exposes; the Sample object beside it is separate,
	''' and nothing in this class keeps the two in step.
	''' </summary>
	Public Property SampleId As Decimal? Implements Interfaces.IHasSample.SampleId
	Public Property Sample As SampleHeaderDTO

    ''' <summary>
    ''' Through IHasKeyOrder this value is seen as ParentId, so ordering code treats the parameter
    ''' group as the parent key. Required makes a null value fail DataAnnotations validation even
    ''' though the type is nullable.
    ''' </summary>
    <IgnoreCompare>
    <Required>
    <KeyForOrder(2, True)>
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12)> Public Property ParameterGroup As Decimal? Implements Global.RnD.Common.Interfaces.IHasKeyOrder.ParentId
	<Required>
	<KeyForOrder(3, True)>
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(9)> Public Property ParameterGroupNode As Decimal?

    <IgnoreCompare>
    <Required>
    <KeyForOrder(4, True)>
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12)> Public Property Parameter As Decimal?
	<Required>
	<KeyForOrder(5, True)>
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(9)> Public Property ParameterNode As Decimal?
	''' <summary>
	''' MethodNode is the Node of IHasKeyOrder; unlike the four parent-level fields above, it
	''' carries no KeyForOrder attribute.
	''' </summary>
	<Required>
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(9)> Public Property MethodNode As Decimal? Implements Global.RnD.Common.Interfaces.IHasKeyOrder.Node

	Public Property ID As Decimal? Implements Global.RnD.Common.Interfaces.IHasId.Id
	<MaxLength(20)> Public Property ShortDescription As String
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(3)> Public Property Reanalysis As Decimal?
	''' <summary>
	''' YAXDontSerialize leaves this flag out of YAXLib output, as with IsMethodCellsGenerated and
	''' TransactionId below.
	''' </summary>
	<YaxLib.YAXDontSerialize()> Public Property ReanalysisAllowed As Boolean
    <MaxLength(80)> Public Property Description As String

	Public Property ExecutionStartDate As DateTimeOffset? Implements Interfaces.IDTOWithExecDates.ExecutionStartDate
	Public Property ExecutionEndDate As DateTimeOffset? Implements Interfaces.IDTOWithExecDates.ExecutionEndDate
	<MaxLength(255)> Public Property StatusStyle1 As String
    ''' <summary>
    ''' The four IHasValues members carry the result as a unit and format plus a numeric form and a
    ''' string form.
    ''' </summary>
    Public Property Unit As String Implements Global.RnD.Common.Interfaces.IHasValues.Unit
	Public Property Format As String Implements Global.RnD.Common.Interfaces.IHasValues.Format
	Public Property ValueF As Double? Implements Global.RnD.Common.Interfaces.IHasValues.ValueF
	Public Property ValueS As String Implements Global.RnD.Common.Interfaces.IHasValues.ValueS
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12, 4)> Public Property Version As Decimal?
	Public Property IsResultEditable As Enums.NullableBool
    Public Property Equipment As Decimal?
    Public Property EquipmentVersion As Decimal?
	<MaxLength(20)>
    <IgnoreCompare>
    Public Property EquipmentShortDescription As String
	<MaxLength(80)>
    <IgnoreCompare>
    Public Property EquipmentDescription As String
	Public Property LifeCycle As Decimal?
	''' <summary>
	''' LifecycleVersion and Status further down together fulfil IDTOWithLifecycle.
	''' </summary>
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12, 4)> Public Property LifecycleVersion As Decimal? Implements Interfaces.IDTOWithLifecycle.LifecycleVersion
	Public Property LifeCycleDescription As String
	Public Property ConfirmComplete As Enums.NullableBool
    Public Property AutoCreateMethodCells As Enums.NullableBool
    Public Property ManuallyEntered As Enums.NullableBool
	<YaxLib.YAXDontSerialize()>
	Public Property IsMethodCellsGenerated As Boolean
	Public Property Completed As Boolean?
    <MaxLength(20)>
    <IgnoreCompare>
    Public Property SampleShortDescription As String
	Public Property Comment As String Implements Global.RnD.Common.Interfaces.IHasComment.Comment
	Public Property ManuallyAdded As Enums.NullableBool
    Public Property AllowAdd As Enums.NullableBool
    Public Property Calibration As Enums.NullableBool
    Public Property AutoRecalculate As Enums.NullableBool
	<PreventCustomExport>
    Public Property LogHistory As Enums.NullableBool
    Public Property AssignDate As DateTimeOffset?
    Public Property AssignedBy As Decimal?
    <UserNameAttribute>
    Public Property AssignedByUsername As String
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12)> Public Property Executor As Decimal?
	<BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12)> Public Property PlannedExecutor As Decimal?
    <UserNameAttribute>
    Public Property ExecutorUsername As String
    <UserNameAttribute>
    Public Property PlannedExecutorUsername As String
    <YaxLib.YAXDontSerialize()>
    <PreventCustomExport>
    Public Property TransactionId As Long
    Public Property MtEffectiveDateTime As DateTimeOffset?
	Public Property LastComment As String
	''' <summary>
	''' Computed from LastComment: it is False for Nothing or an empty string, so a LastComment of
	''' "ok" gives True. It has no setter.
	''' </summary>
	ReadOnly Property HasComments As Boolean
		Get
			Return Not String.IsNullOrEmpty(LastComment)
		End Get
	End Property

	Public Property IsCreatedAfterFixRendering As Boolean?

	Public Overrides Function GetIdentifier() As String
		' Builds a readable key from the sample, hierarchy keys and method version; null values
		' print as empty text, so sample "S1", group 5 and the rest Nothing gives "SC:S1 PG: 5
		' PGNode:  PR:  PRNode:  MT:  MTVersion: .".
		Return String.Format("SC:{0} PG: {1} PGNode: {2} PR: {3} PRNode: {4} MT: {5} MTVersion: {6}.", {SampleShortDescription, ParameterGroup, ParameterGroupNode, Parameter, ParameterNode, ShortDescription, Version})
	End Function

	Public Overrides Function ToString() As String
		' Returns only ShortDescription, or an empty string when it is Nothing.
		Return String.Format("{0}", {ShortDescription})
	End Function

	''' <summary>
	''' The getter always returns ObjectType.Method and the setter discards its value, so any
	''' assignment leaves the reported type unchanged.
	''' </summary>
	Public Property ObjectType As Enums.ObjectType
		Get
            Return Global.RnD.Common.Enums.ObjectType.Method
		End Get
		Set(value As Enums.ObjectType)
		End Set
	End Property

    ''' <summary>
    ''' Overloads hides the base AllowModify by name, while get and set both pass through to MyBase,
    ''' so the value is still stored in the base class.
    ''' </summary>
    Public Overloads Property AllowModify As Enums.AllowModify
        Get
            Return MyBase.AllowModify
            End Get
        Set(ByVal value As Enums.AllowModify)
            MyBase.AllowModify = value
            End Set
    End Property

    Public Property StatusDescription As String
    Public Property Active As Enums.NullableBool
    Public Property Status As Decimal? Implements Interfaces.IDTOWithLifecycle.Status
End Class
End Namespace
