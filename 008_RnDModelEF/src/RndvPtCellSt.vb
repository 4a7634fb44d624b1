' Models one sample-type entry inside a cell, keyed by the cell position plus ST and ST_VERSION.
' Its audit history goes to the RndvPtHs table. Three yes/no/unset flags are stored as strings and
' exposed as ThreeState values; each typed property reads and writes through its string twin. The
' entity reports itself as its own auditable entity and owns a collection of attribute rows.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

''' <summary>
''' Change history for this entity is written to RndvPtHs, not to a table of its own.
''' </summary>
<HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtCellSt
  Inherits BaseEntity
  Implements Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IEntityWithAttributes
  ''' <summary>
  ''' These backing fields hold the stored string form of the ThreeState flags; the typed properties
  ''' below only convert to and from them.
  ''' </summary>
  Private _ADD_STPP_STR As String
  Private _ADD_STIP_STR As String
  Private _INHERIT_AU_STR As String
  <EntityKey(1)> Public Property PT As Decimal
  <EntityKey(2)> Public Property VERSION As Decimal
  <EntityKey(3)> Public Property PTROW As Decimal
  <EntityKey(4)> Public Property PTCOLUMN As Decimal
  <EntityKey(5)> Public Property SEQ As Decimal
  <EntityKey(6)> Public Property ST As Decimal
  <EntityKey(7)> Public Property ST_VERSION As Decimal
  Public Property NR_PLANNED_SC As Decimal?
  Public Property SC_LC As Decimal?
  Public Property SC_LC_VERSION As Decimal?
  Public Property SC_UC As String
  ''' <summary>
  ''' The string form is kept for storage only: its setter is protected, so callers change the value
  ''' through ADD_STPP.
  ''' </summary>
  <Obsolete()> Public Property ADD_STPP_STR As String
    Get
      Return _ADD_STPP_STR
    End Get
    Protected Set(value As String)
      _ADD_STPP_STR = value
    End Set
  End Property
  ''' <summary>
  ''' Reading parses the stored string with ConvertThreeState, and writing stores the enum's
  ''' description text. A round trip therefore depends on the two mappings agreeing.
  ''' </summary>
  Public Property ADD_STPP As ThreeState
    Get
      Return EdmFunctions.ConvertThreeState(ADD_STPP_STR)
    End Get
    Set(value As ThreeState)
      ADD_STPP_STR = value.GetDescription
    End Set
  End Property
  <Obsolete()> Public Property ADD_STIP_STR As String
    Get
      Return _ADD_STIP_STR
    End Get
    Protected Set(value As String)
      _ADD_STIP_STR = value
    End Set
  End Property
  Public Property ADD_STIP As ThreeState
    Get
      Return EdmFunctions.ConvertThreeState(ADD_STIP_STR)
    End Get
    Set(value As ThreeState)
      ADD_STIP_STR = value.GetDescription
    End Set
  End Property
  Public Property NR_SC_MAX As Decimal?
  <Obsolete()> Public Property INHERIT_AU_STR As String
    Get
      Return _INHERIT_AU_STR
    End Get
    Protected Set(value As String)
      _INHERIT_AU_STR = value
    End Set
  End Property
  ''' <summary>
  ''' Implements the interface's INHERIT_AU, so code written against IEntityWithAttributes sees the
  ''' converted ThreeState, not the raw string.
  ''' </summary>
  Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
    Get
      Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
    End Get
    Set(value As ThreeState)
      INHERIT_AU_STR = value.GetDescription
    End Set
  End Property

  Private Property mWHAT As String
  ''' <summary>
  ''' Once WHAT holds the ST description, any later assignment is silently ignored. For example,
  ''' setting ST and then another value leaves ST in place.
  ''' </summary>
  Public Property WHAT As String Implements Common.History.IAuditable.WHAT
    Get
      Return Me.mWHAT
    End Get
    Set(value As String)
      If Not Me.mWHAT = Common.Enums.What.ST.GetDescription Then Me.mWHAT = value
    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  ''' <summary>
  ''' History recording is on by default for every new instance.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
  ''' <summary>
  ''' Returns the entity itself, so audit code that asks for an auditable entity gets this row.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property
  Public Overridable Property RndvPtCellStAu As ICollection(Of RndvPtCellStAu)
  ''' <summary>
  ''' Starting with an empty HashSet means a newly built entity can have attribute rows added
  ''' without a null check.
  ''' </summary>
  Public Sub New()
    Me.RndvPtCellStAu = New HashSet(Of RndvPtCellStAu)
  End Sub
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
