' Defines language rows for a context and for its detail lines. RndvContextLang is keyed by
' CONTEXT and LANG_ID, and RndvContextDetailsLang by CONTEXT, SEQ and LANG_ID; each carries only a
' DESCRIPTION. Both expose LanguageId as a pass-through to LANG_ID and resolve ParentEntity by
' casting their navigation property to IAuditable.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvContextLang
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
            ' Returns Nothing when RndvContext is unset or does not implement IAuditable.
            Return TryCast(Me.RndvContext, IAuditable)
        End Get
    End Property

    <EntityKey(1)>
    Public Property CONTEXT As Decimal
    <EntityKey(2)>
    Public Property LANG_ID As Decimal
    Public Property DESCRIPTION As String

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvContext As RndvContext
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvContextDetailsLang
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
            ' The same TryCast rule applies: the result is Nothing instead of an error when
            ' RndvContextDetails is unset or not auditable.
            Return TryCast(Me.RndvContextDetails, IAuditable)
        End Get
    End Property

    ''' <summary>
    ''' CONTEXT comes first in the key, so detail rows for the same context are told apart only by
    ''' SEQ and LANG_ID.
    ''' </summary>
    <EntityKey(1)>
    Public Property CONTEXT As Decimal
    <EntityKey(2)>
    Public Property SEQ As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal
    Public Property DESCRIPTION As String

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvContextDetails As RndvContextDetails
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
