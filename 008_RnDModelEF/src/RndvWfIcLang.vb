' Holds the translated description and display title of a RndvWfIc row for one language. It only
' implements ILanguageEntity, so it exposes no single Value and no auditable entity of its own.
' Only ParentEntity links it to the parent.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWfIcLang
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
   Return RndvWfIc
  End Get
 End Property

 <EntityKey(1)>
 Public Property WF As Decimal

 <EntityKey(2)>
 Public Property IC As Decimal

 ''' <summary>
 ''' Plain data column without an EntityKey, so it is not part of the row's identity; the key runs
 ''' WF, IC, ICNODE, LANG_ID.
 ''' </summary>
 Public Property IC_SHORT_DESC As String

 <EntityKey(4)>
 Public Property ICNODE As Decimal

 <EntityKey(5)>
 Public Property LANG_ID As Decimal

 Public Property DESCRIPTION As String

 Public Property DSP_TITLE As String

 Public Overridable Property RndvWfIc As RndvWfIc

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
