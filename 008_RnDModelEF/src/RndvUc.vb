Imports System.ComponentModel
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Enums

''' <summary>
''' User Comment data.
''' </summary>
Public Class RndvUc
    Inherits BaseEntity
    Implements Common.Interfaces.IEntityWithLifecycle, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IDeactivatableEntity, Common.Interfaces.IEntityWithEffectiveDates, Common.Interfaces.IStatusChangingEntity, Common.Interfaces.IEntityWithLastComment

    ''' <summary>
    ''' New comments start with history on, no evaluation path and an empty translation set.
    ''' </summary>
    Public Sub New()
        mLifeCycleEvaluationPath = Nothing
        Me.EnableHistory = True
        ' An empty set lets new comments add RndvUcLang rows without a null check. Code must not
        ' assume this is the only instance, since the property has a public setter.
        Me.RndvUcLang = New HashSet(Of RndvUcLang)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Object Comment Data Primary Key
    ''' </summary>
    <EntityKey(1)>
    Public Property UC As Decimal

    ''' <summary>
    ''' Object Comment Data version Key
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal

#Region "Implemented Interface Properties"

    ''' <summary>
    ''' Initial availability date of the given version. Used only for HIS-objects.
    ''' The necessary formatting of data and value are maintained by the business logic.
    ''' </summary>
    Public Shadows Property EFFECTIVE_FROM As DateTimeOffset? Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM

    ''' <summary>
    ''' Expiration date of the given version. Used only for HIS-objects. Object becomes 
    ''' not available for this date. The necessary formatting of data and value are maintained 
    ''' by the business logic.
    ''' </summary>
    Public Shadows Property EFFECTIVE_TILL As DateTimeOffset? Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL

#End Region 'Implemented Interface Properties  

    ''' <summary>
    ''' Object Comment Data version description in different languages. At least one short description and type must be specified.
    ''' </summary>
    Public Property DESCRIPTION As String

    ''' <summary>
    ''' Object Comment Data version comment structure.
    ''' </summary>
    Public Property UC_STRUCTURE As String

    ''' <summary>
    ''' Object Comment Data version comment current value.
    ''' </summary>
    Public Property CURR_VAL As String

    ''' <summary>
    ''' Object Comment Data version comment reference mask type.
    ''' </summary>
    Public Property DEF_MASK_FOR As String

    ''' <summary>
    ''' Object Comment Data version comment editable sign. Can have values of Y/N. Default is N.
    ''' </summary>
    Public Property EDIT_ALLOWED As String

    ''' <summary>
    ''' Validation criteria id. Nullable if no criteria set.
    ''' </summary>
    Public Property VALID_CF As Nullable(Of Decimal)

    ''' <summary>
    ''' Shadows hides the base LAST_COMMENT. Only IEntityWithLastComment and RndvUc references reach
    ''' this property.
    ''' </summary>
    Public Shadows Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT

#Region "Implemented Interface Properties"

#Region "IEntityWithLifecycle"

    ''' <summary>
    ''' Life Cycle Code. If populated, the referred Lifecycle is considered to be active for the given Structured Data.
    ''' If LC and LC_VERSION provided, these must point to an existing LifeCycle.
    ''' </summary>
    Public Shadows Property LC As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC

    ''' <summary>
    ''' Life Cycle Version Code. If populated, the referred Lifecycle is considered to be a
    ''' ctive for the given Structured Data. If LC and LC_VERSION provided, these must point to an existing LifeCycle.
    ''' </summary>
    Public Shadows Property LC_VERSION As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION

    ''' <summary>
    ''' Status Code within lifecycle evaluation path. Points to an existing status for the given Life Cycle.
    ''' </summary>
    Public Shadows Property SS As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.SS

    ''' <summary>
    ''' Neither short-description string has a typed wrapper or a public setter. Code outside this
    ''' class and its subclasses can only read them.
    ''' </summary>
    Private _SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_MAIN = value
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

    ''' <summary>
    ''' Typed view of LOG_HS_STR. Its stored text must be something ConvertNullableBool maps back to
    ''' the same member.
    ''' </summary>
    Public Property LOG_HS As Common.Enums.NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property

#End Region 'IEntityWithLifecycle

#Region "IEntityWithActiveStatus"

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
    ''' Shadows hides the base member, so calls through a BaseEntity reference bypass this
    ''' conversion.
    ''' </summary>
    Public Shadows Property ALLOW_MODIFY As Common.Enums.AllowModify Implements Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As Common.Enums.AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property
#End Region 'IEntityWithActiveStatus

#Region "IEntityWithActive"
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
    ''' Shadows, as for ALLOW_MODIFY. Deactivation must go through IDeactivatableEntity or an RndvUc
    ''' reference.
    ''' </summary>
    Public Shadows Property ACTIVE As Common.Enums.NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property

#End Region 'IEntityWithActive

#Region "Property Implementations"

#Region "IEntityWithLifecycle Implementation"
    Friend ReadOnly Property LifeCycleEvaluationPath As System.Collections.Generic.List(Of Decimal?) Implements Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first read, so this getter never returns Nothing, and every read shares
            ' one list.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property
#End Region

    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the UnSubscription description, every later assignment is silently
            ' ignored, including Nothing.
            If mWHAT <> Common.Enums.What.UnSubscription.GetDescription() Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' The entity audits itself, so EnableHistory on this instance controls its history.
            Return Me
        End Get
    End Property

#End Region 'Property Implementations

#End Region 'Implemented Interface Properties

#End Region 'Properties

    ''' <summary>
    ''' Overridable lets Entity Framework proxies override this navigation for lazy loading and
    ''' change tracking. Removing it disables both for the translations.
    ''' </summary>
    Public Overridable Property RndvUcLang As ICollection(Of RndvUcLang)

    Public Overrides Function ToString() As String
        ' Delegates to the shared RnDConnection formatter, as RndvSdIi does.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
