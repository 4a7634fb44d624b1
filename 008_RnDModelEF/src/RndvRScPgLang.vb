' Holds one language-specific row for an RndvRScPg parent, keyed by five Decimal parts, with a
' description and a string value. LanguageId and Value have no storage of their own and only
' forward to LANG_ID and VALUE_S. AuditableEntity and ParentEntity both return the RndvRScPg
' navigation property, so this row exposes its parent, not itself, as the auditable entity.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRScPgLang
  Inherits BaseEntity
  Implements ILanguageEntityHasValue, IHasAuditableEntity, RnD.Common.IEntity

  <EntityKey(1)>
  Public Property SC As Decimal

  <EntityKey(2)>
  Public Property PG As Decimal

  <EntityKey(3)>
  Public Property PGNODE As Decimal

  <EntityKey(4)>
  Public Property REANALYSIS As Decimal

  <EntityKey(5)>
  Public Property LANG_ID As Decimal

  Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(value As Decimal)
      ' Setting LanguageId changes LANG_ID, the fifth key part, so it changes which row this
      ' object identifies.
      LANG_ID = value
    End Set
  End Property

  Public Property DESCRIPTION As String

  Public Property VALUE_S As String
  Public Overridable Property RndvRScPg As RndvRScPg

  Public ReadOnly Property ParentEntity As RnD.Common.History.IAuditable Implements ILanguageEntity.ParentEntity
    Get
      Return RndvRScPg
    End Get
  End Property

  Public Property Value As String Implements ILanguageEntityHasValue.Value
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
