' Defines two persisted entities. RndvSdIc is an audited row keyed by SD, IC, ICNODE and the two
' window sizes. Each of its enum-typed flags is stored as text in an obsolete string property:
' writes go through EnumExtensions.GetDescription, and reads convert back through an EdmFunctions
' converter. Its audit fields follow the same WHAT-freezing rule as RndvSdAu, and it records
' history into RndvSdHs. RndvSdIcAu is a plain child attribute row with no audit fields, keyed by
' ROOT_PARENT_ID (which aliases SD), IC and ICNODE, and it points to its RndvAu definition.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' RndvSdAu names the same history type, so both entities write history rows of type RndvSdHs.
''' </summary>
<HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdIc
    Inherits BaseEntity
    Implements IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity, IEntityWithLastComment

    Public Sub New()
        MyBase.New()
        ' Every new instance starts with history enabled, and callers must clear the flag
        ' explicitly to skip history for a row.
        EnableHistory = True
    End Sub

#Region "Indexers"

    <EntityKey(1)>
    Public Property SD() As Decimal

    <EntityKey(2)>
    Public Property IC() As Decimal

    Public Property IC_SHORT_DESC() As String

    <EntityKey(4)>
    Public Property ICNODE() As Decimal

    ''' <summary>
    ''' The version of the IP to which the ICNODE belongs
    ''' </summary>
    Public Property IP_VERSION() As Decimal?

    Public Property DESCRIPTION() As String

    <EntityKey(7)>
    Public Property WINSIZE_X() As Decimal

    <EntityKey(8)>
    Public Property WINSIZE_Y() As Decimal

    ''' <summary>
    ''' The string property is the stored form, and its setter is protected, so outside code can
    ''' only change it through IS_PROTECTED; the same pattern repeats for each *_STR pair below.
    ''' </summary>
    <Obsolete()>
    Public Property IS_PROTECTED_STR() As String
        Get
            Return Me._IS_PROTECTED_STR
        End Get
        Protected Set(ByVal value As String)
            Me._IS_PROTECTED_STR = value
        End Set
    End Property
    Private _IS_PROTECTED_STR As String
    Public Property IS_PROTECTED() As ThreeState
        Get
            ' The getter converts on every read and caches nothing, so the string stays the only
            ' source of truth; setting IS_PROTECTED and reading it back round-trips through the
            ' enum's description text.
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(ByVal value As ThreeState)
            IS_PROTECTED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property HIDDEN_STR() As String
        Get
            Return Me._HIDDEN_STR
        End Get
        Protected Set(ByVal value As String)
            Me._HIDDEN_STR = value
        End Set
    End Property
    Private _HIDDEN_STR As String
    Public Property HIDDEN() As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(ByVal value As ThreeState)
            HIDDEN_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return Me._MANUALLY_ADDED_STR
        End Get
        Protected Set(ByVal value As String)
            Me._MANUALLY_ADDED_STR = value
        End Set
    End Property
    Private _MANUALLY_ADDED_STR As String
    Public Property MANUALLY_ADDED() As NullableBool
        Get
            ' This uses the NullableBool converter rather than ThreeState, so the stored text for
            ' this flag is read with a different enum than IS_PROTECTED and HIDDEN.
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(ByVal value As NullableBool)
            MANUALLY_ADDED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' The next copy of a reusable II that should be used for a sequence of reusable copies of II
    ''' </summary>
    Public Property NEXT_II() As Decimal?

    ''' <summary>
    ''' Gets the most recent comment on an entity
    ''' </summary>
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property IC_CLASS As String

    <Obsolete()>
    Public Property LOG_HS_STR() As String
        Get
            Return Me._LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            Me._LOG_HS_STR = value
        End Set
    End Property
    Private _LOG_HS_STR As String
    Public Property LOG_HS() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property ALLOW_MODIFY_STR() As String
        Get
            Return Me._ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            Me._ALLOW_MODIFY_STR = value
        End Set
    End Property
    Private _ALLOW_MODIFY_STR As String
    Public Property ALLOW_MODIFY() As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' This property backs IEntityWithLifecycle.ALLOW_MODIFY, so lifecycle code reads the
            ' converted enum while the database sees only the description string.
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property ACTIVE_STR() As String
        Get
            Return Me._ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            Me._ACTIVE_STR = value
        End Set
    End Property
    Private _ACTIVE_STR As String
    Public Property ACTIVE() As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' This property backs IDeactivatableEntity.ACTIVE, so deactivation logic works
            ' entirely through this conversion of ACTIVE_STR.
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' LC, LC_VERSION and SS are nullable and go straight to IEntityWithLifecycle, with no string
    ''' conversion.
    ''' </summary>
    Public Property LC() As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION() As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS() As Decimal? Implements IEntityWithLifecycle.SS

    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return Me._AR_STR
        End Get
        Protected Set(ByVal value As String)
            Me._AR_STR = value
        End Set
    End Property
    Private _AR_STR As String
    Public Property AR As AccessRight
        Get
            ' AR converts through EdmFunctions.ConvertAccessRight, and its setter writes back the
            ' AccessRight description.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' The path list is created lazily on first access, so callers never receive Nothing and always
    ''' mutate the same list instance held by this entity; it is Friend, so only code in this
    ''' assembly can reach it.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath() As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    ''' <summary>
    ''' The field starts as Nothing until LifeCycleEvaluationPath is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    Private Property mWHAT As String

    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the RecordSaved description, further assignments are ignored, and
            ' IStatusChangingEntity sees the same frozen value.
            If Not Me.mWHAT = Global.RnD.Common.Enums.What.RecordSaved.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' The Transaction ID of the transaction this Audit-log was written within.
    ''' </summary>
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' The EvolutionCounter associated with this Transaction and this AuditLog.
    ''' </summary>
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity returns itself, so code that goes through IHasAuditableEntity audits this same
    ''' object rather than a separate record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction, the same helper RndvSdAu uses,
        ' so every entity here formats itself the same way.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Partial Public Class RndvSdIcAu
    Inherits BaseEntity
    Implements IEntity

    ''' <summary>
    ''' Unlike RndvSdIc and RndvSdAu, this class does not implement IAuditable, and its constructor
    ''' sets no history flag.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Indexers"

    Public Property SD As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID is key 1 but holds no storage of its own; it reads and writes SD, so setting
    ''' ROOT_PARENT_ID to 5 also makes SD 5.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal
        Get
            Return SD
        End Get
        Set(value As Decimal)
            SD = value
        End Set
    End Property

    ''' <summary>
    ''' IC and ICNODE are key parts 2 and 3 here, while the same fields are parts 2 and 4 on
    ''' RndvSdIc.
    ''' </summary>
    <EntityKey(2)>
    Public Property IC() As Decimal

    <EntityKey(3)>
    Public Property ICNODE() As Decimal

#End Region


#Region "Properties"

    Public Property AU() As Decimal

    Public Property AU_VERSION() As Decimal

    ''' <summary>
    ''' Quick-target by this property. Has no meaning. Just an AU.
    ''' </summary>
    Public Property AUSEQ() As Decimal

    ''' <summary>
    ''' Contains the value of the AU
    ''' </summary>
    Public Property VALUE() As String

    <Obsolete()>
    Public Property VALUE_MAIN() As String

    ''' <summary>
    ''' This navigation property is Overridable, which lets the framework substitute a lazily
    ''' loading proxy for the RndvAu reference.
    ''' </summary>
    Public Overridable Property RndvAu() As RndvAu

#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
