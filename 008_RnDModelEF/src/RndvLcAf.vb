' Defines one auditable record with a six-column composite key, plus two detail types that each
' hold one property change. RndvLcAf carries the text value AF and the IAuditable fields, and
' returns itself as its own auditable entity. Its attributes name RndvLcHs as the history type and
' RndvLcAfHsDetails as the details type. Each details row repeats its record's key columns and
' adds the sequence numbers, a property name and its old and new text.
Imports RnD.Common.Enums

<Attributes.HistoryTable(GetType(RndvLcHs))>
<Attributes.HistoryDetails(GetType(RndvLcAfHsDetails))>
Public Class RndvLcAf
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' EntityKey numbers set each column's place in the composite key, LC first and SEQ last, and
    ''' RndvLcAfHsDetails repeats the same order.
    ''' </summary>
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
    Public Property SEQ As Decimal
    Public Property AF As String
    ''' <summary>
    ''' Backing store for WHAT, written only through the guarded setter below.
    ''' </summary>
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the SUBMIT description, later assignments are ignored without any
            ' error. For example, after setting SUBMIT and then another action, WHAT still reads
            ' SUBMIT.
            If mWHAT <> Common.Enums.What.SUBMIT.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default for every new instance, and clearing this flag turns it off for
    ''' that object only.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Code that works through IHasAuditableEntity reaches this same object, so it reads and writes
    ''' these WHAT and sequence fields directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Navigation to the parent RndvLcTr. It is Overridable so a derived type can supply it.
    ''' </summary>
    Public Overridable Property RndvLcTr As RndvLcTr

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
''' <summary>
''' Holds one changed property of RndvLcAf, matched to its row by the same six key columns in the
''' same order.
''' </summary>
Public Class RndvLcAfHsDetails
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
    Public Property SEQ As Decimal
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
''' Uses the same detail shape but is keyed by LC, VERSION, AU and AUSEQ instead, and no class here
''' names it in a HistoryDetails attribute.
''' </summary>
Public Class RndvLcAuHsDetails
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property LC As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property AU As Decimal
    <Attributes.EntityKey(4)>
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
