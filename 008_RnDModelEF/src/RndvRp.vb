' Entity for a versioned record keyed by RP and VERSION that owns two child collections, RndvRpDef
' and RndvRpAc. Through the interfaces it implements, it takes part in lifecycle, activation,
' effective-date, workspace and audit handling. Flag-like columns are held as strings in obsolete
' properties with protected setters. Each is exposed through a typed property that converts on
' every access: reads go through an EdmFunctions converter and writes store the enum's description
' text. The lifecycle evaluation path is created lazily, history is enabled at construction, and
' WHAT keeps the same sticky ObjectCreated rule as RndvPtIpAu.
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvRp
    Inherits BaseEntity
    Implements IEntityWithLifecycle
    Implements Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, IDeactivatableEntity, IHasSequence, IEntityWithEffectiveDates, IStatusChangingEntity, IAssignableToWorkspace, Common.Interfaces.IHasDescriptions
    Public Sub New()
        EnableHistory = True
        ' Both navigation collections start as empty HashSets, so children can be added to a new
        ' instance without a null check.
        Me.RndvRpDef = New HashSet(Of RndvRpDef)()
        Me.RndvRpAc = New HashSet(Of RndvRpAc)()
    End Sub
    <EntityKey(1)>
    Public Property RP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property SHORT_DESC As String Implements Common.Interfaces.IHasDescriptions.SHORT_DESC
    Public Property DESCRIPTION As String Implements Common.Interfaces.IHasDescriptions.DESCRIPTION
    Public Overridable Property RndvRpDef As ICollection(Of RndvRpDef)
    Public Overridable Property RndvRpAc As ICollection(Of RndvRpAc)
    Public Property RP_CMD As String
    ''' <summary>
    ''' Both effective dates are nullable, so either one may be left unset.
    ''' </summary>
    Public Property EFFECTIVE_FROM As System.Nullable(Of DateTimeOffset) Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As System.Nullable(Of DateTimeOffset) Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL
    Private _LOG_HS_STR As String
    ''' <summary>
    ''' This property only holds the stored string form. Its Protected setter means code outside the
    ''' class and its subclasses changes the value through LOG_HS, which writes the enum's
    ''' description here.
    ''' </summary>
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS As NullableBool
        Get
            ' Nothing is cached, so each read converts whatever LOG_HS_STR currently holds.
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = EnumExtensions.GetDescription(value)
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
    ''' ALLOW_MODIFY follows the same string-backed pattern as LOG_HS. It uses ConvertAllowModify on
    ''' read and the enum description on write, both through ALLOW_MODIFY_STR.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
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
    ''' ACTIVE satisfies IDeactivatableEntity with the same conversion, stored in ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
    ''' <summary>
    ''' LC, LC_VERSION and SS are nullable, so an instance can exist with none of the lifecycle
    ''' values assigned.
    ''' </summary>
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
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
    ''' AR is not tied to any implemented interface. Like the others, it stores the AccessRight
    ''' description in AR_STR.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
    ''' <summary>
    ''' IEntityWithUniqueId is not in this class's own Implements list. VB still accepts this
    ''' clause, so that interface comes in through one of the listed interfaces.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first access and reused afterwards, so every caller gets the
            ' same list and sees entries added by earlier callers. Being Friend, it is reachable
            ' directly only within this assembly, and otherwise through IEntityWithLifecycle.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Same sticky rule as elsewhere. After WHAT is set to the ObjectCreated description,
            ' further assignments have no effect.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.ObjectCreated) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the instance itself, so IHasAuditableEntity consumers work on this object's
            ' audit fields.
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        ' The text form is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
