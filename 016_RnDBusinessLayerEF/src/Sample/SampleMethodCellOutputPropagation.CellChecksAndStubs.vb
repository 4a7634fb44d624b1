' Decides whether a sample's method cells are complete, and carries a method cell's stored output
' onward. The completion check looks only at single-valued, mandatory cells that are not hidden.
' It also requires every output cell to have a value when the method itself has none.
' HandleMethodCellOutput finds the cell definition for the version the sample method runs, stops
' when its save type is undefined, and otherwise builds one output stub, or one per spreadsheet
' output. It passes each stub that has a value to OutputPropagation. Output rows are looked up
' first through FindFast and then among entities the context already tracks.
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
Partial Public Class SampleMethodCellOutputPropagation
	Inherits Base.BusinessObject


    ''' <summary>
    ''' A missing list is treated the same as an empty one: both return True.
    ''' </summary>
    Private Function NoMethodcells(aMethodCells As System.Collections.Generic.List(Of BusinessLayer.EF.Stubs.MethodCellStub)) As Boolean
        If aMethodCells IsNot Nothing Then
            Return aMethodCells.Count = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' When the method already has a value, output cells are not checked. Otherwise both conditions
    ''' must hold, and the cell check runs first, so the output check is skipped once it fails.
    ''' </summary>
    Private Function MethodCellsAreCompleted(aMethodCellStubs As List(Of Stubs.MethodCellStub), aMethodCellOutputs As MethodCellOutputs, aMethodHasValue As Boolean) As Boolean
        If aMethodHasValue Then
            Return AllSingleValuedNotHiddenMandatoryCellsHaveValue(aMethodCellStubs)
        Else
            Return AllSingleValuedNotHiddenMandatoryCellsHaveValue(aMethodCellStubs) AndAlso aMethodCellOutputs.AllOutputCellsHaveValue
        End If
    End Function

    Private Function AllSingleValuedNotHiddenMandatoryCellsHaveValue(aMethodCellStubs As List(Of Stubs.MethodCellStub)) As Boolean
        ' A cell is incomplete only if all four conditions hold: its type is not a table or sheet,
        ' its hidden state is anything but Yes, it has no value, and it is marked mandatory
        ' exactly as Yes.
        Dim lNotCompletedCells = From mCell1 In aMethodCellStubs Where _
                                     Not MultiValueCellTypes.Contains(mCell1.CellType) AndAlso _
                                     mCell1.IsHidden <> RnD.Common.Enums.ThreeState.Yes AndAlso _
                                     Not CellsHasValue(mCell1) AndAlso _
                                     mCell1.IsMandatory = RnD.Common.Enums.ThreeState.Yes
        ' An empty stub list has no incomplete cells, so the result is True.
        Return Not lNotCompletedCells.Any
    End Function

    ''' <summary>
    ''' Cells whose content is a table or a sheet, not one value: they do not count in the check of
    ''' single-valued mandatory cells.
    ''' </summary>
    Private Shared ReadOnly MultiValueCellTypes As RnD.Common.Enums.CellType() = {RnD.Common.Enums.CellType.TableInput, RnD.Common.Enums.CellType.SpreadSheet}

    ''' <summary>
    ''' The output row of the method cell: same sample, group, parameter and method (with their
    ''' nodes) and cell.
    ''' </summary>
    Private Shared Function CellIdentifierMatch(aOutput As Global.RnD.Model.EF.RndvScMeCellOutput, aCell As Stubs.MethodCellStub) As Boolean
        Return aOutput.SC = aCell.SampleId AndAlso aOutput.PG = aCell.ParameterGroup AndAlso aOutput.PGNODE = aCell.ParameterGroupNode AndAlso
               aOutput.PA = aCell.Parameter AndAlso aOutput.PANODE = aCell.ParameterNode AndAlso aOutput.ME = aCell.Method AndAlso
               aOutput.MENODE = aCell.MethodNode AndAlso aOutput.CELL = aCell.Cell
    End Function

    Private Shared Function CellsHasValue(aCell As Stubs.MethodCellStub) As Boolean
        ' A numeric value counts even when it is zero. A text value counts only if it holds a
        ' character other than white space, so a value of two spaces gives False.
        Return aCell.ValueF.HasValue OrElse Not String.IsNullOrWhiteSpace(aCell.ValueS)
    End Function

    Friend Sub HandleMethodCellOutput(aMethodCell As Stubs.MethodCellStub)
        Dim lSavedAccesRightCheck = Session.Configuration.IsAccessRightCheckDisabled
        ' Access-right checks stay off until propagation finishes, and the saved setting is put
        ' back on every way out, an exception included.
        Session.Configuration.IsAccessRightCheckDisabled = True
        Try
            ' The definition is found through the version recorded on the sample method, so it
            ' matches the version that the sample method runs.
            Dim lMethodCellDefinition = GetMethodCellDefinition(aMethodCell)
            ' An undefined save type means nothing is propagated. A missing definition does not
            ' end the method here and goes on to the output lookups.
            If lMethodCellDefinition IsNot Nothing AndAlso lMethodCellDefinition.SAVE_TP = RnD.Common.Enums.SaveType.Undefined Then
                Session.Configuration.IsAccessRightCheckDisabled = lSavedAccesRightCheck
                Return
            End If

            ' A spreadsheet cell is loaded first and can yield several outputs, each checked and
            ' propagated on its own. Any other cell type yields exactly one stub.
            If aMethodCell.CellType = RnD.Common.Enums.CellType.SpreadSheet Then
                EnsureSpreadSheetLoaded(aMethodCell)
                For Each lOutputCell In GetSpreadSheetCellOutputStubs(aMethodCell, lMethodCellDefinition)
                    If OutputCellHasValue(lOutputCell) Then
                        OutputPropagation(lOutputCell, aMethodCell)
                    End If
                Next
            Else
                Dim lOutputCellResult = GetMethodCellOutputStubs(aMethodCell, lMethodCellDefinition)
                If OutputCellHasValue(lOutputCellResult) Then
                    OutputPropagation(lOutputCellResult, aMethodCell)
                End If
            End If
        Finally
            Session.Configuration.IsAccessRightCheckDisabled = lSavedAccesRightCheck
        End Try
    End Sub

    Private Function GetMethodCellOutputStubs(aMethodCell As Stubs.MethodCellStub, aMethodCellDefinition As Global.RnD.Model.EF.RndvMtCell) As Stubs.MethodCellOutputStub
        Dim lMethodCellOutputStub As Stubs.MethodCellOutputStub
        Dim lResult As New Stubs.MethodCellOutputStub(aMethodCell)
        ' FindFast is given all eight key parts. When it finds nothing, the context's Local
        ' entities are searched with the same keys.
        Dim lMethodOutputCell = Session.Context.RndvScMeCellOutput.FindFast(Session.Context, aMethodCell.SampleId, aMethodCell.ParameterGroup, aMethodCell.ParameterGroupNode, aMethodCell.Parameter, aMethodCell.ParameterNode, aMethodCell.Method, aMethodCell.MethodNode, aMethodCell.Cell)
        If lMethodOutputCell Is Nothing Then
            lMethodOutputCell = Session.Context.RndvScMeCellOutput.Local.FirstOrDefault(Function(mCell) CellIdentifierMatch(mCell, aMethodCell))
        End If
        ' With no output row, the stub built from the method cell alone is returned, so this
        ' function never returns Nothing.
        If lMethodOutputCell Is Nothing Then
            lMethodCellOutputStub = lResult
        Else
            If lMethodOutputCell.RndvScMeCell Is Nothing Then
                ' Before mapping, the navigation is filled from tracked method cells matched on
                ' all eight keys; SingleOrDefault throws if more than one tracked row matches.
                lMethodOutputCell.RndvScMeCell = Session.Context.RndvScMeCell.Local.Where(Function(methodCell) methodCell.SC = aMethodCell.SampleId AndAlso methodCell.PG = aMethodCell.ParameterGroup AndAlso methodCell.PGNODE = aMethodCell.ParameterGroupNode AndAlso methodCell.PA = aMethodCell.Parameter AndAlso methodCell.PANODE = aMethodCell.ParameterNode AndAlso methodCell.ME = aMethodCell.Method AndAlso methodCell.MENODE = aMethodCell.MethodNode AndAlso methodCell.CELL = aMethodCell.Cell).SingleOrDefault
            End If
            Common.CustomMapper.Map(lMethodOutputCell, lResult)
            lMethodCellOutputStub = lResult
        End If
        Return lMethodCellOutputStub
    End Function

    Private Function GetSpreadSheetCellOutputStubs(aMethodCell As Stubs.MethodCellStub, aMethodCellDefinition As Global.RnD.Model.EF.RndvMtCell) As IEnumerable(Of Stubs.MethodCellOutputStub)
        Dim lSpreadSheetOutputs As SpreadSheetOutputs
        ' Only the two result-saving types choose an output source. Any other type raises a
        ' BusinessException, built from a translated message that names the save type and the
        ' cell's short description.
        Select Case aMethodCellDefinition.SAVE_TP
            Case RnD.Common.Enums.SaveType.SaveMethodResult
                lSpreadSheetOutputs = New MethodOutputStubs(aMethodCell, aMethodCellDefinition, Session)
            Case RnD.Common.Enums.SaveType.SaveParameterResult
                lSpreadSheetOutputs = New ParameterOutputStubs(aMethodCell, aMethodCellDefinition, Session)
            Case Else
                Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("MethodTypeNotSupported"), _
                                                       aMethodCellDefinition.SAVE_TP, _
                                                       aMethodCell.CellShortDescription))
        End Select
        Return lSpreadSheetOutputs
    End Function

    Private Function GetMethodCellDefinition(aMethodCell As Stubs.MethodCellStub) As Global.RnD.Model.EF.RndvMtCell
        ' MT_VERSION is taken from the first sample method matching the seven keys. If none
        ' matches, FirstOrDefault yields the default value.
        Dim lMethodExecVersion = (From lMethod In Session.Context.RndvScMe
                        Where lMethod.SC = aMethodCell.SampleId AndAlso _
                              lMethod.PG = aMethodCell.ParameterGroup AndAlso _
                              lMethod.PGNODE = aMethodCell.ParameterGroupNode AndAlso _
                              lMethod.PA = aMethodCell.Parameter AndAlso _
                              lMethod.PANODE = aMethodCell.ParameterNode AndAlso _
                              lMethod.ME = aMethodCell.Method AndAlso
                              lMethod.MENODE = aMethodCell.MethodNode
                        Select lMethod.MT_VERSION).FirstOrDefault()

        ' The definition is keyed by method, version and cell. Nothing is returned when no row
        ' matches.
        Return (From lMtCell In Session.Context.RndvMtCell
                     Where lMtCell.MT = aMethodCell.Method AndAlso _
                            lMtCell.VERSION = lMethodExecVersion AndAlso _
                            lMtCell.CELL = aMethodCell.Cell
                     Select lMtCell).FirstOrDefault()
    End Function

End Class
End Namespace
