' Maps a row keyed by MT, VERSION and CELL to a linked RndvSpreadSheetCo, reached through ID, and
' to its RndvMtCell. Both navigation properties are Overridable so Entity Framework can substitute
' proxies for them.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvMtCellSpreadSheet
    Inherits BaseEntity
    Implements RnD.Common.IEntity, ISpreadSheetEntityLink(Of RndvSpreadSheetCo)
    ''' <summary>
    ''' The EntityKey numbers set the order of the columns in the composite key.
    ''' </summary>
    <EntityKey(1)>
    Public Property MT() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    <EntityKey(3)>
    Public Property CELL As Decimal

    Public Property ID As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetCo).ID
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetCo Implements ISpreadSheetEntityLink(Of RndvSpreadSheetCo).RndvSpreadSheet

    Public Overridable Property RndvMtCell As RndvMtCell

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
