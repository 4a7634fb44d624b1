' Holds the per-language description of a RndvWf row, keyed by WF and LANG_ID, and links back to
' the parent through ParentEntity.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWfLang
 Inherits BaseEntity
 Implements ILanguageEntity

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
   Return RndvWf
  End Get
 End Property

 <EntityKey(1)>
 Public Property WF As Decimal

 <EntityKey(2)>
 Public Property LANG_ID As Decimal

 Public Property WF_TP_SHORT_DESC As String

 Public Property DESCRIPTION As String

 ''' <summary>
 ''' Overridable so Entity Framework can load the parent lazily.
 ''' </summary>
 Public Overridable Property RndvWf As RndvWf

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
