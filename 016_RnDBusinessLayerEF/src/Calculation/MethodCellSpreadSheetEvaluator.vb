' Adapts a method cell header to the shared spreadsheet evaluator. Id comes from the header's Cell
' value. When the header carries no spreadsheet yet, the injected loader fetches one the first
' time GetSpreadSheet runs and stores it on the header, so later calls and other holders of the
' same header reuse it.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces

Namespace Calculation
Partial Public Class MethodCellSpreadSheetEvaluator : Inherits SpreadSheetEvaluator

    ''' <summary>
    ''' The method cell whose spreadsheet is evaluated.
    ''' </summary>
    Public Property MethodCell As MethodCellHeaderDTO

    Private mSpreadSheetLoader As ISpreadSheetLoader

    ''' <summary>
    ''' This constructor sets no loader, so GetSpreadSheet works only if MethodCell and its
    ''' SpreadSheet are assigned before it runs.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(aMethodCell As MethodCellHeaderDTO, aSpreadSheetLoader As ISpreadSheetLoader)
        Me.MethodCell = aMethodCell
        mSpreadSheetLoader = aSpreadSheetLoader
    End Sub

    Public Overrides ReadOnly Property Id As String
        Get
            Return Me.MethodCell.Cell
        End Get
    End Property

    Public Overrides Function GetCellDTO() As BaseDTO
        Return MethodCell
    End Function

    Protected Overrides Function GetSpreadSheet() As SpreadSheetDTO
        ' The loaded spreadsheet is written back onto the header, so the loader runs at most once
        ' per header while its SpreadSheet stays set.
        If MethodCell.SpreadSheet Is Nothing Then MethodCell.SpreadSheet = mSpreadSheetLoader.Load(MethodCell)
        Return MethodCell.SpreadSheet
    End Function
End Class

End Namespace
