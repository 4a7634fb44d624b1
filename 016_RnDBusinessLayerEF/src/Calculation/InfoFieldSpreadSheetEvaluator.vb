' Wraps an info field for the shared spreadsheet evaluation. The info field supplies the
' evaluator's identifier, the DTO for its cell and the spreadsheet that is evaluated, so this
' class holds no state of its own beyond that field.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces

Namespace Calculation
Partial Public Class InfoFieldSpreadSheetEvaluator : Inherits SpreadSheetEvaluator

    ''' <summary>
    ''' The spreadsheet info field that is evaluated.
    ''' </summary>
    Private ReadOnly InfoField As InfoFieldFullDTO

    ''' <summary>
    ''' The info field must not be Nothing, because Id, GetCellDTO and GetSpreadSheet all read it
    ''' without a check.
    ''' </summary>
    Public Sub New(aInfoField As InfoFieldFullDTO)
        InfoField = aInfoField
    End Sub

    Public Overrides ReadOnly Property Id As String
        Get
            Return InfoField.Identifier
        End Get
    End Property

    Public Overrides Function GetCellDTO() As BaseDTO
        Return InfoField
    End Function

    Protected Overrides Function GetSpreadSheet() As SpreadSheetDTO
        Return InfoField.SpreadSheet
    End Function
End Class

End Namespace
