' Describes an event template header: its versioned identity, descriptions, info profile, styling,
' lifecycle state and workspace id, with validation attributes on the stored text and number
' fields. The class joins several interfaces by mapping its own properties onto their members. ID
' serves as both the versioning object id and the IHasId id, and ObjectType is fixed to
' EventTemplate rather than stored.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
Public Class EventTemplateHeaderDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, ISupportsVersioning, IHasId, IAssignableToWorkspaceDTO

    Public Property ID As Decimal? Implements ISupportsVersioning.ObjectId, IHasId.ID

    ''' <summary>
    ''' ObjectVersion must be present when the object is validated, and its decimal size is bounded
    ''' by MaxRangeDecimal(12, 4).
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property ObjectVersion As Decimal? Implements ISupportsVersioning.ObjectVersion

    Public Property IsCurrent As NullableBool
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?


    <MaxLength(80)>
    Public Property Description As String

    <MaxLength(20)>
    Public Property ShortDescription As String

    Public Property InfoProfileId As Decimal
    Public Property InfoProfileVersion As Decimal
    <MaxLength(255)>
    Public Property StatusStyle1 As String
    Public Property Color As String
    Public Property LogHistory As NullableBool
    Public Property LifeCycleDescription As String
    Public Property SchedulerEventLifeCycleID As Decimal?
    Public Property SchedulerEventLifeCycleVersion As Decimal?

    Public ReadOnly Property ObjectType As ObjectType Implements ISupportsVersioning.ObjectType
        Get
            Return Global.RnD.Common.Enums.ObjectType.EventTemplate
        End Get
    End Property

    ''' <summary>
    ''' LifeCycle uses the same range attribute with a scale of zero, so it is limited to whole
    ''' numbers.
    ''' </summary>
    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As Decimal?

    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
    Public Property StatusDescription As String
    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

    Public Property Active As NullableBool

    ''' <summary>
    ''' The override only passes through to the base property, so the inherited AllowModify
    ''' behaviour stays unchanged.
    ''' </summary>
    Public Overrides Property AllowModify As AllowModify
        Get
            Return MyBase.AllowModify
        End Get
        Set(value As AllowModify)
            MyBase.AllowModify = value
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

End Class
End Namespace
