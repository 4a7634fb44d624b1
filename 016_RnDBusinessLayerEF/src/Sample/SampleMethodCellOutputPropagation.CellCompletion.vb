' Decides whether a sample method counts as completed, based on its method cells and their
' outputs. Two Friend overloads take either a MethodFullDTO or a MethodStub. Each gathers the
' cells, loading them through SampleMethodCells when none are supplied, and maps them to
' MethodCellStub. Each also reads CONFIRM_COMPLETE from the method record and works out whether
' the method holds a value. Both then hand off to the private overload, which returns at the first
' matching case: no cells, no outputs and no mandatory cell, confirm-complete set, or a per-cell
' check. Outputs come from stored RndvScMeCellOutput rows plus spreadsheet cells whose definition
' has a save type.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Sample.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Logger
Imports PostSharp.Patterns.Diagnostics

Namespace Sample

    Partial Public Class SampleMethodCellOutputPropagation

        Inherits BusinessObject

#Region "Check all cell completed"

        ''' <summary>
        ''' Alle Methodenzellen korrekt gefüllt
        ''' </summary>
        ''' <returns>MethodCompleteResult</returns>
        ''' <remarks>Copy of CalcBLDS.AllCellsCompleted(DS, aSCPG, aSCPGN, aPA, aPAN, aME, aMEN)</remarks>
        Friend Function CheckAllCellCompleted(aNewMethodFullDTO As MethodFullDTO) As MethodCompleteResult

            Dim lMethodCells As List(Of Stubs.MethodCellStub) = New List(Of Stubs.MethodCellStub)
            Dim lMethodCellsDTO As List(Of MethodCellHeaderDTO) = New List(Of MethodCellHeaderDTO)()

            If aNewMethodFullDTO.MethodCells IsNot Nothing AndAlso aNewMethodFullDTO.MethodCells.Any Then
                lMethodCellsDTO = aNewMethodFullDTO.MethodCells.ToList
            Else
                ' Cells are loaded only when they have already been created; otherwise the empty
                ' list is passed on unchanged.
                If SampleMethodCells.CheckIfMethodCellsAreCreated(aNewMethodFullDTO) Then
                    lMethodCellsDTO = SampleMethodCells.GetAll(aNewMethodFullDTO.SampleId, aNewMethodFullDTO.ParameterGroup.Value, aNewMethodFullDTO.ParameterGroupNode, aNewMethodFullDTO.Parameter, aNewMethodFullDTO.ParameterNode, aNewMethodFullDTO.ID, aNewMethodFullDTO.MethodNode).ToList
                End If
            End If

            For Each lMethodCellDTO In lMethodCellsDTO
                Dim lMethodCell = New Stubs.MethodCellStub()
                ' Stubs are built from the DTOs so both public overloads feed the same cell type
                ' into the private check.
                CustomMapper.Map(lMethodCellDTO, lMethodCell)
                lMethodCells.Add(lMethodCell)
            Next

            ' Looks up the method record by its full key (sample, parameter group and node,
            ' parameter and node, method and node) and keeps only its confirm-complete flag.
            Dim lMeConfirmComplete As NullableBool = Session.Context.RndvScMe.FindFast(Session.Context, CDec(aNewMethodFullDTO.SampleId), CDec(aNewMethodFullDTO.ParameterGroup), CDec(aNewMethodFullDTO.ParameterGroupNode), CDec(aNewMethodFullDTO.Parameter), CDec(aNewMethodFullDTO.ParameterNode), CDec(aNewMethodFullDTO.ID), CDec(aNewMethodFullDTO.MethodNode)).CONFIRM_COMPLETE
            ' The method has a value when ValueF is set or ValueS holds non-blank text; for
            ' example, ValueF Nothing with ValueS "  " gives False.
            Dim lMeValueEnabled As Boolean = If(aNewMethodFullDTO.ValueF.HasValue OrElse Not String.IsNullOrWhiteSpace(aNewMethodFullDTO.ValueS), True, False)

            ' A missing Completed flag is treated as False.
            Return CheckAllCellCompleted(lMethodCells, If(aNewMethodFullDTO.Completed.HasValue, aNewMethodFullDTO.Completed.Value, False), lMeConfirmComplete, lMeValueEnabled)
        End Function

        ''' <summary>
        ''' Alle Methodenzellen korrekt gefüllt
        ''' </summary>
        ''' <returns>MethodCompleteResult</returns>
        ''' <remarks>Copy of Method In CalcBLDS</remarks>
        <Log()>
        Friend Function CheckAllCellCompleted(aMethod As Stubs.MethodStub) As MethodCompleteResult

            'Wenn keine Methodenzellen in der Tabelle sind, dann die Methode für die Zellen anlegen
            If aMethod.MethodCells Is Nothing Then aMethod.MethodCells = New List(Of Stubs.MethodCellStub)

            ' An empty cell list also triggers loading, and the loaded cells are stored back on
            ' aMethod, so the caller's stub keeps them afterwards.
            If Not aMethod.MethodCells.Any() Then

                aMethod.MethodCells = New List(Of Stubs.MethodCellStub)

                For Each lMethodCellDTO In SampleMethodCells.GetAll(aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.Method, aMethod.NodeNumber)
                    Dim lMethodCell = New Stubs.MethodCellStub()
                    CustomMapper.Map(lMethodCellDTO, lMethodCell)
                    aMethod.MethodCells.Add(lMethodCell)
                Next
            End If

            ' Same key lookup as the DTO overload, here with the method's NodeNumber as the method
            ' node.
            Dim lMeConfirmComplete As NullableBool = Session.Context.RndvScMe.FindFast(Session.Context, CDec(aMethod.SampleId), CDec(aMethod.ParameterGroup), CDec(aMethod.ParameterGroupNode), CDec(aMethod.Parameter), CDec(aMethod.ParameterNode), CDec(aMethod.Method), aMethod.NodeNumber).CONFIRM_COMPLETE
            Dim lMeValueEnabled As Boolean = If(aMethod.ValueF.HasValue OrElse Not String.IsNullOrWhiteSpace(aMethod.ValueS), True, False)

            ' ToList hands the private check a new list holding the same cell objects.
            Return CheckAllCellCompleted(aMethod.MethodCells.ToList, aMethod.Completed, lMeConfirmComplete, lMeValueEnabled)
        End Function

        ''' <summary>
        ''' Alle Methodenzellen korrekt gefüllt
        ''' </summary>
        ''' <returns>MethodCompleteResult</returns>
        ''' <remarks>Copy of Method In CalcBLDS</remarks>
        Private Function CheckAllCellCompleted(aMethodCells As List(Of Stubs.MethodCellStub), aMethodCompleted As Boolean, aMethodConfirmComplete As NullableBool, aMethodHasValue As Boolean) As MethodCompleteResult

            Dim lResult As MethodCompleteResult = New MethodCompleteResult()
            ' This is the fallback result for the early exits below. With confirm-complete True it
            ' takes the Completed flag; for False or Null it takes whether a value exists. For
            ' example, confirm True, Completed False and a value present gives False.
            Dim lMethodIsCompleted As Boolean = If(aMethodConfirmComplete = NullableBool.True, aMethodCompleted, aMethodHasValue)

            'If there are no method cells, then the method has no value => accordingly it is completed
            If NoMethodcells(aMethodCells) Then
                ' Without cells there is nothing to check, so only the method-level flags decide.
                lResult.MethodIsCompleted = lMethodIsCompleted
                Return lResult
            End If

            ' Combines the stored cell outputs with outputs derived from spreadsheet cells for the
            ' checks that follow.
            Dim lOutputsForMethodCells = New MethodCellOutputs(aMethodCells, GetMethodCellOutputs(aMethodCells), GetSpreadSheetCellOutputStubsForAll(aMethodCells))

            'If there are no cell outputs, then the method has no value => accordingly it is completed
            If lOutputsForMethodCells.Count() = 0 AndAlso Not aMethodCells.Any(Function(x) x.IsMandatory = ThreeState.Yes) Then
                ' Reached only when there are no outputs at all and no cell is marked mandatory as
                ' ThreeState.Yes; a mandatory cell forces the detailed checks below even with zero
                ' outputs.
                lResult.MethodIsCompleted = lMethodIsCompleted
                Return lResult
            End If

            If aMethodConfirmComplete = NullableBool.True Then
                ' A confirmed method needs both its Completed flag and a value in every cell the
                ' helper selects; either one missing gives False.
                lResult.MethodIsCompleted = aMethodCompleted AndAlso AllSingleValuedNotHiddenMandatoryCellsHaveValue(aMethodCells)
                Return lResult
            End If

            ' Without confirmation, completeness is judged per cell from the outputs, with the
            ' method's own value passed along.
            lResult.MethodIsCompleted = MethodCellsAreCompleted(aMethodCells, lOutputsForMethodCells, aMethodHasValue)

            Return lResult

        End Function

#End Region

#Region "GetMethodCellOutputs"

        ''' <summary>
        ''' Only spreadsheet cells are considered; other cell types contribute nothing here.
        ''' </summary>
        Private Function GetSpreadSheetCellOutputStubsForAll(aMethodCells As List(Of Stubs.MethodCellStub)) As List(Of Stubs.MethodCellOutputStub)

            Dim lResult As New List(Of Stubs.MethodCellOutputStub)

            For Each aMethodCell In aMethodCells.Where(Function(x) x.CellType = CellType.SpreadSheet)
                ' The spreadsheet is loaded before its cell definition is read from it.
                EnsureSpreadSheetLoaded(aMethodCell)

                Dim lMtCellDef = GetMethodCellDefinition(aMethodCell)
                ' Spreadsheet cells whose definition has an Undefined save type produce no
                ' outputs.
                If lMtCellDef.SAVE_TP <> SaveType.Undefined Then
                    lResult.AddRange(GetSpreadSheetCellOutputStubs(aMethodCell, lMtCellDef))
                End If
            Next

            Return lResult

        End Function

        ''' <summary>
        ''' Output rows are matched on the key of the first cell only, so the callers must pass a
        ''' non-empty list of cells that all share one method.
        ''' </summary>
        Private Function GetMethodCellOutputs(aMethodCells As List(Of Stubs.MethodCellStub)) As List(Of RndvScMeCellOutput)

            Dim lFirstMethodCell As Stubs.MethodCellStub = aMethodCells.First
            ' Local() scans only entities already tracked by the context and sends no query to the
            ' database.
            Dim lFilteredMethodCells = (From x In Session.Context.RndvScMeCellOutput.Local() Where x.SC = lFirstMethodCell.SampleId.Value AndAlso x.PG = lFirstMethodCell.ParameterGroup.Value AndAlso x.PGNODE = lFirstMethodCell.ParameterGroupNode.Value AndAlso x.PA = lFirstMethodCell.Parameter.Value AndAlso x.PANODE = lFirstMethodCell.ParameterNode.Value AndAlso x.ME = lFirstMethodCell.Method.Value AndAlso x.MENODE = lFirstMethodCell.MethodNode.Value)

            If lFilteredMethodCells.Any Then
                ' When any tracked row matches, the database is not queried, so rows that exist
                ' only in the database are not included in the result.
                Return lFilteredMethodCells.ToList
            End If

            ' Fallback when nothing matching is tracked: the same key filter runs as a database
            ' query.
            Return (From x In Session.Context.RndvScMeCellOutput
                    Where x.SC = lFirstMethodCell.SampleId.Value AndAlso
                  x.PG = lFirstMethodCell.ParameterGroup.Value AndAlso
                  x.PGNODE = lFirstMethodCell.ParameterGroupNode.Value AndAlso
                  x.PA = lFirstMethodCell.Parameter.Value AndAlso
                  x.PANODE = lFirstMethodCell.ParameterNode.Value AndAlso
                  x.ME = lFirstMethodCell.Method.Value AndAlso
                  x.MENODE = lFirstMethodCell.MethodNode.Value).ToList
        End Function

#End Region

    End Class

End Namespace
