Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Model.EF

Namespace Model

''' <summary>
''' Script-facing wrapper for an event template. Only Description, Color, InfoProfileId and
''' InfoProfileVersion are writable, and each raises a change notification only when the new value
''' differs.
''' </summary>
Public Class EventTemplate : Inherits CustomizationObject(Of EventTemplateFullDTO, RndvEt) : Implements IEventTemplate

    ''' <summary>
    ''' Wraps one event template DTO so scripts can read and edit it through IEventTemplate. Every
    ''' getter reads straight from InternalDTO, and the setters write into that same DTO before
    ''' raising NotifyPropertyChanged. CommitChanges hands the wrapper to
    ''' InstanceAPI.SaveEventTemplate to persist the edits. InfoProfileId and InfoProfileVersion
    ''' read through an EventTemplateHeaderDTO cast, and AllowModify reads through a
    ''' HasComputedAllowModify cast, so the DTO given at construction has to support both.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal aEventTemplateFullDTO As EventTemplateFullDTO, ByVal aApi As API.IAPI)
        ' The DTO passed here is the one the casts in InfoProfileId, InfoProfileVersion and
        ' AllowModify rely on, so handing over a DTO of another type fails only later, when those
        ' properties are used.
        MyBase.New(aEventTemplateFullDTO, aApi)
    End Sub

    ''' <summary>
    ''' Saving is delegated to the API, which receives this wrapper.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveEventTemplate(Me)
    End Sub


    ''' <summary>
    ''' The identity and validity fields, from ID through EffectiveTill, have no setters, so scripts
    ''' can only read them through this wrapper.
    ''' </summary>
    Public ReadOnly Property ID As Nullable(Of Decimal) Implements IEventTemplate.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property Version As Nullable(Of Decimal) Implements IEventTemplate.Version
        Get
            ' The Version property is backed by the DTO's ObjectVersion field, not by a field
            ' named Version.
            Return InternalDTO.ObjectVersion
        End Get
    End Property

    Public ReadOnly Property IsCurrent As RnD.Common.Enums.NullableBool Implements IEventTemplate.IsCurrent
        Get
            ' The value comes back as a NullableBool rather than a Boolean, so callers must handle
            ' a third, unset state as well as true and false.
            Return InternalDTO.IsCurrent
        End Get
    End Property

    Public ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset) Implements IEventTemplate.EffectiveFrom
        Get
            Return InternalDTO.EffectiveFrom
        End Get
    End Property

    Public ReadOnly Property EffectiveTill As Nullable(Of DateTimeOffset) Implements IEventTemplate.EffectiveTill
        Get
            Return InternalDTO.EffectiveTill
        End Get
    End Property

    Public Property Description As String Implements IEventTemplate.Description
        Get
            Return InternalDTO.Description
        End Get
        Set(value As String)
            ' String.Compare is case-sensitive, so "Red" to "red" counts as a change and notifies.
            ' Nothing against an empty string also compares unequal and notifies.
            If (Not String.Compare(value, InternalDTO.Description) = 0) Then
                InternalDTO.Description = value
                ' The DTO is updated before the notification is raised, so a listener that reads
                ' Description back inside the handler already sees the new text.
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property ShortDescription As String Implements IEventTemplate.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    Public Property InfoProfileId As Nullable(Of Decimal) Implements IEventTemplate.InfoProfileId
        Get
            ' Reads through EventTemplateHeaderDTO, so the DTO must be that type or derive from
            ' it, otherwise DirectCast throws.
            Return DirectCast(InternalDTO, EventTemplateHeaderDTO).InfoProfileId
        End Get
        Set
            ' IsEqualTo decides whether anything changed; an equal value leaves the DTO untouched
            ' and raises no notification.
            If Not Value.IsEqualTo(DirectCast(InternalDTO, EventTemplateHeaderDTO).InfoProfileId) Then
                ' Value.Value unwraps the nullable, so this assignment only succeeds when a
                ' non-Nothing value reaches it.
                DirectCast(InternalDTO, EventTemplateHeaderDTO).InfoProfileId = Value.Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property InfoProfileVersion As Nullable(Of Decimal) Implements IEventTemplate.InfoProfileVersion
        Get
            Return DirectCast(InternalDTO, EventTemplateHeaderDTO).InfoProfileVersion
        End Get
        Set
            ' The same IsEqualTo check as InfoProfileId applies here; for example, assigning 3
            ' when the stored version is already 3 changes nothing and raises no event.
            If Not Value.IsEqualTo(DirectCast(InternalDTO, EventTemplateHeaderDTO).InfoProfileVersion) Then
                DirectCast(InternalDTO, EventTemplateHeaderDTO).InfoProfileVersion = Value.Value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property StatusStyle As String Implements IEventTemplate.StatusStyle
        Get
            ' StatusStyle is backed by the DTO field StatusStyle1.
            Return InternalDTO.StatusStyle1
        End Get
    End Property

    Public Property Color As String Implements IEventTemplate.Color
        Get
            Return InternalDTO.Color
        End Get
        Set(value As String)
            ' This uses the same case-sensitive String.Compare rule as Description, so changing
            ' only the letter case of a colour name still counts as an edit and notifies.
            If (Not String.Compare(value, InternalDTO.Color) = 0) Then
                InternalDTO.Color = value
                ' The notification is raised only after the DTO holds the new colour, so listeners
                ' never read the old value.
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property LogHistory As RnD.Common.Enums.NullableBool Implements IEventTemplate.LogHistory
        Get
            Return InternalDTO.LogHistory
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IEventTemplate.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property SchedulerEventLifeCycleID As Nullable(Of Decimal) Implements IEventTemplate.SchedulerEventLifeCycleID
        Get
            Return InternalDTO.SchedulerEventLifeCycleID
        End Get
    End Property

    Public ReadOnly Property SchedulerEventLifeCycleVersion As Nullable(Of Decimal) Implements IEventTemplate.SchedulerEventLifeCycleVersion
        Get
            Return InternalDTO.SchedulerEventLifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property ObjectType As Common.Enums.ObjectType Implements IEventTemplate.ObjectType
        Get
            Return InternalDTO.ObjectType
        End Get
    End Property


    ''' <summary>
    ''' The wrapper computes nothing here and returns whatever the DTO reports through
    ''' HasComputedAllowModify.
    ''' </summary>
    Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IEventTemplate.AllowModify
        Get
            ' The DTO must also be a HasComputedAllowModify; CType throws InvalidCastException
            ' otherwise.
            Return CType(InternalDTO, HasComputedAllowModify).AllowModify
        End Get
    End Property

    Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IEventTemplate.IsActive
        Get
            ' IsActive is backed by the DTO's Active field.
            Return InternalDTO.Active
        End Get
    End Property

    Public ReadOnly Property Status As Decimal? Implements IEventTemplate.Status
        Get
            ' Status, LifeCycle and LifeCycleVersion are returned as nullable decimals without any
            ' translation.
            Return InternalDTO.Status
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IEventTemplate.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IEventTemplate.LifeCycleVersion
        Get
            ' The DTO spells this field LifecycleVersion, with a lowercase c, while the interface
            ' property uses LifeCycleVersion.
            Return InternalDTO.LifecycleVersion
        End Get
    End Property

End Class

End Namespace
