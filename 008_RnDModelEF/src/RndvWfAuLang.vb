' Holds one language's text for a RndvWfAu row, keyed by WF, AU and AUSEQ plus LANG_ID. Its audit
' trail is the parent's: AuditableEntity returns the same RndvWfAu that ParentEntity does.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWfAuLang
 Inherits BaseEntity
 Implements IHasAuditableEntity
 Implements ILanguageEntityHasValue

 Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
  Get
   Return LANG_ID
  End Get
  Set(value As Decimal)
   LANG_ID = value
  End Set
 End Property

 Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
  Get
   Return RndvWfAu
  End Get
 End Property

 ''' <summary>
 ''' LanguageValue maps the interface's Value onto the VALUE column.
 ''' </summary>
 Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
  Get
   Return VALUE
  End Get
  Set(value As String)
   Me.VALUE = value
  End Set
 End Property

 Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
  Get
   Return ParentEntity
  End Get
 End Property

 <EntityKey(1)>
 Public Property WF As Decimal

 <EntityKey(2)>
 Public Property AU As Decimal

 <EntityKey(3)>
 Public Property AUSEQ As Decimal

 <EntityKey(4)>
 Public Property LANG_ID As Decimal

 Public Property VALUE As String

 ''' <summary>
 ''' Overridable so Entity Framework can lazy-load it; ParentEntity is Nothing while it is unloaded.
 ''' </summary>
 Public Overridable Property RndvWfAu As RndvWfAu

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
