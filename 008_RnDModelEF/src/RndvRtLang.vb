' Holds a language-specific description row for an RndvRt at a given VERSION, keyed by RT, VERSION
' and LANG_ID. Unlike the sibling language rows, it is auditable itself: it implements IAuditable,
' AuditableEntity returns Me, and the class attributes name RndvRtHs and RndvRtHsDetails as its
' history types. ParentEntity still points at the RndvRt navigation property for language-entity
' consumers. WHAT is guarded so that an add-new-version marker, once set, survives later
' assignments.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History

<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtHsDetails))>
Public Class RndvRtLang
  Inherits BaseEntity
  Implements ILanguageEntity, RnD.Common.IEntity, RnD.Common.History.IAuditable, IHasAuditableEntity

  <EntityKey(1)>
  Public Property RT As Decimal

  <EntityKey(2)>
  Public Property VERSION As Decimal

  <EntityKey(3)>
  Public Property LANG_ID As Decimal

  Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
    Get
      Return LANG_ID
    End Get
    Set(value As Decimal)
      LANG_ID = value
    End Set
  End Property

  Public Property SHORT_DESC As String
  Public Property DESCRIPTION As String

  Private Property mWHAT As String

  Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once mWHAT equals the AddNewEntityVersion description, every later assignment is ignored;
      ' any other current value is simply replaced.
      If mWHAT <> RnD.Common.Enums.What.AddNewEntityVersion.GetDescription Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
  ''' <summary>
  ''' History is on by default for each new instance.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory


  Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

  Public Overridable Property RndvRt As RndvRt

  Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
    Get
      Return RndvRt
    End Get
  End Property

End Class
