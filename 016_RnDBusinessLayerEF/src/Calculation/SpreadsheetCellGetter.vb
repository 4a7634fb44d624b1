' Adapts a method cell stub for SpreadSheetEvaluator by giving the cell's short description as its
' Id and the stub's spreadsheet DTO as the sheet to evaluate.
Namespace Calculation
Partial Public Class SpreadsheetCellGetter
    Inherits SpreadSheetEvaluator

    ''' <summary>
    ''' The method cell whose spreadsheet is read.
    ''' </summary>
    Private ReadOnly MethodCell As Stubs.MethodCellStub

    Public Sub New(aMethodCell As Stubs.MethodCellStub)
        MyBase.New()
        MethodCell = aMethodCell
    End Sub

    Public Overrides ReadOnly Property Id As String
        Get
            Return MethodCell.CellShortDescription
        End Get
    End Property

    Public Overrides Function GetCellDTO() As Global.RnD.Common.Interfaces.BaseDTO
        ' There is no cell DTO, so callers get Nothing here.
        Return Nothing
    End Function

    Protected Overrides Function GetSpreadSheet() As BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO
        Return MethodCell.SpreadSheet
    End Function
End Class
End Namespace
