' Holds one language row for a Cs parent, keyed by CS and then LANG_ID, with a short and a long
' description.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvCsLang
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
            ' TryCast returns Nothing when RndvCs is unset or not IAuditable. The row carries no
            ' audit fields of its own.
            Return TryCast(Me.RndvCs, IAuditable)
        End Get
    End Property

    <EntityKey(1)>
    Public Property CS As Decimal
    <EntityKey(2)>
    Public Property LANG_ID As Decimal
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvCs As RndvCs
    ''' <summary>
    ''' Formatting is delegated to RnDConnection.GetStringFunction, with this row passed as the
    ''' argument.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
