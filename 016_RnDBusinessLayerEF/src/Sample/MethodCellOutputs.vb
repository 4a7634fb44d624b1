Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Sample
    ''' <summary>
    ''' Data Structure to hold all outputs of a Method
    ''' </summary>
    Public Class MethodCellOutputs
        Private MethodCells As List(Of Stubs.MethodCellStub)
        Private MethodCellOutputs As List(Of RndvScMeCellOutput)
        Private SpreadSheetMethodCellOutputs As List(Of Stubs.MethodCellOutputStub)


        Public Sub New(ByVal aMethodCells As List(Of Stubs.MethodCellStub),
                       ByVal MethodCellOutputs As List(Of RndvScMeCellOutput),
                       ByVal SpreadSheetMethodCellOutputs As List(Of Stubs.MethodCellOutputStub))
            Me.MethodCells = aMethodCells
            Me.MethodCellOutputs = MethodCellOutputs
            Me.SpreadSheetMethodCellOutputs = SpreadSheetMethodCellOutputs
        End Sub

        ''' <summary>
        ''' Decimal total of both output lists; both lists must be non-null, as the constructor
        ''' accepts them unchecked.
        ''' </summary>
        Public Function Count() As Decimal
            Return MethodCellOutputs.Count() + SpreadSheetMethodCellOutputs.Count()
        End Function

        ''' <summary>
        ''' Checks run in this order and stop at the first failure; with both lists empty the result
        ''' is True.
        ''' </summary>
        Public Function AllOutputCellsHaveValue() As Boolean
            Dim lAllCellsHaveValue As Boolean
            'Handling the output cell of Reference query attribute method and calculation attribute method separately

            If Not (SimpleValuedCellsHaveValue()) Then
                lAllCellsHaveValue = False 'One variable type output cell has not value
            Else
                'All variable type output cells have a value
                If Not (AllSpreadSheetCellsHaveValue()) Then
                    lAllCellsHaveValue = False 'One spreadsheet output cell has no value
                Else
                    lAllCellsHaveValue = AllSpreadSheetOutputsHaveValidTarget() 'Spreadsheet cells have a value and if velue should have associated variable
                End If
            End If

            Return lAllCellsHaveValue
        End Function

        Private Function SimpleValuedCellsHaveValue() As Boolean
            For Each lMethodCell In MethodCellOutputs
                ' Each output's CELL must match an entry in MethodCells, since the match is passed
                ' on without a Nothing check.
                If Not CellsHasValue(MethodCells.FirstOrDefault(Function(x) x.Cell.Value = lMethodCell.CELL)) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Function AllSpreadSheetOutputsHaveValidTarget() As Boolean
            For Each lMethodCell In SpreadSheetMethodCellOutputs
                Select Case lMethodCell.SaveType
                    ' A zero SaveMethod or SaveParameter means no target was chosen.
                    Case SaveType.SaveMethodResult : If lMethodCell.SaveMethod = 0 Then Return False 'Should reference a Formula method
                    Case SaveType.SaveParameterResult : If lMethodCell.SaveParameter = 0 Then Return False 'Should be linked to a variable
                    ' Any other save type fails the check, so a new SaveType needs its own case
                    ' here.
                    Case Else
                        Return False
                End Select
            Next
            Return True
        End Function

        Private Function AllSpreadSheetCellsHaveValue() As Boolean
            For Each outputCell In SpreadSheetMethodCellOutputs
                If String.IsNullOrWhiteSpace(outputCell.SpreasheetCellValue) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Private Shared Function CellsHasValue(ByVal aCell As Stubs.MethodCellStub) As Boolean
            ' A numeric value is enough; text is only checked when ValueF is empty, and
            ' whitespace-only text counts as no value.
            If Not aCell.ValueF.HasValue Then
                Return (Not String.IsNullOrWhiteSpace(aCell.ValueS))
            End If

            Return True
        End Function
    End Class
End Namespace
