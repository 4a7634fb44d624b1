' Defines an Entity Framework entity keyed by the decimal SD and tagged as a Study object type
' with a history table. Flag-like values (LOG_HS, ALLOW_MODIFY, ACTIVE, AR) are stored as raw
' strings in obsolete *_STR properties with protected setters. Typed wrapper properties convert
' those strings on every get and set. The class serves access rights from its RndvSdAc collection
' and acts as its own auditable entity. It also keeps a lazily created lifecycle evaluation path
' list.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.History
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.Interfaces

<ObjectType(Common.Enums.ObjectType.Study, 61)>
<HistoryTable(GetType(RndvSdHs))>
Public Class RndvSd
    Inherits BaseEntity
    Implements IEntityWithAccessRights, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IEntityWithExecDates, IDeactivatableEntity, IHasSequence, IStatusChangingEntity, IEntityWithLastComment

    'entity framework requires a public or protected(!) constructor
    'so if you want to create an instance from outside the library use the RnDConnection.CreateRndvSd() factory method!
    Public Sub New()
        ' The collection is created up front so that AccessRights can cast and enumerate RndvSdAc
        ' on a freshly constructed instance without hitting Nothing.
        Me.RndvSdAc = New HashSet(Of RndvSdAc)
    End Sub

#Region "AccessRights"

    ''' <summary>
    ''' This is private, so it is reachable only through IEntityWithAccessRights. Reads and writes
    ''' pass through AR and therefore end up in the AR_STR string.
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
            ' Each call builds a new list from the collection. Adding to or removing from the
            ' returned list does not change RndvSdAc.
            Return Me.RndvSdAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

#End Region

#Region "Entity Key"

    ''' <summary>
    ''' SD is the entity key property, and the attribute gives it position 1.
    ''' </summary>
    <EntityKey(1)>
    Public Property SD As Decimal

#End Region

#Region "Non-Entity Key Properties"

    Public Property PT As Nullable(Of Decimal)

    Public Property PT_VERSION As Nullable(Of Decimal)

    Public Property DESCRIPTION As String

    Public Property DESCR_DOC As String

    Public Property DESCR_DOC_VERSION As Nullable(Of Decimal)

    Public Property RESPONSIBLE As Nullable(Of Decimal)

    Public Property LABEL_FORMAT As String

    Public Property CREATION_DATE As Nullable(Of DateTimeOffset)

    Public Property CREATED_BY As Nullable(Of Decimal)

    ''' <summary>
    ''' ''' otherwise (and/or if it is null) T0_DATE is used for calculation of associated entities
    ''' </summary>
    ''' <remarks>used for project scheduling</remarks>
    Public Property EXEC_START_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_START_DATE

    Public Property EXEC_END_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_END_DATE

    Public Property T0_DATE As Nullable(Of DateTimeOffset)

    Public Property NR_SC_CURRENT As Nullable(Of Decimal)

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property SD_CLASS As String

    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    ''' <summary>
    ''' Name der Stammdaten
    ''' </summary>
    ''' <remarks>bereits als String; wird lediglich für REL/ENT im Grid angezeigt, da es für weitere Business-Logik nicht aufgelöst werden kann</remarks>
    Public Property SD_VALUE As String

    Public Property PT_SHORT_DESC As String

    Private _LOG_HS_STR As String

    ''' <summary>
    ''' Outside code cannot assign the raw string because the setter is protected. Callers are
    ''' expected to change the value through the typed LOG_HS property.
    ''' </summary>
    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' logging history of entity (or connected/depending objects) can be turned on or (globally or for current entity/connected depending objects)
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            ' The stored string is whatever GetDescription produced on the last set. A round trip
            ' therefore depends on ConvertNullableBool accepting those descriptions.
            Return LOG_HS_STR.ConvertNullableBool
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    <Obsolete> Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' The value is converted from ALLOW_MODIFY_STR on every read, so the string column
            ' stays the single source of truth for the lifecycle interface.
            Return ALLOW_MODIFY_STR.ConvertAllowModify
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property


    Private _ACTIVE_STR As String

    <Obsolete> Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' ACTIVE is recomputed from ACTIVE_STR each time, and setting it rewrites the string
            ' with the enum's description.
            Return ACTIVE_STR.ConvertNullableBool
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property


    Private _AR_STR As String

    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' wird aus der AccessRight-Tabelle aufgelöst
    ''' </summary>
    Public Property AR As AccessRight
        Get
            ' The access right is parsed from AR_STR on every read. The private AccessRight
            ' interface property reads and writes through here.
            Return AR_STR.ConvertAccessRight
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

#End Region

#Region "Non-DB Properties"

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first access and then reused. Every caller receives the same
            ' instance, so entries added by one caller are seen by all later callers.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    'Store WHAT's as Description
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the RND_ID description, later assignments are silently ignored. For
            ' example, setting WHAT to that description and then to any other text leaves it at
            ' the RND_ID description.
            If mWHAT = Common.Enums.What.RND_ID.GetDescription Then Return
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


#End Region

    ''' <summary>
    ''' History is enabled by default for each new instance until something sets this to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity returns itself, so code working through IHasAuditableEntity audits this
            ' same object.
            Return Me
        End Get
    End Property

#Region "navigation properties"

    ''' <summary>
    ''' Navigation properties are Overridable, which lets Entity Framework generate proxies that can
    ''' load them lazily.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvPt As RndvPt

    <AccessRightObject>
    Public Overridable Property RndvSdAc As ICollection(Of RndvSdAc)

    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvSs As RndvSs
#End Region

    Public Overrides Function ToString() As String
        ' The text form is produced by RnDConnection.GetStringFunction for this instance, not by
        ' the class itself.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
