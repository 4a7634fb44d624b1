' Audited entity linking an RQ to an LO under a given LO type. It is keyed by RQ, LO_TYPE and
' SEQUENCE, so one RQ can hold several entries for each type. Filtering goes through its LO type.
' Like the cell entity, it reports audit data about itself and locks WHAT once it holds the
' DefinizioneII description.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces

<Attributes.HistoryTable(GetType(RndvRqHs)), _
Attributes.HistoryDetails(GetType(RndvRqLoHsDetails))> _
    Partial Public Class RndvRqLo
    Inherits BaseEntity
    Implements IEventRules
    Implements IFilterableEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity


#Region " /* Default Methods */ "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

    ''' <summary>
    ''' Filtering rules come from the related RndvLoType; if that navigation is not loaded, this
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvLoType
        End Get
    End Property

    ''' <summary>
    ''' The numbers set the order of the composite key parts: RQ first, then LO_TYPE, then SEQUENCE.
    ''' </summary>
    <EntityKey(1)>
    Public Property RQ() As decimal
    <EntityKey(2)>
    Public Property LO_TYPE() As decimal
    <EntityKey(3)>
    Public Property SEQUENCE() As decimal
    ''' <summary>
    ''' Nullable, so an entry can exist without an LO assigned.
    ''' </summary>
    Public Property LO() As Decimal?

    Private Property mWHAT() As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT = RnD.Common.Enums.What.DefinizioneII.GetDescription Then
                ' non viene salvato l'evento sul DEFAULT
            Else
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvRq() As RndvRq
    Public Overridable Property RndvLoType() As RndvLoType
    Public Overridable Property RndvLo() As RndvLo

End Class
