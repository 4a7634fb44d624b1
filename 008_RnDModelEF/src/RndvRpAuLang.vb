' Language-specific text VALUE for one entry identified by RP, VERSION, AU and AUSEQ, with LANG_ID
' in the key so each language has its own row for the same entry.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Public Class RndvRpAuLang
    Inherits Model.EF.BaseEntity
    Implements IEntity

    <Attributes.EntityKey(1)> Public Property RP As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal
    <Attributes.EntityKey(3)> Public Property AU As Decimal
    <Attributes.EntityKey(4)> Public Property AUSEQ As Decimal
    <Attributes.EntityKey(5)> Public Property LANG_ID As Decimal
    Public Property [VALUE] As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
