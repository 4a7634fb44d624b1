' Writes single cells or rectangular ranges into spreadsheets owned by info fields or method
' cells, converting API cell wrappers to SheetCellDTOs before calling a business-layer handler.
' For info fields, the handler is chosen by the type of the field's grandparent: request, sample,
' worksheet or specification. Method cells always go to the sample method-cell handler. Every
' setter reads the object's SpreadSheet first and assigns it back afterwards. CreateSheetCell
' gives callers an empty cell to fill before passing it to SetCell.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.SpreadSheet
Imports RnD.ExtensionMethods
Imports RnD.Model

Namespace API.Procedures
    Friend Class SpreadSheetProcedures : Inherits Procedure : Implements ISpreadSheetProcedures

        Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' Returns a wrapper around a fresh, empty SheetCellDTO bound to this API instance, ready
        ''' to be filled and passed to SetCell or SetCells.
        ''' </summary>
        Public Function CreateSheetCell() As ISheetCell Implements ISpreadSheetProcedures.CreateSheetCell
            Return New SheetCell(New SheetCellDTO, API)
        End Function

        Public Sub SetCell(aInfoField As IInfoField, aCellId As String, aCell As ISheetCell) Implements ISpreadSheetProcedures.SetCell
            Dim lanInfoFieldDTO = aInfoField.GetInternalDTO(Of InfoFieldFullDTO)
            Dim lanSheetCell = aCell.GetInternalDTO(Of SheetCellDTO)
            ' Captured before the business call so that the same spreadsheet can be assigned back
            ' once the cell has been written.
            Dim lanSheet = aInfoField.SpreadSheet
            ' The field's parent must implement ICustomizationObjectWithParent or DirectCast
            ' throws; it is the parent's own parent that decides which handler receives the cell.
            Dim lanParent = DirectCast(aInfoField.ParentInstance, ICustomizationObjectWithParent)
            ' A grandparent of any other type matches no branch, so no cell is written, yet the
            ' spreadsheet is still reassigned below.
            If TypeOf lanParent.ParentInstance Is IRequest Then
                BusinessObjectFactory.RequestSpreadSheetInfoField.SetCell(lanInfoFieldDTO, aCellId, lanSheetCell)
            ElseIf TypeOf lanParent.ParentInstance Is ISample Then
                BusinessObjectFactory.SampleSpreadSheetInfoField.SetCell(lanInfoFieldDTO, aCellId, lanSheetCell)
            ElseIf TypeOf lanParent.ParentInstance Is IWorksheet Then
                BusinessObjectFactory.WorksheetSpreadSheetInfoField.SetCell(lanInfoFieldDTO, aCellId, lanSheetCell)
            ElseIf TypeOf lanParent.ParentInstance Is ISpecification Then
                BusinessObjectFactory.Belmebex.SpecificationSpreadSheetInfoField.SetCell(lanInfoFieldDTO, aCellId, lanSheetCell)
            End If
            ' Assigning through IHasSpreadSheet after the write means whatever that setter does
            ' runs only after the business layer has applied the change.
            DirectCast(aInfoField, IHasSpreadSheet).SpreadSheet = lanSheet
        End Sub

        Public Sub SetCells(aInfoField As IInfoField, aCellRangeId As String, aCells As List(Of List(Of ISheetCell))) Implements ISpreadSheetProcedures.SetCells
            Dim lanInfoFieldDTO = aInfoField.GetInternalDTO(Of InfoFieldFullDTO)
            Dim lanSheetCells = New List(Of List(Of SheetCellDTO))
            Dim lanSheet = aInfoField.SpreadSheet
            ' Each row is converted on its own, keeping the nested shape; for example, 2 rows of 3
            ' cells become 2 lists of 3 SheetCellDTOs in the same order.
            For Each lanRow In aCells
                lanSheetCells.Add(lanRow.Select(Function(c) c.GetInternalDTO(Of SheetCellDTO)).ToList)
            Next
            Dim lanParent = DirectCast(aInfoField.ParentInstance, ICustomizationObjectWithParent)
            If TypeOf lanParent.ParentInstance Is IRequest Then
                BusinessObjectFactory.RequestSpreadSheetInfoField.SetCells(lanInfoFieldDTO, aCellRangeId, lanSheetCells)
            ElseIf TypeOf lanParent.ParentInstance Is ISample Then
                BusinessObjectFactory.SampleSpreadSheetInfoField.SetCells(lanInfoFieldDTO, aCellRangeId, lanSheetCells)
            ElseIf TypeOf lanParent.ParentInstance Is IWorksheet Then
                BusinessObjectFactory.WorksheetSpreadSheetInfoField.SetCells(lanInfoFieldDTO, aCellRangeId, lanSheetCells)
            ElseIf TypeOf lanParent.ParentInstance Is ISpecification Then
                BusinessObjectFactory.Belmebex.SpecificationSpreadSheetInfoField.SetCells(lanInfoFieldDTO, aCellRangeId, lanSheetCells)
            End If
            DirectCast(aInfoField, IHasSpreadSheet).SpreadSheet = lanSheet
        End Sub

        Public Sub SetCell(aMethodCell As IMethodCell, aCellId As String, aCell As ISheetCell) Implements ISpreadSheetProcedures.SetCell
            Dim lanMethodCellHeader = aMethodCell.GetInternalDTO(Of MethodCellHeaderDTO)
            Dim lanSheetCell = aCell.GetInternalDTO(Of SheetCellDTO)
            Dim lanSheet = aMethodCell.SpreadSheet
            ' Method cells have a single target, the sample method-cell handler, with no dispatch
            ' on parent type.
            BusinessObjectFactory.SampleSpreadSheetMethodCell.SetCell(lanMethodCellHeader, aCellId, lanSheetCell)
            DirectCast(aMethodCell, IHasSpreadSheet).SpreadSheet = lanSheet
        End Sub

        Public Sub SetCells(aMethodCell As IMethodCell, aCellRangeId As String, aCells As List(Of List(Of ISheetCell))) Implements ISpreadSheetProcedures.SetCells
            Dim lanMethodCellHeader = aMethodCell.GetInternalDTO(Of MethodCellHeaderDTO)
            Dim lanSheetCells = New List(Of List(Of SheetCellDTO))
            Dim lanSheet = aMethodCell.SpreadSheet
            For Each lanRow In aCells
                lanSheetCells.Add(lanRow.Select(Function(c) c.GetInternalDTO(Of SheetCellDTO)).ToList)
            Next
            BusinessObjectFactory.SampleSpreadSheetMethodCell.SetCells(lanMethodCellHeader, aCellRangeId, lanSheetCells)
            DirectCast(aMethodCell, IHasSpreadSheet).SpreadSheet = lanSheet
        End Sub

    End Class

End Namespace
