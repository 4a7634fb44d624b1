' Holds one language row for a standard comment, keyed by COMMENT_GROUP, SEQ and LANG_ID in that
' order, with the comment text in STD_COMMENT.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvCommentLang
    Inherits BaseEntity
    Implements ILanguageEntity

#Region "Auto Generated Properties"
    <HideFromSexyCode("Use The Language enum as the index.")>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    <HideFromSexyCode()>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' TryCast gives Nothing, rather than an exception, when RndvComment is unset or not
            ' IAuditable. This row carries no audit fields itself.
            Return TryCast(Me.RndvComment, IAuditable)
        End Get
    End Property

    <EntityKey(1)>
    Public Property COMMENT_GROUP As String
    <EntityKey(2)>
    Public Property SEQ As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal
    Public Property STD_COMMENT As String

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvComment As RndvComment
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
