' Defines an auditable entity keyed by LC, VERSION and SS, plus a companion details type that
' holds a property name with its old and new values. RndvLcSs is tagged with RndvLcHs as its
' history table type and RndvLcSsHsDetails as its details type, turns history on when built, and
' returns itself as its own auditable entity. Both types carry the same three key columns and the
' TR_SEQ/EV_SEQ pair.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvLcHs))>
<HistoryDetails(GetType(RndvLcSsHsDetails))>
Public Class RndvLcSs
    Inherits BaseEntity
    Implements IEntity,
               IAuditable,
               IHasAuditableEntity
    Public Sub New()
        ' History starts enabled for every new instance; because the property is Overridable, a
        ' subclass can change how the flag is stored or read.
        EnableHistory = True
    End Sub

#Region "Hidden"
    <EntityKey(1)>
    Public Property LC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property SS As Decimal
    Public Property MAX_DELAY_VAL As Decimal?
    Public Property MAX_DELAY_UNIT As String
    Public Property INIT_AF As String
    Public Property OVERDUE_AF As String
    <IgnoreTrack>
    Public Property POS_X As Decimal?
    <IgnoreTrack>
    Public Property POS_Y As Decimal?

#End Region

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.What
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.History, every later assignment is dropped.
            ' For example, setting it to that description and then to any other text leaves the
            ' History description in place.
            If Me.mWHAT = Global.RnD.Common.Enums.What.History.GetDescription Then Return

            Me.mWHAT = value
        End Set
    End Property
    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Overridable Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the instance itself, so code working through IHasAuditableEntity reaches this
    ''' object's own WHAT, TR_SEQ and EV_SEQ.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvLc As RndvLc
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
''' <summary>
''' Stores one property name with its old and new values as plain strings, next to the same three
''' key columns as RndvLcSs.
''' </summary>
Public Class RndvLcSsHsDetails
    Inherits BaseEntity
    Implements IEntity,
                IExtendedAuditEntity

    <EntityKey(1)>
    Public Property LC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property SS As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
