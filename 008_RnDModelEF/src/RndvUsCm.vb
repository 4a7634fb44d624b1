Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Edits to this link are audited into RndvUsHs. The constructor switches history on, so callers
''' must clear EnableHistory to skip it.
''' </summary>
<HistoryTable(GetType(RndvUsHs))>
Public Class RndvUsCm
  Inherits BaseEntity
  Implements IEntity, IAuditable, IHasAuditableEntity

  Public Sub New()
    EnableHistory = True
  End Sub

  ''' <summary>
  ''' Key order is US then CM.
  ''' </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  <EntityKey(2)>
  Public Property CM As Decimal

  Private Property mWHAT As String

  ''' <summary> Type of data edit. </summary>
  ''' <value> The type of data edit. </value>
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set
      ' Once WHAT holds the DataIdChanged description, every later assignment is ignored, so
      ' that marker survives further edits to the same instance.
      If mWHAT <> Common.Enums.What.DataIdChanged.GetDescription() Then
        mWHAT = Value
      End If
    End Set
  End Property

  ''' <summary> Description of type of data edit. </summary>
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

  ''' <summary> Transaction ID. </summary>
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

  ''' <summary> Consecutive ID of the activity under a specific transaction. </summary>
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  ''' <summary> True to enable, false to disable the history. </summary>
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

  ''' <summary> Gets the auditable entity. </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  Public Overridable Property RndvUs As RndvUs

  Public Overridable Property RndvCm As RndvCm

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
