' Holds one language's text for a RndvRqIiPpsgCell row, keyed by the cell's six key columns plus
' LANG_ID. It has no audit fields of its own. Changes are audited through the parent cell, which
' both ParentEntity and AuditableEntity return.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRqIiPpsgCellLang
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
   Return RndvRqIiPpsgCell
  End Get
 End Property

 ''' <summary>
 ''' Value is an alias of the VALUE_S column, so setting either name changes the same stored text.
 ''' </summary>
 Public Property Value As String Implements ILanguageEntityHasValue.Value
  Get
   Return VALUE_S
  End Get
  Set(value As String)
   VALUE_S = value
  End Set
 End Property

 ''' <summary>
 ''' Returns whatever the navigation property holds, which is Nothing until the parent cell is
 ''' attached or loaded.
 ''' </summary>
 Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
  Get
   Return ParentEntity
  End Get
 End Property

 <EntityKey(1)>
 Public Property RQ As Decimal

 <EntityKey(2)>
 Public Property IC As Decimal

 <EntityKey(3)>
 Public Property ICNODE As Decimal

 <EntityKey(4)>
 Public Property IINODE As Decimal

 <EntityKey(5)>
 Public Property PR_SEQ As Decimal

 <EntityKey(6)>
 Public Property LY_SEQ As Decimal

 <EntityKey(7)>
 Public Property LANG_ID As Decimal

 Public Property VALUE_S As String

 ''' <summary>
 ''' Overridable so an Entity Framework proxy can load the parent cell lazily.
 ''' </summary>
 Public Overridable Property RndvRqIiPpsgCell As RndvRqIiPpsgCell

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
