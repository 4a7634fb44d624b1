' Maps a calculation formula row that pairs an IDENTIFIER with its CALC_FORMULA text. It is keyed
' by ID, SP, SP_VERSION, IC, ICNODE and IINODE, and the class declares IHasSequence.
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Partial Public Class RndvSpIiFormula
    Inherits BaseEntity
    Implements IHasSequence

    <EntityKey(1)> Public Property ID() As Decimal
    <EntityKey(2)> Public Property SP() As Decimal
    <EntityKey(3)> Public Property SP_VERSION() As Decimal
    <EntityKey(4)> Public Property IC() As Decimal
    <EntityKey(5)> Public Property ICNODE() As Decimal
    <EntityKey(6)> Public Property IINODE() As Decimal
    Public Property IDENTIFIER() As String
    Public Property CALC_FORMULA() As String


    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
