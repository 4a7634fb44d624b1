' Maps a row that links RndvComp and RndvGr, keyed by CP, VERSION and GR, as an auditable entity.
' RndvCompHs and RndvCompHsDetails, named in the class attributes, take its history and
' per-property detail rows. WHAT, TR_SEQ, EV_SEQ and EnableHistory carry its audit state, and the
' entity acts as its own auditable object.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History

<Attributes.HistoryTable(GetType(RndvCompHs))>
<Attributes.HistoryDetails(GetType(RndvCompHsDetails))>
Public Class RndvCompGr
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

#Region " EntityKey "

    <Attributes.EntityKey(1)>
    Public Property CP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property GR As Decimal

#End Region

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT has been set to the Auditoria description, this check makes every later
            ' set a silent no-op.
            If mWHAT <> GetDescription(Global.RnD.Common.Enums.What.Auditoria) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is recorded by default unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region " Navigation Properties "

    Public Overridable Property RndvComp As RndvComp
    Public Overridable Property RndvGr As RndvGr

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
