' Maps a contact row to an entity that takes part in auditing, history and a lifecycle. Each flag
' column is stored as raw text in a private field behind an obsolete property. A typed companion
' property converts that text on every read and write, so the string is the only stored value.
' Lifecycle and audit members are reached through the implemented interfaces, and the contact
' serves as its own auditable object.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.Collections.Generic
Imports RnD.Common.History

<ObjectType(89, 8)>
<HistoryTable(GetType(RndvContactHs))>
<HistoryDetails(GetType(RndvContactHsDetails))>
Partial Public Class RndvContact
    Inherits BaseEntity
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity
    Implements IHasSequence
    Implements IStatusChangingEntity

    ''' <summary>
    ''' Clearing the evaluation path lets the property below build its list on first read. History
    ''' is switched on for each new contact, and the three child collections start empty so callers
    ''' can add to them without a null check.
    ''' </summary>
    Public Sub New()
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True

        Me.RndvContactIc = New HashSet(Of RndvContactIc)
        Me.RndvContactAu = New HashSet(Of RndvContactAu)
        Me.RndvContactAc = New HashSet(Of RndvContactAc)
    End Sub

    ''' <summary>
    ''' CONTACT is the only member marked as a key, at position 1.
    ''' </summary>
    <EntityKey(1)>
    Public Property CONTACT As Decimal
    Public Property FIRST_NAME As String
    Public Property MIDDLE_NAME As String
    Public Property LAST_NAME As String
    Public Property PRIMARY_EMAIL As String
    Public Property TITLE As String
    Public Property FUNCTION_NAME As String
    Public Property COMPANY As Nullable(Of Decimal)
    Public Property PHONE_NUMBER As String

    ''' <summary>
    ''' Raw stored text for the flag: only this class and its subclasses may assign it, and outside
    ''' code goes through APPLICATION_USER.
    ''' </summary>
    Private _APPLICATION_USER_STR As String
    <Obsolete>
    Public Property APPLICATION_USER_STR As String
        Get
            Return _APPLICATION_USER_STR
        End Get
        Protected Set(ByVal value As String)
            _APPLICATION_USER_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Has no storage of its own. The setter writes the value's description into
    ''' APPLICATION_USER_STR and the getter converts that text back, so the two properties cannot
    ''' disagree. LOG_HS, ALLOW_MODIFY and ACTIVE follow the same pattern.
    ''' </summary>
    Public Property APPLICATION_USER As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(APPLICATION_USER_STR)
        End Get
        Set(ByVal value As NullableBool)
            APPLICATION_USER_STR = value.GetDescription()
        End Set
    End Property

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Also implements the lifecycle interface, so code working through IEntityWithLifecycle reads
    ''' and writes the same string field.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Mapped to IDeactivatableEntity.Active, so deactivation through that interface lands in
    ''' ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.Active
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IStatusChangingEntity.SS

    ''' <summary>
    ''' The list is created on first access and then cached, so every caller sees and adds to the
    ''' same instance. Although the property is Friend, callers outside the assembly can still reach
    ''' it through the interface.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If (mLifeCycleEvaluationPath Is Nothing) Then
                mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    ''' <summary>
    ''' Once the stored value equals the PDM_DISABLE description, every later assignment is silently
    ''' ignored, so that marker cannot be replaced through this property.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If Not (mWHAT = RnD.Common.Enums.What.PDM_DISABLE.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The contact is its own audit object, so code reaching it through IHasAuditableEntity works
    ''' on this same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvUs As RndvUs
    Public Overridable Property RndvContactIc As ICollection(Of RndvContactIc)
    Public Overridable Property RndvContactAu As ICollection(Of RndvContactAu)
    Public Overridable Property RndvContactAc As ICollection(Of RndvContactAc)
    Public Overridable Property RndvLo As RndvLo
    Public Overridable Property RndvSs As RndvSs

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
