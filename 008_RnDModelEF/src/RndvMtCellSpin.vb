Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

''' <summary>
''' Spin limits for a cell, with history written through RndvMtHs. Lower and upper limits are
''' strings paired with their type fields and authorization levels. Nothing in this class parses
''' them or checks that LOW_VAL lies below HIGH_VAL.
''' </summary>
<Attributes.HistoryTable(GetType(RndvMtHs))>
Public Class RndvMtCellSpin
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity

#Region "Entity Properties"

  ''' <summary>
  ''' Key order is MT, VERSION, CELL, so there is one spin row per cell per treatment version.
  ''' </summary>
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
  ''' Circolare relativa all'informazione
  ''' </summary>
  Public Property CIRCULAR As String

  ''' <summary>
  ''' Tipo di Incremento Codice Istallazione-Elemento
  ''' Si legga questo attributo come:
  ''' - Quanto incremento il valore dell'Attributo precedente per sapervi la nuova istanza dell'attributo?
  ''' - Ad ogni quanti oggetti della classe genitore si ripeta l'attributo da gestire?
  ''' </summary>
  Public Property INCR As Decimal


  ''' <summary>
  ''' Tipo del Valore Minimo del termine descritto
  ''' </summary>
  Public Property LOW_VAL_TP As String

  ''' <summary>
  ''' Stringa AU level
  ''' LEVELS OF AUTHORIZATION Document LiVello autorizzazione: Bloccante/Warning/Suggerimento
  ''' </summary>
  Public Property LOW_AU_LEVEL As String

  ''' <summary>
  ''' Valore minimo del termine
  ''' </summary>
  Public Property LOW_VAL As String

  ''' <summary>
  ''' Tipo Valore Massimo
  ''' </summary>
  Public Property HIGH_VAL_TP As String

  ''' <summary>
  ''' Stringa AU level
  ''' LEVELS OF AUTHORIZATION Document LiVello autorizzazione: Bloccante/Warning/Suggerimento
  ''' </summary>
  Public Property HIGH_AU_LEVEL As String

  ''' <summary>
  ''' Valore massimo del termine
  ''' </summary>
  Public Property HIGH_VAL As String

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
      ' that description is stored, later assignments, Nothing included, are silently dropped.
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
    ' New instances record history by default. It stays on unless a caller sets EnableHistory to
    ' False.
    Me.EnableHistory = True
  End Sub

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

#Region "IHasAudit implementation"

  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' Returns itself, because this entity carries its own audit fields.
      Return Me
    End Get
  End Property
#End Region
End Class
