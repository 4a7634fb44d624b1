' Resolves the component names in spreadsheet measurement-range requests to component ids, then
' evaluates a measurement range for each entry that has an id. The cell overload takes the sheet
' off the method cell and builds the request data with an evaluator. It then runs the DTO
' overload, restores the sheet and maps results and values back through the helper. The DTO
' overload matches names against the component view and against the equipment and method
' measurement-range tables, and collects a translated error listing names that are unknown or not
' assigned. The measurement-range calculator is created on first use and shares this object's
' session.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.MeasurementRanges
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Model.EF

Namespace SpreadSheet
    Public Class SpreadSheetMeasurementRanges
        Inherits BusinessObject
        Implements ISpreadSheetMeasurementRanges

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function HandleMeasurementRanges(ByVal aData As SpreadSheetMeasurementRangesDTO) As SpreadSheetMeasurementRangesDTO Implements ISpreadSheetMeasurementRanges.HandleMeasurementRanges
            ' A null request gives back null rather than a DTO carrying an error.
            If aData Is Nothing Then Return Nothing
            Dim lError As String = Nothing
            ' GetComponents can return True and also set an error, so the error is copied onto the
            ' evaluated result as well as onto the failure DTO.
            If Me.GetComponents(aData, lError) Then
                Dim lReturn As SpreadSheetMeasurementRangesDTO = Me.EvaluateMeasurementRanges(aData)
                lReturn.Error = lError
                Return lReturn
            End If

            Return New SpreadSheetMeasurementRangesDTO With {.Error = lError}
        End Function

        Public Sub HandleMeasurementRanges(ByVal aCell As MethodCellHeaderDTO, ByVal aHelper As IUnilinkSpreadSheetMeasurementRangesHelper) Implements ISpreadSheetMeasurementRanges.HandleMeasurementRanges
            Dim lOriginalSheet As SpreadSheetDTO = aCell.SpreadSheet
            ' The sheet is detached while GetData and the evaluation run and put back before
            ' mapping, so those steps see the cell without its sheet.
            aCell.SpreadSheet = Nothing
            Dim lEvaluator As New SpreadSheetMeasurementRangesEvaluator(lOriginalSheet)
            Dim lResult As SpreadSheetMeasurementRangesDTO = Me.HandleMeasurementRanges(lEvaluator.GetData(aCell))

            aCell.SpreadSheet = lOriginalSheet
            lEvaluator.MapMeasurementRanges(lResult, lOriginalSheet, aHelper)

            'Map values if evaluable
            aHelper.MapValues(lOriginalSheet)
        End Sub

        ''' <summary>
        ''' Results are keyed by each entry's key, and entries without a component id get no result.
        ''' </summary>
        Private Function EvaluateMeasurementRanges(ByVal aData As SpreadSheetMeasurementRangesDTO) As SpreadSheetMeasurementRangesDTO
            Dim lMethodCell As MethodCellHeaderDTO = aData.Context
            Dim lResult As New Dictionary(Of Integer, RnD.Common.Model.FormattedValueDTO)
            Dim lReturn As New SpreadSheetMeasurementRangesDTO With {.Result = lResult}

            For Each lData In aData.Data
                Dim lValue As MeasurementRangesData = lData.Value
                If lValue.ComponentId.HasValue Then
                    ' The shared context cell is overwritten for every entry before the call, so
                    ' after the loop it holds the last evaluated entry's component.
                    lMethodCell.Component = lValue.ComponentId
                    lResult.Add(lData.Key, Me.MeasurementRanges.HandleMeasurementRanges(lValue.Value, lValue.Dilution, lMethodCell))
                End If
            Next

            Return lReturn
        End Function

        ''' <summary>
        ''' Only entries before the first one that already has an id are collected for name lookup.
        ''' For entries A (no id), B (id 7), C (no id), only "A" is resolved, and the function
        ''' returns True because of B. If nothing needs resolving, the error stays Nothing.
        ''' </summary>
        Private Function GetComponents(ByVal aData As SpreadSheetMeasurementRangesDTO, ByRef aError As String) As Boolean
            Dim lComps As New List(Of String)
            Dim lHasComp As Boolean = False
            For Each lData In aData.Data
                Dim lValue As MeasurementRangesData = lData.Value
                If lValue.ComponentId.HasValue Then
                    lHasComp = True
                    Exit For
                End If
                lComps.Add(lValue.Component)
            Next

            If Not lComps.Count.Equals(0) Then
                lComps = lComps.Distinct.ToList
                Dim lResult As ComponentResolveResult = Me.ResolveComponent(lComps, aData.Context)
                If lResult.NotAssigned.Count > 0 Then
                    aError = String.Format(Me.GetTranslatedException("ComponentsNotAssigned"), String.Join(", ", lResult.NotAssigned))
                End If
                ' Found stays Nothing when no name passed the assignment check, so then only an
                ' entry that already had an id can make the result True.
                If lResult.Found IsNot Nothing AndAlso lResult.Found.Count > 0 Then
                    lHasComp = True
                    For Each lData In aData.Data
                        Dim lNetFileCompId As Decimal
                        ' Entries whose name is not in Found keep an empty id and are skipped
                        ' during evaluation.
                        If lResult.Found.TryGetValue(lData.Value.Component, lNetFileCompId) Then lData.Value.ComponentId = lNetFileCompId
                    Next
                End If
            End If

            Return lHasComp
        End Function

        Private Class ComponentResolveResult
            Public FoundComponents As List(Of RnD.BusinessLayer.Interfaces.Model.ComponentDTO)
            Public NotAssigned As List(Of String)
            Public Found As Dictionary(Of String, Decimal)
        End Class

        ''' <summary>
        ''' A name is accepted only if its component id appears in the equipment ranges (checked
        ''' only when both equipment and its version are set) or in the ranges of the cell's method
        ''' and version. For names X, Y and Z, where X and Y exist with ids 1 and 2 and only id 1
        ''' has a range, NotAssigned is Z and Y and Found is X mapped to 1.
        ''' </summary>
        Private Function ResolveComponent(ByVal components As List(Of String), ByVal aCell As MethodCellHeaderDTO) As ComponentResolveResult
            Dim lReturn As New ComponentResolveResult With {.NotAssigned = New List(Of String)}
            Dim lFoundComps As List(Of ComponentDTO) = (From x In Me.Session.Context.RndvCp
                                                       Where components.Contains(x.SHORT_DESC)
                                                       Select New RnD.BusinessLayer.Interfaces.Model.ComponentDTO With {
                                                          .ID = x.CP,
                                                          .ComponentName = x.SHORT_DESC
                                                      }).ToList

            If Me.NoComponentsFound(components, lFoundComps, lReturn) Then Return lReturn
            Dim lFoundCompsIds As List(Of Decimal) = lFoundComps.Select(Function(x) x.ID.Value).ToList
            Dim lComps As New List(Of Decimal)
            If aCell.Equipment IsNot Nothing AndAlso aCell.EquipmentVersion IsNot Nothing Then
                lComps = (From x In Me.Session.Context.RndvEqMr
                    Where x.EQ.Equals(aCell.Equipment.Value) AndAlso x.VERSION.Equals(aCell.EquipmentVersion.Value)
                    Select x.CP).ToList
            End If
            ' The cell's Method and Version must both have values here.
            lComps.AddRange((From x In Me.Session.Context.RndvMtMr
                             Where x.MT.Equals(aCell.Method.Value) AndAlso x.VERSION.Equals(aCell.Version.Value)
                             Select x.CP).ToList)
            lComps = lComps.Distinct.ToList
            ' These are ids of components that exist but have no range for this equipment or
            ' method.
            Dim lRestComps As List(Of Decimal) = lFoundCompsIds.Except(lComps).ToList
            If lRestComps.Count > 0 Then
                lReturn.NotAssigned.AddRange((From x In lFoundComps
                                              Where lRestComps.IndexOf(x.ID.Value) > -1
                                              Select x.ComponentName).ToList)
            End If

            If lComps.Count > 0 Then
                lReturn.Found = lFoundComps.Where(
                    Function(x)
                        Return lComps.IndexOf(x.ID.Value) > -1
                    End Function).ToDictionary(Function(x) x.ComponentName, Function(x) x.ID.Value)
            End If

            Return lReturn
        End Function

        ''' <summary>
        ''' Replaces NotAssigned with the names that matched no component record and returns True
        ''' only when no name matched at all.
        ''' </summary>
        Private Shared Function NoComponentsFound(ByVal components As List(Of String), ByVal foundComps As IReadOnlyCollection(Of ComponentDTO), ByVal result As ComponentResolveResult) As Boolean
            Dim lResolvedComps As List(Of String) = foundComps.Select(Function(x) x.ComponentName).ToList
            result.NotAssigned = components.Where(Function(x) lResolvedComps.IndexOf(x).Equals(-1)).ToList
            Return lResolvedComps.Count.Equals(0)
        End Function

        Dim mMeasurementRanges As RnD.BusinessLayer.EF.MeasurementRanges.MeasurementRanges
        Private ReadOnly Property MeasurementRanges As RnD.BusinessLayer.EF.MeasurementRanges.MeasurementRanges
            Get
                If mMeasurementRanges Is Nothing Then mMeasurementRanges = New MeasurementRanges.MeasurementRanges(Me.Session)
                Return mMeasurementRanges
            End Get
        End Property
    End Class
End Namespace
