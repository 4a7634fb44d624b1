' Maps the link between an RndvMt version and an RndvCm entry, keyed by MT, VERSION and CM. The
' entity audits itself into the RndvMtHs history with RndvMtHsDetails rows. It uses the same WHAT
' latch and on-by-default history as the other RndvMt children.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Unlike the cell SQL entity, changes here go to the shared RndvMtHsDetails type.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtHsDetails))>
Public Class RndvMtCm
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
  Public Sub New()
    Me.EnableHistory = True
  End Sub

  <EntityKey(1)>
  Public Property MT As Decimal
  <EntityKey(2)>
  Public Property VERSION As Decimal
  ''' <summary>
  ''' CM is the third key part, so a version can hold many CM links, one per CM value.
  ''' </summary>
  <EntityKey(3)>
  Public Property CM As Decimal

  Private _mWHAT As String
  Private Property mWHAT As String
    Get
      Return _mWHAT
    End Get
    Set(ByVal value As String)
      _mWHAT = value
    End Set
  End Property
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(ByVal value As String)
      ' Once WHAT equals the RndvMt description, it stays fixed and later values are ignored.
      If mWHAT <> GetDescription(RnD.Common.Enums.What.RndvMt) Then
        mWHAT = value
      End If
    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  ''' <summary>
  ''' Returns Me, so history code audits this row directly.
  ''' </summary>
  Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  Public Overridable Property RndvMt As RndvMt
  Public Overridable Property RndvCm As RndvCm

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
