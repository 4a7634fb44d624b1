Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

''' <summary>
''' Changes are recorded through the RndvMtHs history table.
''' </summary>
<Attributes.HistoryTable(GetType(RndvMtHs))>
Public Class RndvMtCellEqTp
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity

#Region "Entity Properties"

  <Attributes.EntityKey(1)>
  Public Property MT As Decimal
  <Attributes.EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Id della cella sociale
  ''' </summary>
  <Attributes.EntityKey(3)>
  Public Property CELL As Decimal

  ''' <summary>
  ''' Numeric identifier of element
  ''' </summary>
  <Attributes.EntityKey(4)>
  Public Property SEQ As Decimal

  ''' <summary>
  ''' Element type
  ''' </summary>
  <Attributes.EntityKey(5)>
  Public Property EQ_TP As Decimal

  ''' <summary>
  ''' Backing store for WHAT. Within this class it is written only by the setter below.
  ''' </summary>
  Private Property mWHAT As String
  ''' <summary>
  ''' Elemento
  ''' </summary>
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get

    Set(value As String)
      ''' Natche inserisco un valore diverso da questo, il valore precedente ha effetto
      If mWHAT = Common.Enums.What.SELECT.GetDescription Then Exit Property
      ' Reached only while the stored value differs from the description of What.SELECT. Once
      ' that description is stored, every later assignment, Nothing included, is dropped without
      ' error, so the value stays fixed for the life of the object.
      mWHAT = value
    End Set
  End Property

  ''' <summary>
  ''' Descrizione (denormalizzato)
  ''' </summary>
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  ''' <summary>
  ''' Contiee i dati relativi alla storificazione
  ''' Vedere RndvMtHs => dettagli registrazioni ed RndvMtCellHsDetails (dettagli campi)
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  ''' <summary>
  ''' Id della versione
  ''' Utilizzato per raggruppare gli eventi nella cronologia
  ''' </summary>
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

#End Region

  Public Sub New()
    ' New instances start with history enabled. It is off only if a caller sets EnableHistory to
    ' False.
    Me.EnableHistory = True
  End Sub

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

#Region "IHasAudit implementation"

  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' The entity is its own audit source, since it implements IAuditable directly.
      Return Me
    End Get
  End Property
#End Region
End Class
