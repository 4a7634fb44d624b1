' Holds one language-specific row for an RndvRScMeCell parent, keyed by ten Decimal parts from SC
' to LANG_ID, with a display title and a string value. LanguageId and Value are interface views
' over LANG_ID and VALUE_S with no storage of their own, so either name reads and writes the same
' data. This row does not audit itself: ParentEntity and AuditableEntity both lead to the
' RndvRScMeCell navigation property, so the parent is what gets exposed as auditable.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRScMeCellLang
  Inherits BaseEntity
  Implements ILanguageEntityHasValue, IHasAuditableEntity, RnD.Common.IEntity

  <EntityKey(1)>
  Public Property SC As Decimal

  <EntityKey(2)>
  Public Property PG As Decimal

  <EntityKey(3)>
  Public Property PGNODE As Decimal

  <EntityKey(4)>
  Public Property PA As Decimal

  <EntityKey(5)>
  Public Property PANODE As Decimal

  <EntityKey(6)>
  Public Property [ME] As Decimal

  <EntityKey(7)>
  Public Property MENODE As Decimal

  <EntityKey(8)>
  Public Property REANALYSIS As Decimal

  <EntityKey(9)>
  Public Property CELL As Decimal

  <EntityKey(10)>
  Public Property LANG_ID As Decimal

  Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(value As Decimal)
      LANG_ID = value
    End Set
  End Property

  Public Property DSP_TITLE As String

  Public Property VALUE_S As String

  Public Overridable Property RndvRScMeCell As RndvRScMeCell

  Public ReadOnly Property ParentEntity As RnD.Common.History.IAuditable Implements ILanguageEntity.ParentEntity
    Get
      ' Returns Nothing while the navigation property has not been set or loaded.
      Return RndvRScMeCell
    End Get
  End Property

  Public Property Value As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
    Get
      Return VALUE_S
    End Get
    Set(value As String)
      VALUE_S = value
    End Set
  End Property

  Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return ParentEntity
    End Get
  End Property
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
