' Holds one language-specific row for an RndvRScMe parent, keyed by nine Decimal parts, with a
' description and a string value. LanguageId and Value forward to LANG_ID and VALUE_S, so the
' interface names and the column names share one store. ParentEntity and AuditableEntity both
' return the RndvRScMe navigation property, so the parent is exposed as the auditable entity
' instead of this row.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRScMeLang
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
  Public Property LANG_ID As Decimal

  Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(value As Decimal)
      LANG_ID = value
    End Set
  End Property

  ''' <summary>
  ''' This property is declared after LANG_ID but numbered 9, so key numbers here do not follow
  ''' declaration order, and new key parts need a number that is not already in use.
  ''' </summary>
  <EntityKey(9)>
  Public Property REANALYSIS As Decimal

  Public Property DESCRIPTION As String

  Public Property VALUE_S As String
  Public Overridable Property RndvRScMe As RndvRScMe

  Public ReadOnly Property ParentEntity As RnD.Common.History.IAuditable Implements ILanguageEntity.ParentEntity
    Get
      Return RndvRScMe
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
