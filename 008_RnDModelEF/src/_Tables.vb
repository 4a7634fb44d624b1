' Defines three entities. Two are history-detail rows; each holds one changed property with its
' old and new values, tied to TR_SEQ and EV_SEQ and keyed by ordered EntityKey properties. The
' third, RndvPpSpa, is an auditable configuration row with context keys, limits, specs and a
' target. Its attributes name RndvPpHs as its history table and RndvPpSpaHsDetails as its history
' details. Every class builds its ToString text through GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums

Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' Detail row keyed by twelve ordered properties. It matches RndvPpPrHsDetails except for the extra
''' AU and AUSEQ key parts.
''' </summary>
Public Class RndvPpPrAuHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements Common.History.IExtendedAuditEntity

  <EntityKey(1)> Public Property PP As Decimal
  <EntityKey(2)> Public Property [VERSION] As Decimal
  <EntityKey(3)> Public Property CONTEXT As Decimal
  <EntityKey(4)> Public Property CONTEXT_KEY1 As String
  <EntityKey(5)> Public Property CONTEXT_KEY2 As String
  <EntityKey(6)> Public Property CONTEXT_KEY3 As String
  <EntityKey(7)> Public Property CONTEXT_KEY4 As String
  <EntityKey(8)> Public Property CONTEXT_KEY5 As String
  <EntityKey(9)> Public Property PR As Decimal
  <EntityKey(10)> Public Property SEQ As Decimal
  ''' <summary>
  ''' AU and AUSEQ take key positions 11 and 12, after PR and SEQ.
  ''' </summary>
  <EntityKey(11)> Public Property AU As Decimal
  <EntityKey(12)> Public Property AUSEQ As Decimal

  ''' <summary>
  ''' These audit fields carry no EntityKey, so they stay outside the key order above. They
  ''' implement IExtendedAuditEntity, so code working through that interface can read the change.
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return GetStringFunction(Me)
  End Function
End Class

''' <summary>
''' Same layout as RndvPpPrAuHsDetails, but the key ends at SEQ, position 10.
''' </summary>
Public Class RndvPpPrHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements Common.History.IExtendedAuditEntity

  <EntityKey(1)> Public Property PP As Decimal
  <EntityKey(2)> Public Property [VERSION] As Decimal
  <EntityKey(3)> Public Property CONTEXT As Decimal
  <EntityKey(4)> Public Property CONTEXT_KEY1 As String
  <EntityKey(5)> Public Property CONTEXT_KEY2 As String
  <EntityKey(6)> Public Property CONTEXT_KEY3 As String
  <EntityKey(7)> Public Property CONTEXT_KEY4 As String
  <EntityKey(8)> Public Property CONTEXT_KEY5 As String
  <EntityKey(9)> Public Property PR As Decimal
  <EntityKey(10)> Public Property SEQ As Decimal

  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return GetStringFunction(Me)
  End Function
End Class

<HistoryTable(GetType(RndvPpHs))>
<HistoryDetails(GetType(RndvPpSpaHsDetails))>
Public Class RndvPpSpa
  Inherits BaseEntity
  Implements IEntity
  Implements Common.History.IAuditable
  Implements RnD.Common.Interfaces.IHasAuditableEntity
  Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext

  ''' <summary>
  ''' Only PP, VERSION, PR and SEQ are keys here, with ordinals 1, 2, 9 and 11. The context
  ''' properties and PR_VERSION are plain columns.
  ''' </summary>
  <EntityKey(1)> Public Property PP As Decimal
  <EntityKey(2)> Public Property [VERSION] As Decimal
  ''' <summary>
  ''' The context properties have no EntityKey. They are exposed through
  ''' IConfigurationalEntityWithContext instead.
  ''' </summary>
  Public Property CONTEXT As Decimal Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT
  Public Property CONTEXT_KEY1 As String Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY1
  Public Property CONTEXT_KEY2 As String Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY2
  Public Property CONTEXT_KEY3 As String Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY3
  Public Property CONTEXT_KEY4 As String Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY4
  Public Property CONTEXT_KEY5 As String Implements RnD.Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY5
  <EntityKey(9)> Public Property PR As Decimal
  Public Property PR_VERSION As Decimal
  <EntityKey(11)> Public Property SEQ As Decimal
  ''' <summary>
  ''' Nothing in these nullable limits means no value was given. REL_LOW_DEV and REL_HIGH_DEV are
  ''' held as strings, not numbers.
  ''' </summary>
  Public Property LOW_LIMIT As Nullable(Of Double)
  Public Property HIGH_LIMIT As Nullable(Of Double)
  Public Property LOW_SPEC As Nullable(Of Double)
  Public Property HIGH_SPEC As Nullable(Of Double)
  Public Property LOW_DEV As Nullable(Of Double)
  Public Property REL_LOW_DEV As String
  Public Property TARGET As Nullable(Of Double)
  Public Property HIGH_DEV As Nullable(Of Double)
  Public Property REL_HIGH_DEV As String

  ''' <summary>
  ''' Backing store for WHAT, read and guarded by its accessors.
  ''' </summary>
  Private Property mWHAT As String
  Public Property WHAT As String Implements Common.History.IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once mWHAT holds the description of What.GRP, later assignments are dropped. For example,
      ' after WHAT is set to that description, setting WHAT to any other text leaves it unchanged.
      If Not mWHAT = GetDescription(Common.Enums.What.GRP) Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
  ''' <summary>
  ''' History is on by default. A caller must set this to False to turn it off for one instance.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory

  ''' <summary>
  ''' The class implements IAuditable itself, so it returns its own instance as the auditable
  ''' entity.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' Text comes from the shared GetStringFunction, as in the two detail classes.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return GetStringFunction(Me)
  End Function
End Class
