' Shapes a builder save: the request carries the sheet id, descriptions, formulation columns and a
' SaveData that lists added, updated and deleted rows separately. The result classes derive from
' FormulaWorkbenchSaveResult, whose Ok starts False until set. FormulationBuilderData pairs a list
' of sheets with a separate count field.
Namespace FWB.Model
    Public Class FormulationBuilderSaveDTO
        Public Property Id As Decimal
        Public Property Description As String
        Public Property ShortDescription As String
        Public Property Data As SaveData
        Public Property Formulations As List(Of FormulationBuilderColumnDTO)
    End Class

    Public Class SaveData
        Public Property Added As List(Of FormulationBuilderRowDTO)
        Public Property Updated As List(Of FormulationBuilderRowDTO)
        Public Property Deleted As List(Of FormulationBuilderRowDTO)
    End Class

    Public Class FormulaWorkbenchSaveResult

        Public Property Ok As Boolean = False
        Public Property Exception As Exception

    End Class

    Public Class FormulationBuilderSaveResult
        Inherits FormulaWorkbenchSaveResult

        ''' <summary>
        ''' Each tuple holds two Decimals and a String, one per returned request.
        ''' </summary>
        Public Property RequestIds As List(Of Tuple(Of Decimal, Decimal, String))
    End Class

    Public Class FormulationBuilderCreateRequestResult
        Inherits FormulaWorkbenchSaveResult
        Public Property RequestId As Decimal
        Public Property RequestShortDescription As String
    End Class


    Public Class FormulationBuilderData
        Public sheets As List(Of FormulationBuilderDTO)
        Public count As Integer
    End Class

End Namespace
