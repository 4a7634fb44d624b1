Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class RndvSpIcLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.Interfaces.IEntityWithLastComment

    <EntityKey(1)> Public Property SP As Decimal
    <EntityKey(2)> Public Property SP_VERSION As Decimal
    <EntityKey(3)> Public Property IC As Decimal

    Public Property IC_SHORT_DESC As String

    <EntityKey(5)> Public Property ICNODE As Decimal
    <EntityKey(6)> Public Property LANG_ID As Decimal

    Public Property DESCRIPTION As String

    Public Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT

    Public Property DSP_TITLE As String

    Public Overridable Property RndvSpIc As RndvSpIc

    Public Overrides Function ToString() As String

        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)

    End Function

End Class
