' Models a second auditable record on the same six-column key pattern, with LCFA_TP as the last
' key part. It also defines that record's per-property history detail type and a link row that
' ties an LCFA_ID to a versioned RndvUp. RndvLcFa stores two tri-state flags as text. Each flag is
' exposed as a NullableBool: its getter converts the stored text and its setter writes the enum's
' description. The WHAT guard and the self-returning AuditableEntity follow the same auditable
' pattern, and the attributes direct history to RndvLcHs and RndvLcFaHsDetails.
Imports RnD.Common.History
Imports RnD.Common.Enums

<Attributes.HistoryTable(GetType(RndvLcHs))>
<Attributes.HistoryDetails(GetType(RndvLcFaHsDetails))>
Public Class RndvLcFa
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.Interfaces.IHasSequence

    <Attributes.EntityKey(1)>
    Public Property LC As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property SS_FROM As Decimal
    <Attributes.EntityKey(4)>
    Public Property SS_TO As Decimal
    <Attributes.EntityKey(5)>
    Public Property TR_NO As Decimal
    <Attributes.EntityKey(6)>
    Public Property LCFA_TP As Decimal
    ''' <summary>
    ''' Unlike the key columns, this is nullable. RndvLcFaUp holds a non-nullable LCFA_ID as the
    ''' first part of its key.
    ''' </summary>
    Public Property LCFA_ID As Decimal?
    ''' <summary>
    ''' This is the only storage for the sign flag, and SIGN_REQUIRED has no field of its own.
    ''' </summary>
    Private _SIGN_REQUIRED_STR As String
    <Obsolete>
    Public Property SIGN_REQUIRED_STR As String
        Get
            Return _SIGN_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _SIGN_REQUIRED_STR = value
        End Set
    End Property
    Public Property SIGN_REQUIRED As Common.Enums.NullableBool
        Get
            ' ConvertNullableBool rebuilds the enum from the stored text on every read.
            ' SIGN_REQUIRED and SIGN_REQUIRED_STR read the same field, so they cannot disagree.
            Return Enums.EdmFunctions.ConvertNullableBool(SIGN_REQUIRED_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            ' Stores the enum's description text, which the getter converts back on the next read.
            ' The string setter is Protected, so outside the class this is the way to change the
            ' flag.
            SIGN_REQUIRED_STR = value.GetDescription
        End Set
    End Property
    Private _NOTIF_REQUIRED_STR As String
    <Obsolete>
    Public Property NOTIF_REQUIRED_STR As String
        Get
            Return _NOTIF_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _NOTIF_REQUIRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same string-backed conversion as SIGN_REQUIRED but keeps its state in its own
    ''' field, _NOTIF_REQUIRED_STR.
    ''' </summary>
    Public Property NOTIF_REQUIRED As Common.Enums.NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(NOTIF_REQUIRED_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            NOTIF_REQUIRED_STR = value.GetDescription
        End Set
    End Property
    Public Property CF As String
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT becomes the SUBMIT description, further assignments are dropped silently,
            ' so the submit marker stays in place for the history record.
            If mWHAT <> Common.Enums.What.SUBMIT.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns this same instance, so auditing code sees the WHAT, TR_SEQ and EV_SEQ values set on
    ''' the record itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvLcTr As RndvLcTr

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
''' <summary>
''' Holds one changed RndvLcFa property, keyed by the same six columns in the same order, with
''' LCFA_TP last.
''' </summary>
Public Class RndvLcFaHsDetails
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property LC As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property SS_FROM As Decimal
    <Attributes.EntityKey(4)>
    Public Property SS_TO As Decimal
    <Attributes.EntityKey(5)>
    Public Property TR_NO As Decimal
    <Attributes.EntityKey(6)>
    Public Property LCFA_TP As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
''' <summary>
''' Link record with a three-part key of LCFA_ID, UP and UP_VERSION, so one UP can be linked at
''' several versions.
''' </summary>
Public Class RndvLcFaUp
    Inherits BaseEntity
    Implements Common.IEntity

    <Attributes.EntityKey(1)>
    Public Property LCFA_ID As Decimal
    <Attributes.EntityKey(2)>
    Public Property UP As Decimal
    <Attributes.EntityKey(3)>
    Public Property UP_VERSION As Decimal

    ''' <summary>
    ''' Navigation to the linked RndvUp. It is Overridable so a derived type can supply it.
    ''' </summary>
    Public Overridable Property RndvUp As RndvUp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
