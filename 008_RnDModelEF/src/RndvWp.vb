' Defines a workspace record, keyed by WP. It carries lifecycle, status, audit and history data,
' and attributes link it to the RndvWpHs and RndvWpHsDetails types. SHORT_DESC and DESCRIPTION
' follow the same localization pattern: while a language delegate is attached, writes go through
' the delegate and reads return the computed copy. Otherwise reads and writes use the main copy.
' LOG_HS, ALLOW_MODIFY, ACTIVE and AR are stored as strings and converted by EdmFunctions on every
' read. The audit members keep WHAT fixed once it holds the History marker, and they expose this
' same instance as the auditable entity.
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.History.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Ties the class to its object type and to the types that hold its history rows and history
''' details.
''' </summary>
<ObjectType(ObjectType.Workspace, 78)>
<HistoryTable(GetType(RndvWpHs))>
<HistoryDetails(GetType(RndvWpHsDetails))>
Public Class RndvWp
    Inherits BaseEntity
    Implements IEntityWithAccessRights, IHasLanguageEntity, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IHasSequence, IStatusChangingEntity

    ''' <summary>
    ''' Creates the four child collections empty, so a new instance can take children, access rights
    ''' and language rows at once.
    ''' </summary>
    Public Sub New()
        Me.RndvWpAc = New HashSet(Of RndvWpAc)
        Me.RndvWpAu = New HashSet(Of RndvWpAu)
        Me.RndvWpContent = New HashSet(Of RndvWpContent)
        Me.RndvWpLang = New HashSet(Of RndvWpLang)
    End Sub

    ''' <summary>
    ''' Forwards to AR, so the interface sees the same string-backed value.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a fresh snapshot list of RndvWpAc cast to the interface on each read.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvWpAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

    <IgnoreTrack>
    Public Property SHORT_DESC As String
        Get
            ' While a delegate is attached, reads return the value last assigned through this
            ' setter; otherwise they return the stored main column.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only text becomes Nothing before it is stored or passed on.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the "RndvWp" metadata has exactly one localizable property
                ' named "SHORT_DESC".
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' Set in both branches, which keeps the getter consistent with the last write while a
            ' delegate is attached.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Same flow as SHORT_DESC, but it looks up the property named "DESCRIPTION" and
                ' writes DESCRIPTION_MAIN when no delegate is attached.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; both localizable properties check it to
    ''' choose their copy.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list from RndvWpLang on each read.
            Return RndvWpLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Ignores Nothing. Any other type than RndvWpLang makes DirectCast throw InvalidCastException.
    ''' The HashSet keeps a single entry when the same instance is added twice.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvWpLang.Add(DirectCast(aLangEntity, RndvWpLang))
        End If
    End Sub

    ''' <summary>
    ''' Key of the record, marked with EntityKey(1).
    ''' </summary>
    <EntityKey(1)>
    Public Property WP As Decimal

    Private _SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property CREATED_BY As Decimal?

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts LOG_HS_STR through ConvertNullableBool on each read; writes store the enum's
    ''' description string.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts ALLOW_MODIFY_STR through ConvertAllowModify on each read; writes store the enum's
    ''' description string.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates, if row is active
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' Unique Key of LC
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    ''' <summary>
    ''' Version within a LC
    ''' </summary>
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    ''' <summary>
    ''' Nullable value exposed to IStatusChangingEntity.
    ''' </summary>
    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts AR_STR through ConvertAccessRight on each read; writes store the description
    ''' string, including writes made through the AccessRight interface member.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property


    ''' <summary>
    ''' Stays Nothing until LifeCycleEvaluationPath is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing


    ''' <summary>
    ''' Creates the list on first access and returns the same instance afterwards, so entries
    ''' callers add stay on the entity.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Backing store for WHAT.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the description of What.History, every later assignment is
            ' dropped. For example, if WHAT is set to that description and then to "X", it still
            ' holds the History description.
            If mWHAT <> RnD.Common.Enums.What.History.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property


    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is enabled by default on a new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Get the object e.g. what has changed (own data)
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this entity itself, so its own fields are the ones audited.
            Return Me
        End Get
    End Property

    <AccessRightObject>
    <ConfigurationalAccessRightObject>
    Public Overridable Property RndvWpAc As ICollection(Of RndvWpAc)

    Public Overridable Property RndvWpAu As ICollection(Of RndvWpAu)

    ''' <summary>
    ''' Single references, unlike the collections around them.
    ''' </summary>
    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvWpContent As ICollection(Of RndvWpContent)

    Public Overridable Property RndvWpLang As ICollection(Of RndvWpLang)

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction applied to this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
