' Per-language short and long descriptions keyed by PL and the language id. Like the other plain
' language rows, it has no audit fields. It reaches its auditable owner through ParentEntity,
' which returns the RndvPl navigation property.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.IfDependent
Imports RnD.Model.EF.Attributes

Public Class RndvPlLang : Inherits BaseEntity : Implements ILanguageEntity : Implements IEntity
    <EntityKey(1)>
    Public Property PL As Decimal
    ''' <summary>
    ''' Only two key parts, so each PL holds at most one row per language id.
    ''' </summary>
    <EntityKey(2)>
    Public Property LANG_ID As Decimal Implements ILanguageEntity.LanguageId
    Public Property PT_SHORT_DESC As String
    Public Property DESCRIPTION As String

    ''' <summary>
    ''' Nothing is returned while RndvPl is unset.
    ''' </summary>
    Public Overloads ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPl
        End Get
    End Property
    Public Overridable Property RndvPl As RndvPl

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
