' Holds one language's value and display title for a RndvWfIi row, keyed by WF, IC, ICNODE, II,
' IINODE and LANG_ID. Value aliases the IIVALUE column. Auditing goes through the parent RndvWfIi,
' which AuditableEntity returns.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWfIiLang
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

 Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntityHasValue.ParentEntity
  Get
   Return RndvWfIi
  End Get
 End Property

 ''' <summary>
 ''' Generic language code reads and writes IIVALUE through this property; DSP_TITLE is not covered
 ''' by it.
 ''' </summary>
 Public Property Value As String Implements ILanguageEntityHasValue.Value
  Get
   Return IIVALUE
  End Get
  Set(value As String)
   IIVALUE = value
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
 Public Property IC As Decimal

 <EntityKey(3)>
 Public Property ICNODE As Decimal

 <EntityKey(4)>
 Public Property II As Decimal

 ''' <summary>
 ''' Carried as data only; it has no EntityKey, so rows are told apart without it.
 ''' </summary>
 Public Property II_SHORT_DESC As String

 <EntityKey(6)>
 Public Property IINODE As Decimal

 <EntityKey(7)>
 Public Property LANG_ID As Decimal

 Public Property IIVALUE As String

 Public Property DSP_TITLE As String

 ''' <summary>
 ''' Overridable so Entity Framework can lazy-load the parent; ParentEntity and AuditableEntity both
 ''' read it.
 ''' </summary>
 Public Overridable Property RndvWfIi As RndvWfIi

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
