' Holds one language's text for a RndvEnIcAu row, keyed by the parent's five key columns plus
' LANG_ID. Unlike the sibling language rows, it is auditable itself: the history attributes name
' its history table and details types, and AuditableEntity returns the row itself rather than its
' parent. LanguageId and LanguageValue are aliases over LANG_ID and VALUE, so generic language
' code and the column mapping share one value.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvEnIcHs))>
<HistoryDetails(GetType(RndvEnIcAuHsDetails))>
Public Class RndvEnIcAuLang
 Inherits BaseEntity
 Implements IHasAuditableEntity
 Implements ILanguageEntityHasValue
 Implements IAuditable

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
   Return RndvEnIcAu
  End Get
 End Property

 Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
  Get
   Return VALUE
  End Get
  Set(value As String)
   Me.VALUE = value
  End Set
 End Property

 <EntityKey(1)>
 Public Property EN As Decimal

 <EntityKey(2)>
 Public Property IC As Decimal

 <EntityKey(3)>
 Public Property ICNODE As Decimal

 <EntityKey(4)>
 Public Property AU As Decimal

 <EntityKey(5)>
 Public Property AUSEQ As Decimal

 <EntityKey(6)>
 Public Property LANG_ID As Decimal

 Public Property VALUE As String

 Private Property mWHAT As String
 ''' <summary>
 ''' Once WHAT holds the PerformRollback description, the marker sticks. A later assignment, such as
 ''' an update marker set by a save, is silently dropped, so the row keeps its rollback marking.
 ''' </summary>
 Public Property WHAT() As String Implements IAuditable.WHAT
  Get
   Return mWHAT
  End Get
  Set(ByVal value As String)
   'useful if some Rows must not be visible in the History
   If Not mWHAT = Global.RnD.Common.Enums.What.PerformRollback.GetDescription Then
    mWHAT = value
   End If
  End Set
 End Property

 Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
 Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
 Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

 ''' <summary>
 ''' History is recorded by default; a caller must set this to False to skip it for this row.
 ''' </summary>
 Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

 Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
  Get
   Return Me
  End Get
 End Property

 ''' <summary>
 ''' Overridable so an Entity Framework proxy can load the parent on demand; ParentEntity returns
 ''' this navigation.
 ''' </summary>
 Public Overridable Property RndvEnIcAu As RndvEnIcAu

 Public Overrides Function ToString() As String
  Return RnDConnection.GetStringFunction(Me)
 End Function
End Class
