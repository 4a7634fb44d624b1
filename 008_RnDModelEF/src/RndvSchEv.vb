' A scheduler-event entity maps its columns as plain properties and exposes the flag and
' access-right columns, which are stored as strings, through typed properties that convert on
' every read and write. Each typed property (ACTIVE, ALLOW_MODIFY, LOG_HS, AR) reads its matching
' *_STR backing property, and those backing setters are Protected, so outside code changes them
' only through the typed wrappers. Its access-control child rows are exposed through the
' access-rights interface, and the entity returns itself as its own auditable entity. A lifecycle
' evaluation path list is created lazily and lives as long as the instance.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Extensions
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.Interfaces

<HistoryTable(GetType(RndvSchEvHs)), HistoryDetails(GetType(RndvSchEvHsDetails))>
<ObjectType(ObjectType.SchedulerEvent, 51)>
Public Class RndvSchEv : Inherits BaseEntity : Implements IEventRules : Implements IEntityWithAccessRights
    Implements IEntityWithLifecycle : Implements IAuditable : Implements IHasAuditableEntity : Implements IDeactivatableEntity
    Implements IHasSequence : Implements IStatusChangingEntity
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <summary>
    ''' The collections are created empty so that Add works on a new, unsaved instance without a
    ''' null check; the single references RndvSs and RndvEt stay Nothing.
    ''' </summary>
    Public Sub New()
        Me.RndvSchEvAc = New HashSet(Of RndvSchEvAc)()
        Me.RndvSchEvIc = New HashSet(Of RndvSchEvIc)()
        Me.RndvSchEvTestPlan = New HashSet(Of RndvSchEvTestPlan)()
        Me.RndvSchEvIi = New HashSet(Of RndvSchEvIi)()
        Me.RndvSchEvSc = New HashSet(Of RndvSchEvSc)()
    End Sub

    ''' <summary>
    ''' The getter and setter use different data: the getter derives START_DATE plus DURATION
    ''' minutes (10:00 with 90 gives 11:30), while the setter writes END_DATE, so reading after a
    ''' set does not return the set value.
    ''' </summary>
    Public Property [END_CALCULATED] As DateTimeOffset
        Set(value As DateTimeOffset)
            Me.END_DATE = value
        End Set
        Get
            Return START_DATE.AddMinutes(DURATION)
        End Get
    End Property

    ''' <summary>
    ''' The interface member is routed to AR, so it shares AR_STR storage with the public AR
    ''' property.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Me.AR
        End Get
        Set(value As AccessRight)
            Me.AR = value
        End Set
    End Property

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' ToList returns a new list, so changes to the result do not reach RndvSchEvAc. Any
            ' element that does not implement IAccessRightEntity makes Cast throw during
            ' enumeration.
            Return Me.RndvSchEvAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

    Public Property [SCH] As Decimal
    <EntityKey(2)> Public Property [EV] As Decimal
    <Filterable()> Public Property [TITLE] As String
    Public Property [CREATION_DATE] As Nullable(Of DateTimeOffset)
    Public Property [CREATED_BY] As Nullable(Of Decimal)
    Public Property [ET] As Decimal
    Public Property [ET_VERSION] As Decimal
    Public Property [START_DATE] As DateTimeOffset
    Public Property [END_DATE] As DateTimeOffset
    Public Property [IS_ALL_DAY] As String
    Public Property [IS_RECURRING] As Nullable(Of Boolean)
    Public Property [DURATION] As Nullable(Of Decimal)
    Public Property [RECURRENCE_ID] As Nullable(Of Decimal)
    Public Property [RECURRENCE_RULE] As String
    Public Property [RECURRENCE_EXCEPTION] As String
    Public Property [LC] As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property [LC_VERSION] As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property [SS] As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
    Private _ACTIVE_STR As String
    ''' <summary>
    ''' This is the persisted string behind ACTIVE; the Protected setter keeps outside writes going
    ''' through ACTIVE's conversion.
    ''' </summary>
    <Obsolete> Public Property [ACTIVE_STR] As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Only ACTIVE_STR is stored. Each get parses the string again and each set writes the enum's
    ''' description text.
    ''' </summary>
    <NotMapped()> Property [ACTIVE] As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return ACTIVE_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property
    Private _ALLOW_MODIFY_STR As String
    <Obsolete> Public Property [ALLOW_MODIFY_STR] As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' This follows the same round trip as ACTIVE, storing the AllowModify description in
    ''' ALLOW_MODIFY_STR.
    ''' </summary>
    <NotMapped()> Property [ALLOW_MODIFY] As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return ALLOW_MODIFY_STR.ConvertAllowModify()
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
    Private _LOG_HS_STR As String
    <Obsolete> Public Property [LOG_HS_STR] As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property [LOG_HS] As NullableBool
        Get
            Return LOG_HS_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property
    Private _AR_STR As String
    <Obsolete> Public Property [AR_STR] As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The access right is kept as its description string in AR_STR and parsed back on each read.
    ''' </summary>
    Public Property [AR] As AccessRight
        Get
            Return AR_STR.ConvertAccessRight()
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    <NotMapped>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first access and the same instance is returned afterward, so
            ' entries added by callers accumulate for the life of this object.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property


    Private Property mWHAT As String
    Public Property [WHAT] As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the AC_No_Navigation description, it is locked and every later set
            ' is ignored. For example, setting it to that value and then to "X" leaves it at that
            ' value.
            If mWHAT <> Global.RnD.Common.Enums.What.AC_No_Navigation.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property [WHAT_DESCRIPTION] As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property [TR_SEQ] As Decimal Implements IAuditable.TR_SEQ
    Public Property [EV_SEQ] As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returning Me means audit fields such as WHAT and TR_SEQ are read from this same
            ' instance.
            Return Me
        End Get
    End Property

    <AccessRightObject()> Public Overridable Property [RndvSchEvAc] As ICollection(Of RndvSchEvAc)
    Public Overridable Property [RndvSs] As RndvSs
    Public Overridable Property [RndvSchEvIc] As ICollection(Of RndvSchEvIc)
    <ConfigurationalObject()> Public Overridable Property [RndvEt] As RndvEt
    Public Overridable Property [RndvSchEvTestPlan] As ICollection(Of RndvSchEvTestPlan)
    Public Overridable Property [RndvSchEvIi] As ICollection(Of RndvSchEvIi)
    Public Overridable Property [RndvSchEvSc] As ICollection(Of RndvSchEvSc)

    Public Overrides Function ToString() As String
        ' The text form comes from the shared connection helper instead of being built from fields
        ' here.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
