' Defines entity classes for auditable records and their history rows, each marking its composite
' key with EntityKey attributes numbered from 1. RndvEtAc is the auditable entity: it stores an
' access right as text, tracks WHAT and sequence numbers, and its HistoryTable attribute points at
' RndvEtHs. RndvEtHs carries who, what, why and when for an event. The HsDetails classes implement
' IExtendedAuditEntity and hold one PROPERTY with its OLD_VALUE and NEW_VALUE. Every class builds
' its ToString text by passing itself to RnDConnection.GetStringFunction.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

Public Class RndvEqIntHsDetails : Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity
    ''' <summary>
    ''' EQ, VERSION and INTERVENTION, numbered 1 to 3, form this row's composite EntityKey.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property INTERVENTION As String
    ''' <summary>
    ''' TR_SEQ and EV_SEQ use the same names as the sequence pair on RndvEtHs and RndvEtAc.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction applied to this instance, as in every
    ''' class here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvEqMrHsDetails : Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' This key has the same shape as RndvEqIntHsDetails, but the third part is the decimal CP
    ''' instead of the INTERVENTION string.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property CP As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' HistoryTable names RndvEtHs as the history type for this auditable entity, whose key is also ET
''' and VERSION.
''' </summary>
<HistoryTable(GetType(RndvEtHs))>
Public Class RndvEtAc : Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.Interfaces.IAccessRightEntity

    <EntityKey(1)>
    Public Property ET As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    ''' <summary>
    ''' UP and US are exposed through IAccessRightEntity together with AccessRight.
    ''' </summary>
    Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP
    Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US
    ''' <summary>
    ''' The raw access-right text is kept here; AccessRight is the typed view over it.
    ''' </summary>
    Private _AR_STR As String
    ''' <summary>
    ''' The setter is Protected, so code outside the class hierarchy changes the value only through
    ''' AccessRight.
    ''' </summary>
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
    ''' The getter parses the stored text with EdmFunctions.ConvertAccessRight, and the setter
    ''' stores the enum's GetDescription text, so a round trip relies on ConvertAccessRight reading
    ''' that same description.
    ''' </summary>
    Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            Me.AR_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' mWHAT is a private auto-property that backs WHAT, so the guard in WHAT's setter can see the
    ''' current value.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Entity_created description, the setter ignores later values. For
            ' example, assigning Entity_created and then an update marker leaves WHAT as
            ' Entity_created for the life of the object.
            If mWHAT <> Common.Enums.What.Entity_created.GetDescription Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default, and a caller must set this to False to turn it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' The entity returns itself, so IHasAuditableEntity consumers audit this same object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    'Relationships
    Public Overridable Property RndvEt As RndvEt
End Class

Public Class RndvEtAuHsDetails : Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

    ''' <summary>
    ''' ET, VERSION, AU and AUSEQ make a four-part key, which is the widest in this file.
    ''' </summary>
    <EntityKey(1)>
    Public Property ET As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' This is the history type that RndvEtAc's HistoryTable attribute names, keyed by ET and VERSION
''' only.
''' </summary>
Public Class RndvEtHs : Inherits BaseEntity
    Implements Common.IEntity
    Implements [Common].History.IStandardAuditEntity

    <EntityKey(1)>
    Public Property ET As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property WHO As Decimal Implements [Common].History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements [Common].History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements [Common].History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements [Common].History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the UTC offset along with the log time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements [Common].History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements [Common].History.IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements [Common].History.IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements [Common].History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements [Common].History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID is nullable, so a history row may have no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements [Common].History.IStandardAuditEntity.LANG_ID
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' These change details share RndvEtHs's two-part ET and VERSION key and carry the same TR_SEQ and
''' EV_SEQ pair.
''' </summary>
Public Class RndvEtHsDetails : Inherits BaseEntity
    Implements Common.IEntity
    Implements [Common].History.IExtendedAuditEntity

    <EntityKey(1)>
    Public Property ET As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
