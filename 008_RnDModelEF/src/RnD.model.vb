' Declares entity classes for the RnD model: each derives from BaseEntity, marks its composite key
' with ordered EntityKey attributes, and renders itself through RnDConnection.GetStringFunction.
' RndvSdTp and RndvSpAc are auditable: they report themselves as their own auditable entity, carry
' WHAT, TR_SEQ and EV_SEQ, and name their history class through HistoryTable. RndvSpHs holds
' standard history rows (who, what, when, why). The two Details classes hold per-property old and
' new values through IExtendedAuditEntity. RndvSpAc also exposes an access right stored as a
' description string and links to its parent RndvSp.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' HistoryTable ties this entity to RndvSdHs as its history type; the key is SD then TPNODE, in the
''' order given by the EntityKey numbers.
''' </summary>
<HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdTp
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IAuditable
    Implements IHasAuditableEntity

    <EntityKey(1)>
    Public Property SD As Decimal
    <EntityKey(2)>
    Public Property TPNODE As Decimal
    Public Property TP As Decimal?
    Public Property TP_UNIT As String
    Public Property ALLOW_UPFRONT As Decimal?
    Public Property ALLOW_UPFRONT_UNIT As String
    Public Property ALLOW_OVERDUE As Decimal?
    Public Property ALLOW_OVERDUE_UNIT As String

    Private Property mWHAT As String
    ''' <summary>
    ''' Once the stored value equals the description of What.SPSoTempProc, every later assignment is
    ''' dropped without error, so that marker cannot be overwritten. For example, setting it to that
    ''' description and then to another value leaves the description in place. Assignments before
    ''' that point replace the value normally.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.SPSoTempProc.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Defaults to True, so history is on unless a caller turns it off for this instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, so code working through IHasAuditableEntity reads and writes the
    ''' audit fields on this same object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Formatting is delegated to RnDConnection.GetStringFunction, as in every class here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvSession
    Inherits BaseEntity
    Implements IEntity

    Public Property SESSION_ID As Guid
    Public Property USER_ID As Decimal
    Public Property USERNAME As String
    ''' <summary>
    ''' SERVER_PR_ID is the only property in this class that carries an EntityKey attribute, with
    ''' ordinal 4.
    ''' </summary>
    <EntityKey(4)>
    Public Property SERVER_PR_ID As Short
    Public Property APPLICATION As String
    Public Property NUM_CHAR As String
    Public Property DATE_FM As String
    Public Property LANG As String
    Public Property TK As Decimal?
    Public Property US_TP As String
    Public Property LANG_ID As Decimal?

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' History for this entity goes to RndvSpHs; the key is SP then SP_VERSION, and UP and US come from
''' IAccessRightEntity.
''' </summary>
<HistoryTable(GetType(RndvSpHs))>
Public Class RndvSpAc
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IAuditable
    Implements IHasAuditableEntity
    Implements IAccessRightEntity

    <EntityKey(1)>
    Public Property SP As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal
    Public Property UP As Decimal Implements IAccessRightEntity.UP
    Public Property US As Decimal Implements IAccessRightEntity.US

    Private _AR_STR As String
    ''' <summary>
    ''' AR_STR is the backing form of AccessRight; its setter is Protected, so outside code changes
    ''' it only through AccessRight.
    ''' </summary>
    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The getter parses AR_STR with EdmFunctions.ConvertAccessRight on every read, and the setter
    ''' stores the enum's description, so the value round-trips through text and nothing is cached.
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
            ' Same one-way guard as RndvSdTp.WHAT: after the SPSoTempProc description is stored,
            ' further sets are ignored.
            If mWHAT <> RnD.Common.Enums.What.SPSoTempProc.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region " icls_tbl_additionals"

    ''' <summary>
    ''' Overridable lets a derived type override this navigation to the parent RndvSp, which Entity
    ''' Framework lazy-loading proxies depend on.
    ''' </summary>
    Public Overridable Property RndvSp As RndvSp

#End Region

End Class

''' <summary>
''' One row per changed property, keyed by SP, SP_VERSION, AU and AUSEQ in that order; PROPERTY,
''' OLD_VALUE and NEW_VALUE carry the change.
''' </summary>
Public Class RndvSpAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property SP As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets escape the reserved word Property so it can be used as a member name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Standard history row, keyed like RndvSpAc by SP and SP_VERSION, recording who, what, LOGDATE as
''' a DateTimeOffset and why; TR_SEQ and EV_SEQ mirror the same-named fields on the auditable
''' entity.
''' </summary>
Public Class RndvSpHs
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IStandardAuditEntity

    <EntityKey(1)>
    Public Property SP As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal
    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Per-property change rows like RndvSpAuHsDetails, but keyed only by SP and SP_VERSION.
''' </summary>
Public Class RndvSpHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property SP As Decimal
    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
