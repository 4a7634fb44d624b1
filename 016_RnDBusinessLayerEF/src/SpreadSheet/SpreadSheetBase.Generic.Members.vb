Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports KellermanSoftware.CompareNetObjects
Imports System.Linq.Expressions

Namespace SpreadSheet
    ''' <summary>
    ''' The storage steps each kind of spreadsheet (configurational or operational, and per owner)
    ''' supplies for its own entity types.
    ''' </summary>
    Partial Public MustInherit Class SpreadSheetBase(Of TParent As IHasSpreadSheet(Of TSpreadSheet, TSsLink), TSsLink As ISpreadSheetEntityLink(Of TSpreadSheet), TSpreadSheet As {ISpreadSheetEntity(Of TSsWs, TSpreadSheetName), New}, TSsWs As {ISpreadSheetWorkSheetEntity(Of TSpreadSheet, TWsCol, TWsRow), New}, TWsCol As {ISpreadSheetColumn(Of TSsWs), New}, TWsRow As {ISpreadSheetRow(Of TSsWs), New}, TWsCell As {ISpreadSheetCell(Of TWsRow), New}, TWsCellValidation As {ISpreadSheetCellValidation, New}, TSpreadSheetName As {ISpreadSheetName, New})

        ''' <summary>
        ''' Each derived class supplies these storage steps for its own entity types, because the
        ''' base class knows only the generic types and cannot reach a concrete table itself.
        ''' </summary>
        Friend MustOverride Sub AddSpreadSheet(ByVal aSs As TSpreadSheet)
        Friend MustOverride Sub AddWorkSheet(ByVal aSsWs As TSsWs)
        Friend MustOverride Sub AddWorkSheetColumn(ByVal aWsCol As TWsCol)
        Friend MustOverride Sub AddWorkSheetRow(ByVal aWsRow As TWsRow)
        Friend MustOverride Sub AddCellValidation(ByVal aRowCellValidation As TWsCellValidation)
        Friend MustOverride Sub AddName(ByVal aSsName As TSpreadSheetName)
        ''' <summary>
        ''' Only this lookup takes a nullable id, so callers may pass an empty one, and the override
        ''' decides what that returns.
        ''' </summary>
        Friend MustOverride Function GetSpreadSheetEntity(ByVal aId As Decimal?) As TSpreadSheet
        ''' <summary>
        ''' Unlike the protected lookups below, this one is Friend, so code outside the class
        ''' hierarchy within the assembly can also load a spreadsheet's worksheets.
        ''' </summary>
        Friend MustOverride Function GetFullWorkSheets(ByVal aId As Decimal) As List(Of TSsWs)
        ''' <summary>
        ''' Validations are narrowed by three keys together: the spreadsheet, the worksheet and the
        ''' row.
        ''' </summary>
        Protected MustOverride Function GetValidationEntities(ByVal aId As Decimal, ByVal aWsId As Decimal, ByVal aRowId As Decimal) As List(Of TWsCellValidation)
        ''' <summary>
        ''' Columns and rows are read with the same pair of arguments, and the override decides what
        ''' aLocal selects.
        ''' </summary>
        Protected MustOverride Function GetColumns(ByVal aId As Decimal, ByVal aLocal As Boolean) As List(Of TWsCol)
        Protected MustOverride Function GetRows(ByVal aId As Decimal, ByVal aLocal As Boolean) As List(Of TWsRow)
        ''' <summary>
        ''' Each removal step matches an Add step above for the same entity type.
        ''' </summary>
        Friend MustOverride Sub RemoveWorkSheetEntity(ByVal aWorkSheet As TSsWs)
        Friend MustOverride Sub RemoveWorkSheetColumn(ByVal aWsCol As TWsCol)
        Friend MustOverride Sub RemoveWorkSheetRow(ByVal aWsRow As TWsRow)
        Friend MustOverride Sub RemoveCellValidation(ByVal aCellValid As TWsCellValidation)
        Friend MustOverride Sub RemoveName(ByVal aSsName As TSpreadSheetName)

        ''' <summary>The cells of a worksheet, by row, as the owner's link keeps them.</summary>
        Protected MustOverride Function GetSelector() As Expression(Of Func(Of TSsWs, IEnumerable(Of ICollection(Of TWsCell))))
        ''' <summary>
        ''' The cell takes its keys from the owner's link entity rather than from its row.
        ''' </summary>
        Friend MustOverride Sub SetParentLinkKeys(ByVal aRowCell As TWsCell, ByVal aParentLink As TSsLink)
        Friend MustOverride Sub AddSpreadSheetLinkUnique(ByVal aParentLink As TSsLink)
        ''' <summary>
        ''' A caller that leaves out aLogHistory passes True.
        ''' </summary>
        Friend MustOverride Sub AddWorkSheetCell(ByVal aRowCell As TWsCell, ByVal aWsRow As TWsRow, Optional ByVal aLogHistory As Boolean = True)
        Friend MustOverride Function GetSpreadSheetCells(ByVal aParent As TWsRow) As List(Of TWsCell)
        ''' <summary>
        ''' Each cell comes paired with its validation, and aShouldDeleteRow chooses between
        ''' removing the whole row and removing only the listed cells.
        ''' </summary>
        Friend MustOverride Sub RemoveWorkSheetRowOrCells(ByVal aWsRow As TWsRow, ByVal aWsCells As List(Of SheetCellValidationPair(Of TWsCell, TWsCellValidation)), ByVal aShouldDeleteRow As Boolean)

    End Class
End Namespace
