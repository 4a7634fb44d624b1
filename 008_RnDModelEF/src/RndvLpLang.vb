' Holds one language's SHORT_DESC for an RndvLp row, keyed by LP then LANG_ID, and has no auditing
' or history members of its own.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Partial Public Class RndvLpLang
    Inherits BaseEntity
    Implements ILanguageEntity
    Implements IEntity

    Public Property LanguageId() As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' TryCast returns Nothing rather than throwing when RndvLp is unset or does not
            ' implement IAuditable, so callers of ParentEntity must allow for Nothing.
            Return TryCast(RndvLp, Common.History.IAuditable)
        End Get
    End Property

    <EntityKey(1)>
    Public Property LP() As Decimal
    <EntityKey(2)>
    Public Property LANG_ID() As Decimal
    Public Property SHORT_DESC() As String

    Public Overridable Property RndvLp() As RndvLp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
