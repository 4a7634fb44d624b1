' Entity classes for a specification row, an access-right row and two history-detail row types.
' The two auditable classes turn history on in their constructors, return themselves as their own
' auditable entity and carry WHAT, TR_SEQ and EV_SEQ values. Detail rows carry TR_SEQ and EV_SEQ
' too, plus a property name with its old and new string values. The HistoryTable and
' HistoryDetails attributes tie each auditable class to the types that hold its history, and
' EntityKey numbers set the order of the key columns.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' History for this row goes to RndvPpHs, and its per-property changes go to RndvPpSpcHsDetails.
''' </summary>
<HistoryTable(GetType(RndvPpHs))>
<HistoryDetails(GetType(RndvPpSpcHsDetails))>
Public Class RndvPpSpc
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements IConfigurationalEntityWithContext

  Public Sub New()
    ' History is on for every new instance, so code that must skip auditing has to clear
    ' EnableHistory after construction.
    EnableHistory = True
  End Sub
  ''' <summary>
  ''' Key ordinals here are 1, 2, 9 and 11. They are not contiguous, and the context fields in
  ''' between are not keys on this class.
  ''' </summary>
  <EntityKey(1)>
  Public Property PP As Decimal

  <EntityKey(2)>
  Public Property VERSION As Decimal
  Public Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT
  Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
  Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
  Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
  Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
  Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

  <EntityKey(9)>
  Public Property PR As Decimal
  Public Property PR_VERSION As Decimal

  <EntityKey(11)>
  Public Property SEQ As Decimal
  ''' <summary>
  ''' The nullable limits let a bound stay unset; the relative deviations are stored as strings
  ''' rather than numbers.
  ''' </summary>
  Public Property LOW_LIMIT As Double?
  Public Property HIGH_LIMIT As Double?
  Public Property LOW_SPEC As Double?
  Public Property HIGH_SPEC As Double?
  Public Property LOW_DEV As Double?
  Public Property REL_LOW_DEV As String
  Public Property TARGET As Double?
  Public Property HIGH_DEV As Double?
  Public Property REL_HIGH_DEV As String

  Private Property mWHAT As String

  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once WHAT holds the description of PP_ADDPARAMETERSPECIFICATION, later assignments are
      ' ignored. For example, setting that value and then "X" leaves WHAT unchanged.
      If mWHAT <> RnD.Common.Enums.What.PP_ADDPARAMETERSPECIFICATION.GetDescription Then mWHAT = value
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  ''' <summary>
  ''' The entity serves as its own audit record, so audit code reads WHAT and the sequences directly
  ''' from this row.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property
  Public Overrides Function ToString() As String
    ' Text output is delegated to RnDConnection.GetStringFunction, which every class here shares.
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

''' <summary>
''' Keys 1 to 10 cover the specification identity, and the five context keys are keys here (3 to 8).
''' SEQ takes ordinal 10 rather than 11.
''' </summary>
Public Class RndvPpSpcHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

  <EntityKey(1)>
  Public Property PP As Decimal

  <EntityKey(2)>
  Public Property VERSION As Decimal
  <EntityKey(3)>
  Public Property CONTEXT As Decimal
  <EntityKey(4)>
  Public Property CONTEXT_KEY1 As String
  <EntityKey(5)>
  Public Property CONTEXT_KEY2 As String
  <EntityKey(6)>
  Public Property CONTEXT_KEY3 As String
  <EntityKey(7)>
  Public Property CONTEXT_KEY4 As String
  <EntityKey(8)>
  Public Property CONTEXT_KEY5 As String
  <EntityKey(9)>
  Public Property PR As Decimal
  <EntityKey(10)>
  Public Property SEQ As Decimal
  Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

''' <summary>
''' History goes to RndvPrHs; unlike RndvPpSpc, no HistoryDetails type is attached.
''' </summary>
<HistoryTable(GetType(RndvPrHs))>
Public Class RndvPrAc
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements IAccessRightEntity

  Private _AR_STR As String

  Public Sub New()
    EnableHistory = True
  End Sub
  <EntityKey(1)>
  Public Property PR As Decimal

  <EntityKey(2)>
  Public Property VERSION As Decimal
  Public Property UP As Decimal Implements IAccessRightEntity.UP
  Public Property US As Decimal Implements IAccessRightEntity.US

  ''' <summary>
  ''' The setter is Protected, so outside code changes the stored string only through AccessRight.
  ''' </summary>
  <Obsolete>
  Public Property AR_STR As String
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property

  Public Property AccessRight As RnD.Common.Enums.AccessRight Implements IAccessRightEntity.AccessRight
    Get
      ' The stored string is converted back to the enum on each read, so a round trip depends on
      ' ConvertAccessRight mapping each description back to its value.
      Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As RnD.Common.Enums.AccessRight)
      ' The enum's description text is what gets stored, not its numeric value.
      AR_STR = value.GetDescription
    End Set
  End Property

  Private Property mWHAT As String

  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Same sticky rule as RndvPpSpc.WHAT, and it checks the same PP_ADDPARAMETERSPECIFICATION
      ' description.
      If mWHAT <> RnD.Common.Enums.What.PP_ADDPARAMETERSPECIFICATION.GetDescription Then mWHAT = value
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

''' <summary>
''' One row per changed property, identified by PR, VERSION, AU and AUSEQ together with the
''' transaction and event sequences.
''' </summary>
Public Class RndvPrAuHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

  <EntityKey(1)>
  Public Property PR As Decimal

  <EntityKey(2)>
  Public Property VERSION As Decimal
  <EntityKey(3)>
  Public Property AU As Decimal
  <EntityKey(4)>
  Public Property AUSEQ As Decimal
  Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
