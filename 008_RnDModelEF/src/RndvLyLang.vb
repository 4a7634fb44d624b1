' Holds one language's SHORT_DESC for an RndvLy row, keyed by LY, VERSION and LANG_ID. It is
' auditable itself and returns Me from AuditableEntity, and its attributes name RndvLyHs and
' RndvLyHsDetails as its history types. ParentEntity returns the RndvLy navigation without a cast.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums

<HistoryTable(GetType(RndvLyHs)),
  HistoryDetails(GetType(RndvLyHsDetails))>
Partial Public Class RndvLyLang
    Inherits BaseEntity
    Implements ILanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Public Property LanguageId() As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvLy
        End Get
    End Property

    ''' <summary>
    ''' The key order is LY, then VERSION, then LANG_ID, as numbered by EntityKey.
    ''' </summary>
    <EntityKey(1)>
    Public Property LY() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    <EntityKey(3)>
    Public Property LANG_ID() As Decimal
    Public Property SHORT_DESC() As String

    Private Property mWHAT() As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After mWHAT holds the description of What._Do, this setter stops accepting new
            ' values; until then each assignment replaces it.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What._Do) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The IAuditable handed out is this row, with its own WHAT, TR_SEQ and EV_SEQ, not the parent
    ''' RndvLy.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvLy() As RndvLy

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
