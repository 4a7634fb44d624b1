' Entity row linking a LY version and sequence to a CPR entry and its CPR_SEQ, with a formula
' string. The five EntityKey attributes, ordered 1 to 5, form its composite key.
Imports RnD.Common

Public Class RndvLyDetailsCPs
    Inherits BaseEntity
    Implements IEntity

    <RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property LY As Decimal

    <RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property LY_VERSION As Decimal

    <RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property SEQ As Decimal

    <RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property CPR As Decimal

    <RnD.Model.EF.Attributes.EntityKey(5)>
    Public Property CPR_SEQ As Decimal

    ''' <summary>
    ''' FORMULA is the only column outside the key.
    ''' </summary>
    Public Property FORMULA As String


    Public Overrides Function ToString() As String

        Return GetStringFunction(Me)
    End Function
End Class
