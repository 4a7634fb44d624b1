' Declares Entity Framework entity classes whose composite keys are decimal columns, with each
' column's key position set by its EntityKey attribute. RndvPlIiDc ties a five-part
' PL/IC/ICNODE/II/IINODE key to a DC and DC_VERSION through IDocumentEntity, and navigates to
' RndvDc and RndvPlIi. The HsDetails classes implement IExtendedAuditEntity, so each row records
' one PROPERTY with its OLD_VALUE and NEW_VALUE under a TR_SEQ and EV_SEQ pair. RndvPltAc is
' auditable and carries access rights, and its HistoryTable attribute names RndvPltHs as its
' history table. RndvPltHs holds the standard audit fields (WHO, WHAT, WHY, LOGDATE, DETAILS) for
' the same PT and VERSION key.
Option Strict On
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' DC and DC_VERSION sit outside the five-column key, so each key combination maps to exactly one
''' document and version.
''' </summary>
Public Class RndvPlIiDc
  Inherits BaseEntity
  Implements RnD.Common.IEntity
  Implements IDocumentEntity

  <EntityKey(1)> Public Property PL() As Decimal
  <EntityKey(2)> Public Property IC() As Decimal
  <EntityKey(3)> Public Property ICNODE() As Decimal
  <EntityKey(4)> Public Property II() As Decimal
  <EntityKey(5)> Public Property IINODE() As Decimal
  Public Property DC() As Decimal Implements IDocumentEntity.DC
  Public Property DC_VERSION() As Decimal Implements IDocumentEntity.DC_VERSION

  ''' <summary>
  ''' These navigations are Overridable so Entity Framework proxies can override them to lazy-load
  ''' the related RndvDc and RndvPlIi rows.
  ''' </summary>
  Public Overridable Property RndvDc() As RndvDc
  Public Overridable Property RndvPlIi() As RndvPlIi

  ''' <summary>
  ''' The text form comes from the shared RnDConnection helper, so every class here formats the same
  ''' way.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' This is an analytic class created for history except any entity
''' </summary>
Public Class RndvPlIiHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

  ''' <summary>
  ''' These five key columns repeat RndvPlIiDc's key in the same order. Each detail row therefore
  ''' lines up with one PL/IC/ICNODE/II/IINODE combination.
  ''' </summary>
  <EntityKey(1)> Public Property PL() As Decimal
  <EntityKey(2)> Public Property IC() As Decimal
  <EntityKey(3)> Public Property ICNODE() As Decimal
  <EntityKey(4)> Public Property II() As Decimal
  <EntityKey(5)> Public Property IINODE() As Decimal

  Public Property TR_SEQ() As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ() As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY]() As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE() As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE() As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class


''' <summary>
''' This is an analytic class created for history except any entity
''' </summary>
Public Class RndvPlIiSpreadSheetCellHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

  <EntityKey(1)> Public Property PL() As Decimal
  <EntityKey(2)> Public Property IC() As Decimal
  <EntityKey(3)> Public Property ICNODE() As Decimal
  <EntityKey(4)> Public Property II() As Decimal
  <EntityKey(5)> Public Property IINODE() As Decimal
  ''' <summary>
  ''' SS_ID, WS_ID, ROW_ID and ID extend the five-column key at positions 6 to 9. A cell change row
  ''' is therefore identified by nine columns, and the first five match RndvPlIiHsDetails.
  ''' </summary>
  <EntityKey(6)> Public Property SS_ID() As Decimal
  <EntityKey(7)> Public Property WS_ID() As Decimal
  <EntityKey(8)> Public Property ROW_ID() As Decimal
  <EntityKey(9)> Public Property ID() As Decimal

  Public Property TR_SEQ() As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ() As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY]() As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE() As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE() As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class




''' <summary>
''' HistoryTable links this entity to RndvPltHs, and both classes are keyed by PT and VERSION.
''' </summary>
<HistoryTable(GetType(RndvPltHs))>
Public Class RndvPltAc
  Inherits BaseEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements IAccessRightEntity

  Private _AR_STR As String
  Private _mWHAT As String

  <EntityKey(1)> Public Property PT() As Decimal
  <EntityKey(2)> Public Property VERSION() As Decimal
  Public Property UP() As Decimal Implements IAccessRightEntity.UP
  Public Property US() As Decimal Implements IAccessRightEntity.US

  ''' <summary>
  ''' This holds the raw stored access-right text. Outside code can read it, but only this class or
  ''' subclasses can set it, which here happens through AccessRight.
  ''' </summary>
  <Obsolete> Public Property AR_STR() As String
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property
  ''' <summary>
  ''' The getter converts AR_STR with ConvertAccessRight on every read. The setter stores the enum's
  ''' GetDescription text. A round trip therefore relies on those two functions using the same
  ''' strings.
  ''' </summary>
  Public Property AccessRight() As AccessRight Implements IAccessRightEntity.AccessRight
    Get
      Return RnD.Model.EF.Enums.EDMFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(ByVal value As AccessRight)
      AR_STR = value.GetDescription
    End Set
  End Property
  Private Property mWHAT() As String
    Get
      Return _mWHAT
    End Get
    Set(value As String)
      _mWHAT = value
    End Set
  End Property
  ''' <summary>
  ''' The setter ignores a new value once the stored value equals the NOT_DEFINED description, and
  ''' any other stored value lets the assignment through. Shadows hides a same-named base member, so
  ''' code holding a BaseEntity reference reaches the base member instead.
  ''' </summary>
  Public Shadows Property WHAT() As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      If mWHAT <> RnD.Common.Enums.What.NOT_DEFINED.GetDescription Then
        mWHAT = value
      End If
    End Set
  End Property
  Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION

  ''' <summary>
  ''' Shadows works the same way here: these values are reached through RndvPltAc or IAuditable, not
  ''' through a BaseEntity reference.
  ''' </summary>
  Public Shadows Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
  Public Shadows Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
  ''' <summary>
  ''' Every new instance starts with EnableHistory set to True until it is changed.
  ''' </summary>
  Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory
  ''' <summary>
  ''' This returns the entity itself, so IHasAuditableEntity consumers audit this same object.
  ''' </summary>
  ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  Public Overridable Property RndvPlt() As RndvPlt

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' This is an analytic class created for history except any entity
''' </summary>
Public Class RndvPltAuHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

  ''' <summary>
  ''' AU and AUSEQ extend the PT and VERSION key, so each change detail belongs to one AU and AUSEQ
  ''' pair under a template version.
  ''' </summary>
  <EntityKey(1)> Public Property PT() As Decimal
  <EntityKey(2)> Public Property VERSION() As Decimal
  <EntityKey(3)> Public Property AU() As Decimal
  <EntityKey(4)> Public Property AUSEQ() As Decimal

  Public Property TR_SEQ() As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ() As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY]() As String Implements Common.History.IExtendedAuditEntity.PROPERTY
  Public Property OLD_VALUE() As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE() As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

''' <summary>
''' WHO is a decimal identifier and WHO_DESCRIPTION holds its text. LANG_ID is nullable, so a
''' history row may have no language.
''' </summary>
Public Class RndvPltHs
  Inherits BaseEntity
  Implements IEntity
  Implements IStandardAuditEntity

  <EntityKey(1)> Public Property PT() As Decimal
  <EntityKey(2)> Public Property VERSION() As Decimal
  Public Property WHO() As Decimal Implements Common.History.IStandardAuditEntity.WHO
  Public Property WHO_DESCRIPTION() As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
  Public Property WHAT() As String Implements Common.History.IStandardAuditEntity.WHAT
  Public Property WHAT_DESCRIPTION() As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
  Public Property LOGDATE() As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
  Public Property WHY() As String Implements Common.History.IStandardAuditEntity.WHY
  Public Property TR_SEQ() As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ
  Public Property EV_SEQ() As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ
  Public Property DETAILS() As String Implements Common.History.IStandardAuditEntity.DETAILS
  Public Property LANG_ID() As Decimal? Implements Common.History.IStandardAuditEntity.LANG_ID

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
