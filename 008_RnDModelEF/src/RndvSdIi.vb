Imports System.ComponentModel
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Enums

''' <summary>
''' Information Objects master data.
''' </summary>
<HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdIi
    Inherits BaseEntity
    Implements Common.Interfaces.IEntityWithLifecycle, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IDeactivatableEntity, Common.Interfaces.IStatusChangingEntity

    ''' <summary>
    ''' New entities start with history recording on and no evaluation path list.
    ''' </summary>
    Public Sub New()
        ' Left as Nothing so the list is only created when LifeCycleEvaluationPath is first read.
        mLifeCycleEvaluationPath = Nothing
        ' History is on by default. Code that must skip auditing has to switch it off after
        ' construction.
        Me.EnableHistory = True
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Structured data Primary Key
    ''' </summary>
    <EntityKey(1)>
    Public Property SD As Decimal

    ''' <summary>
    ''' Information Object Context Primary Key
    ''' </summary>
    <EntityKey(2)>
    Public Property IC As Decimal

    ''' <summary>
    ''' Information Object Context PoolExcel Primary Key
    ''' </summary>
    <EntityKey(3)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' Primary Key Information Object
    ''' </summary>
    <EntityKey(4)>
    Public Property II As Decimal

    ''' <summary>
    ''' Information object short description.
    ''' </summary>
    Public Property II_SHORT_DESC As String

    ''' <summary>
    ''' Primary Key Information Object PoolExcel
    ''' </summary>
    <EntityKey(6)>
    Public Property IINODE As Decimal

    ''' <summary>
    ''' Population to Expression Version
    ''' </summary>
    Public Property IE_VERSION As Nullable(Of Decimal)

    ''' <summary>
    ''' Information object value text/long text type. No validation 
    ''' performed on server-side as for now. No reference type foreign 
    ''' key defined on MS SQL server for II_VALUE in IIVC table. Values 
    ''' only for Information Objects having II_SHORT_DESC = 'ISO_TEXT'.
    ''' </summary>
    Public Property IIVALUE As String

    ''' <summary>
    ''' structured data attribute (Cartesian coordinates)
    ''' </summary>
    <EntityKey(9)>
    Public Property POS_X As Decimal

    ''' <summary>
    ''' structured data attribute (Cartesian coordinates)
    ''' </summary>
    <EntityKey(10)>
    Public Property POS_Y As Decimal

    ''' <summary>
    ''' Each _STR member holds the raw stored string, and its typed sibling converts to and from it.
    ''' The typed property has no storage of its own, so both halves must be kept together when a
    ''' flag is added or renamed.
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    ''' <summary>
    ''' Obsolete turns any direct use of the raw string into a compiler warning. The protected
    ''' setter leaves the typed property as the only public way to write the value.
    ''' </summary>
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(ByVal value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Internal use only, to prevent wrong assignments.
    ''' </summary>
    Public Property IS_PROTECTED As Common.Enums.ThreeState
        Get
            ' This class does no check on the raw string. Whatever ConvertThreeState returns for
            ' an unknown or missing value is what callers see.
            Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(ByVal value As Common.Enums.ThreeState)
            ' Stores the member's description text, not its name or number. A value reads back
            ' unchanged only if ConvertThreeState maps that text back to the same member.
            Me.IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANDATORY_STR As String
    <Obsolete>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(ByVal value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Internal use only, to prevent wrong assignments. Possible values: DERIVED, PARTIAL.
    ''' </summary>
    Public Property MANDATORY As Common.Enums.ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(Me.MANDATORY_STR)
        End Get
        Set(ByVal value As Common.Enums.ThreeState)
            ' Same round-trip rule as IS_PROTECTED: the stored text must be something
            ' ConvertThreeState recognises.
            Me.MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(ByVal value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Internal use only to prevent wrong assignments. Possible values: DERIVED, MANDATORY
    ''' </summary>
    Public Property HIDDEN As Common.Enums.ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(ByVal value As Common.Enums.ThreeState)
            ' Same round-trip rule as IS_PROTECTED and MANDATORY.
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' The information object title displayed on monitor screen along with its value
    ''' </summary>
    Public Property DSP_TITLE As String

    ''' <summary>
    ''' Population to display length. Must be positive number. Position. 
    ''' </summary>
    <EntityKey(18)>
    Public Property DSP_LEN As Decimal

    Private _DSP_TP_STR As String
    <Obsolete>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _DSP_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Population to the data type of the information object display. Represents values of 
    ''' RnD.Common.Enums.DisplayType.format, RnD.Common.Enums.DisplayType.icon, RnD.Common.Enums.DisplayType.symbol
    ''' </summary>
    Public Property DSP_TP As Common.Enums.DisplayType
        Get
            Return Enums.EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(ByVal value As Common.Enums.DisplayType)
            ' DSP_TP reads back correctly only for descriptions that ConvertDisplayType maps back
            ' to the same DisplayType member.
            DSP_TP_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Population to number of display rows. Must be positive number. Position. Values only 
    ''' for Information Objects having II_SHORT_DESC = 'ISO_TEXT'.
    ''' </summary>
    <EntityKey(21)>
    Public Property DSP_ROWS As Decimal

    ''' <summary>
    ''' Information object class name.
    ''' </summary>
    Public Property II_CLASS As String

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
    
    Public Property LOG_HS As Common.Enums.NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            ' Stored as description text and read back through ConvertNullableBool, the same
            ' pairing used for ACTIVE.
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property
#Region "Implemented Interface Properties"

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
    ''' Shadows hides the base member with this name. Code holding a BaseEntity reference reaches
    ''' the base member, while the interface mapping and RndvSdIi references reach this one.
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
    ''' Shadows, as for ALLOW_MODIFY. Deactivation code must go through IDeactivatableEntity or an
    ''' RndvSdIi reference to hit this property.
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

    ''' <summary>
    ''' Life Cycle Code. If populated, the referred Lifecycle is considered to be active for 
    ''' the given Structured Data.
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

#End Region 'Implemented Interface Properties

    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' AccessRight functionality to specify Special functionality when transition to
    ''' the CTX status will happen. All transitions from the CTX status 
    ''' will be allowed only for users, who will have the corresponded Access Right.
    ''' </summary>
    Public Property AR As Common.Enums.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            ' Changing an AccessRight description changes the text written here. Strings already
            ' stored under the old text then no longer match in ConvertAccessRight.
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

#Region "Property Implementations"

#Region "IEntityWithLifecycle Implementation"
    ''' <summary>
    ''' Friend limits direct access to this assembly, but any holder of IEntityWithLifecycle can
    ''' still reach the list through the interface.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As System.Collections.Generic.List(Of Decimal?) Implements Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The getter never returns Nothing. Every read returns the same list instance, so
            ' additions made by callers persist on the entity.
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
            ' Once WHAT holds the UnSubscription description it is locked. Later assignments,
            ' including Nothing or another action, are silently dropped.
            If mWHAT <> Common.Enums.What.UnSubscription.GetDescription() Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own auditable object, so history settings such as EnableHistory are read
    ''' from this instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region 'Property Implementations

#End Region 'Properties

    Public Overrides Function ToString() As String
        ' The text form comes from the shared RnDConnection formatter, so log and debug output
        ' follow whatever that produces.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
