' Entity classes for a material-to-LO link, the audit records that track it, and an access-right
' record keyed by MT and VERSION. The two auditable classes, RndvMaterialLo and RndvMtAc, keep
' some values as raw strings and expose typed wrappers that convert on every read and write. Their
' attributes name the history header and detail types, so auditing can find where to log changes.
' Each auditable class returns itself as its own auditable entity. Once WHAT holds the module-name
' marker, later assignments to it are ignored.
Imports RnD.Common
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports System.Linq.Expressions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums.EdmFunctions

''' <summary>
''' Audit header record keyed by MA. It holds who, what, when and why of a change, along with TR_SEQ
''' and EV_SEQ, which the detail records also carry so they can be matched to a header.
''' </summary>
Public Class RndvMaterialHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

#Region "Base Properties"

    <EntityKey(1)>
    Public Property MA As Decimal

    Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Property WHAT As String Implements IStandardAuditEntity.WHAT
    Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Property WHY As String Implements IStandardAuditEntity.WHY
    Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region

#Region "Navigation Properties"

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Per-property change record for the header above. It stores the property name and its old and new
''' values as strings, keyed by MA only.
''' </summary>
Public Class RndvMaterialHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region "Base Properties"

    <EntityKey(1)>
    Public Property MA As Decimal

    Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' PROPERTY is bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region

#Region "Navigation Properties"

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class


''' <summary>
''' The attributes name RndvMaterialHs as the history header and RndvMaterialLoHsDetails as the
''' detail type. The detail type repeats both key parts, MA and LO, while the header carries only
''' MA.
''' </summary>
<HistoryTable(GetType(Global.RnD.Model.EF.RndvMaterialHs))>
<HistoryDetails(GetType(RndvMaterialLoHsDetails))>
Public Class RndvMaterialLo
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity

#Region "Base Properties"

    ''' <summary>
    ''' This is a composite key whose order, MA then LO, follows the EntityKey index.
    ''' </summary>
    <EntityKey(1)>
    Public Property MA As Decimal
    <EntityKey(2)>
    Public Property LO As Decimal
    Public Property ISSUE_UOM As String
    Public Property ASSEMBLY_SCRAP As Decimal?
    Public Property COMPONENT_SCRAP As Decimal?
    Public Property LEAD_TIME_OFFSET As Decimal?
    Public Property RELEVENCY_TO_COSTING As String
    Public Property BULK_MATERIAL As String
    Public Property ITEM_CATEGORY As String
    Public Property ISSUE_LOCATION As String
    Public Property DISCONTINUATION_INDICATOR As String
    Public Property DISCONTINUATION_DATE As DateTimeOffset?
    Public Property OPERATIONAL_STEP As Decimal?
    ''' <summary>
    ''' This raw text sits behind ACTIVE, and its setter is protected, so outside code changes it
    ''' only through ACTIVE.
    ''' </summary>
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
    ''' A read parses ACTIVE_STR with EdmFunctions.ConvertNullableBool each time. A write stores the
    ''' enum value's description, so there is no separate cached value that could drift.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property
    Public Property COMPONENT_SCRAP_SYNC As String
    Public Property ACTUAL_STATUS As String
    Public Property PLANNED_STATUS As String
    ''' <summary>
    ''' This is the backing store for WHAT, used only by its guarded setter.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The guard tests the value already stored, not the incoming one. From Nothing,
            ' setting "X" stores "X", and setting the module-name description then stores it.
            ' After that, setting "Y" is ignored, so the marker sticks for the life of the object.
            If (mWHAT <> Global.RnD.Common.Enums.What.ModuleName.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' History is on by default, and a caller must clear this flag to skip auditing for this
    ''' instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own auditable object, so code that accepts IHasAuditableEntity reaches
    ''' these WHAT and sequence fields directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The navigation properties are Overridable so Entity Framework can override them in runtime
    ''' proxies.
    ''' </summary>
    Public Overridable Property RndvMaterial As RndvMaterial
    Public Overridable Property RndvLo As RndvLo

#End Region


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Per-property change record for RndvMaterialLo, keyed like it by MA and LO, with old and new
''' values kept as text.
''' </summary>
Public Class RndvMaterialLoHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region "Base Properties"

    <EntityKey(1)>
    Public Property MA As Decimal
    <EntityKey(2)>
    Public Property LO As Decimal
    Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region

#Region "Navigation Properties"

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' This access-right record is audited into RndvMtHs and names no detail type. It is keyed by MT
''' and VERSION.
''' </summary>
<HistoryTable(GetType(Global.RnD.Model.EF.RndvMtHs))>
Public Class RndvMtAc
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IAccessRightEntity

#Region "Base Properties"

    <EntityKey(1)> Public Property MT As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal

    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US
    ''' <summary>
    ''' This raw text sits behind AccessRight, and its setter is protected, so it is changed through
    ''' AccessRight.
    ''' </summary>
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
    ''' It is converted through EdmFunctions.ConvertAccessRight on every read and stored as the enum
    ''' description on every write.
    ''' </summary>
    Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' This follows the same rule as RndvMaterialLo: once the module-name marker is stored,
            ' later values are dropped.
            If (mWHAT <> Global.RnD.Common.Enums.What.ModuleName.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Navigation Properties"

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Text formatting for every class here is delegated to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
