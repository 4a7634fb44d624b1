' Holds one language's text for a RndvSpIcAu row, keyed by SP, SP_VERSION, IC, ICNODE, AU and
' AUSEQ plus LANG_ID. The row has no audit state of its own. AuditableEntity forwards to the
' parent, so history for a text change is kept on the RndvSpIcAu row.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvSpIcAuLang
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
   Return RndvSpIcAu
  End Get
 End Property

 ''' <summary>
 ''' LanguageValue exposes the VALUE column under the interface's Value member; both names refer to
 ''' one field.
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
 Public Property SP As Decimal

 <EntityKey(2)>
 Public Property SP_VERSION As Decimal

 <EntityKey(3)>
 Public Property IC As Decimal

 <EntityKey(4)>
 Public Property ICNODE As Decimal

 <EntityKey(5)>
 Public Property AU As Decimal

 <EntityKey(6)>
 Public Property AUSEQ As Decimal

 <EntityKey(7)>
 Public Property LANG_ID As Decimal

 Public Property VALUE As String

 ''' <summary>
 ''' Overridable so Entity Framework can load the parent lazily; until it is loaded, ParentEntity
 ''' and AuditableEntity are Nothing.
 ''' </summary>
 Public Overridable Property RndvSpIcAu As RndvSpIcAu

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
