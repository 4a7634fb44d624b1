Namespace API.Procedures
  ''' <summary>
  ''' Each write operation comes in two overloads, one for an info field and one for a method cell.
  ''' SetCells takes a nested list of cells under a single range id. CreateSheetCell supplies the
  ''' cell objects these calls take.
  ''' </summary>
  Public Interface ISpreadSheetProcedures
    ''' <summary>
    ''' Create a new sheetcell
    ''' </summary>
    Function CreateSheetCell() As Model.ISheetCell
    ''' <summary>
    ''' Sets the content of an spreadsheet cell.
    ''' </summary>
    ''' <param name="aInfoField"></param>
    ''' <param name="aCellId"></param>
    ''' <param name="aCell"></param>
    ''' <remarks></remarks>
    Sub SetCell(ByVal aInfoField As Model.IInfoField, ByVal aCellId As String, ByVal aCell As Model.ISheetCell)

    ''' <summary>
    ''' Sets the content of a set of spreadsheet cells.
    ''' </summary>
    ''' <param name="aInfoField"></param>
    ''' <param name="aCellRangeId"></param>
    ''' <param name="aCells"></param>
    ''' <remarks></remarks>
    Sub SetCells(ByVal aInfoField As Model.IInfoField, ByVal aCellRangeId As String, aCells As List(Of List(Of Model.ISheetCell)))

    ''' <summary>
    ''' Sets the content of an spreadsheet cell.
    ''' </summary>
    ''' <param name="aMethodCell"></param>
    ''' <param name="aCellId"></param>
    ''' <param name="aCell"></param>
    ''' <remarks></remarks>
    Sub SetCell(ByVal aMethodCell As Model.IMethodCell, ByVal aCellId As String, ByVal aCell As Model.ISheetCell)

    ''' <summary>
    ''' Sets the content of a set of spreadsheet cells.
    ''' </summary>
    ''' <param name="aMethodCell"></param>
    ''' <param name="aCellRangeId"></param>
    ''' <param name="aCells"></param>
    ''' <remarks></remarks>
    Sub SetCells(ByVal aMethodCell As Model.IMethodCell, ByVal aCellRangeId As String, aCells As List(Of List(Of Model.ISheetCell)))

  End Interface

End Namespace
