' Holds the short and long description of an RndvSpIiComp row in one language, keyed by UNIQUE_ID
' then LANG_ID. Unlike the other language entities here, it has no audit fields or history
' attributes. ParentEntity simply returns the owning RndvSpIiComp.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvSpIiCompLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity
    <EntityKey(1)>
    Public Property UNIQUE_ID As Decimal

    <EntityKey(2)>
    Public Property LANG_ID As Decimal Implements ILanguageEntity.LanguageId

    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvSpIiComp
        End Get
    End Property
    Public Overridable Property RndvSpIiComp As RndvSpIiComp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
