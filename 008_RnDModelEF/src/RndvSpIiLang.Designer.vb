Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class RndvSpIiLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity

    <EntityKey(1)> Public Property SP As Decimal
    <EntityKey(2)> Public Property SP_VERSION As Decimal
    <EntityKey(3)> Public Property IC As Decimal
    <EntityKey(4)> Public Property ICNODE As Decimal
    Public Property II_SHORT_DESC As String
    <EntityKey(6)>  Public Property IINODE As Decimal
    <EntityKey(7)> Public Property LANG_ID As Decimal
    Public Property IIVALUE As String
    Public Property DSP_TITLE As String

    Public Overridable Property RndvSpIi As RndvSpIi

    Public Overrides Function ToString() As String

        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)

    End Function

End Class
