' Describes a row of a RndvSpreadSheetCoWs with an optional HEIGHT, mirroring
' RndvSpreadSheetCoColumn, and additionally owns two collections of cell entities.
Imports RnD.Common.Interfaces

Partial Public Class RndvSpreadSheetCoRow
    Inherits BaseEntity
    Implements Common.IEntity
    Implements ISpreadSheetRow(Of RndvSpreadSheetCoWs)

    Public Property SS_ID As Decimal Implements ISpreadSheetRow(Of RndvSpreadSheetCoWs).SS_ID
    Public Property WS_ID As Decimal Implements ISpreadSheetRow(Of RndvSpreadSheetCoWs).WS_ID
    Public Property ID As Decimal Implements ISpreadSheetRow(Of RndvSpreadSheetCoWs).ID
    ''' <summary>
    ''' Nullable, so a row without a stored height reads Nothing, not zero.
    ''' </summary>
    Public Property HEIGHT As Decimal? Implements ISpreadSheetRow(Of RndvSpreadSheetCoWs).HEIGHT

    Public Overridable Property RndvSpreadSheetWs As RndvSpreadSheetCoWs Implements ISpreadSheetRow(Of RndvSpreadSheetCoWs).RndvSpreadSheetWs

    ''' <summary>
    ''' These start as empty HashSets so a new row accepts cells at once. Neither collection is part
    ''' of ISpreadSheetRow.
    ''' </summary>
    Public Overridable Property RndvIpIeSpreadSheetCell As ICollection(Of RndvIpIeSpreadSheetCell) = New HashSet(Of RndvIpIeSpreadSheetCell)
    Public Overridable Property RndvMtCellSpreadSheetCell As ICollection(Of RndvMtCellSpreadSheetCell) = New HashSet(Of RndvMtCellSpreadSheetCell)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
