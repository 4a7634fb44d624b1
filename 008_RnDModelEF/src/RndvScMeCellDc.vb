' Maps a row keyed by eight Decimal columns, ordered 1 to 8 by EntityKey attributes, that pairs
' that key with the IDocumentEntity values DC and DC_VERSION. It also exposes the related RndvDc
' and RndvScMeCell objects as Overridable properties, so a subclass can supply them.
Imports RnD.Model.EF.Attributes
Public Class RndvScMeCellDc
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.Interfaces.IDocumentEntity

    <EntityKey(1)>
    Property SC As Decimal

    <EntityKey(2)>
    Property PG As Decimal


    <EntityKey(3)>
    Property PGNODE As Decimal


    <EntityKey(4)>
    Property PA As Decimal

    <EntityKey(5)>
    Property PANODE As Decimal

    <EntityKey(6)>
    Property [ME] As Decimal

    <EntityKey(7)>
    Property MENODE As Decimal

    <EntityKey(8)>
    Property CELL As Decimal

    ''' <summary>
    ''' DC and DC_VERSION have no EntityKey attribute, so they sit outside the eight-column key.
    ''' </summary>
    Public Property DC As Decimal Implements RnD.Common.Interfaces.IDocumentEntity.DC

    Public Property DC_VERSION As Decimal Implements RnD.Common.Interfaces.IDocumentEntity.DC_VERSION

    Public Overridable Property RndvDc As RndvDc

    Public Overridable Property RndvScMeCell As RndvScMeCell

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
