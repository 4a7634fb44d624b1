Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Partial Public Class RndvSpIiPpsgCellLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity

    <EntityKey(1)> Public Property SP As Decimal
    <EntityKey(2)> Public Property SP_VERSION As Decimal
    <EntityKey(3)> Public Property IC As Decimal
    <EntityKey(4)> Public Property ICNODE As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
    <EntityKey(6)> Public Property PR_SEQ As Decimal
    <EntityKey(7)> Public Property LY_SEQ As Decimal
    <EntityKey(8)> Public Property LANG_ID As Decimal
    Public Property VALUE_S As String

    Public Overridable Property RndvSpIiPpsgCell As RndvSpIiPpsgCell

    Public Overrides Function ToString() As String

        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)

    End Function

End Class
