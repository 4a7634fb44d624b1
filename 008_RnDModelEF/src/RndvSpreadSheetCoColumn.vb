' Describes a column of a RndvSpreadSheetCoWs, holding its optional WIDTH and a navigation back to
' that parent through ISpreadSheetColumn.
Imports RnD.Common.Interfaces

Partial Public Class RndvSpreadSheetCoColumn
    Inherits BaseEntity
    Implements Common.IEntity
    Implements ISpreadSheetColumn(Of RndvSpreadSheetCoWs)

    Public Property SS_ID As Decimal Implements ISpreadSheetColumn(Of RndvSpreadSheetCoWs).SS_ID
    Public Property WS_ID As Decimal Implements ISpreadSheetColumn(Of RndvSpreadSheetCoWs).WS_ID
    Public Property ID As Decimal Implements ISpreadSheetColumn(Of RndvSpreadSheetCoWs).ID
    ''' <summary>
    ''' Nullable, so Nothing leaves the width unset rather than zero.
    ''' </summary>
    Public Property WIDTH As Decimal? Implements ISpreadSheetColumn(Of RndvSpreadSheetCoWs).WIDTH

    ''' <summary>
    ''' Overridable so Entity Framework can lazy-load the parent.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetWs As RndvSpreadSheetCoWs Implements ISpreadSheetColumn(Of RndvSpreadSheetCoWs).RndvSpreadSheetWs

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
