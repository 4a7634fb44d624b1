' Runs the chosen post actions for one cell that the user has just left in a method sent from the
' front end, and gathers their outcomes into one PostActionResult. ExecutePostActions is the entry
' point and works in a fixed order: calculation, then validation, then formatting, then a custom
' button or post-back function. A failed calculation ends the run early. Validation works on a
' JSON copy of the method, so its changes don't reach the caller's object. The custom functions
' run against a customization object with saving and data-layer sync turned off, and MergeResults
' reads back each cell's change set.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.MeasurementRanges
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Method
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.CustomFunctionTypes
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

Namespace Sample
    Public Class SampleMethodCellsPostAction
        Inherits BusinessObject

        ''' <summary>
        ''' Created on first use by MethodCells and then reused, so calculation and validation share
        ''' one SampleMethodCells bound to this Session.
        ''' </summary>
        Private mMethodCells As SampleMethodCells

        Private ReadOnly Property MethodCells As SampleMethodCells
            Get
                If mMethodCells Is Nothing Then mMethodCells = New SampleMethodCells(Session)
                Return mMethodCells
            End Get
        End Property

        Private ReadOnly Log As LorriVio.Logger.ILog
        Friend Sub New(aSession As ISession(Of RnDConnection), aLogger As ILog)
            MyBase.New(aSession)
            Log = aLogger
        End Sub

        ''' <summary>
        '''     Performs calculation, formatting and other post actions.
        ''' </summary>
        ''' <param name="aSelectedCellId">
        ''' Id of the cell which user have navigated from. This is the cell which value have been changed 
        ''' and for which all post actions will be executed.
        ''' </param>
        ''' <param name="aTargetCf">The version from which the post action has originated. Either English or Selected(Local)</param>
        ''' <param name="aMethod">Deserialized IMethod from JSON.</param>
        ''' <param name="aActions">Actions to perform.</param>
        ''' <returns>Calculation and other post actions results. Never returns null.</returns>
        Friend Function ExecutePostActions(aSelectedCellId As Decimal?, aTargetCf As String, aMethod As MethodFullDTO,
                                           aActions As PostActionType) As PostActionResult(Of MethodFullDTO)
            Dim calculationResult As CellCalculationResult
            Dim validationResult As IValidationResultDTO(Of MethodFullDTO)
            Dim formatResult As FormattedValueDTO
            Dim postActionResult As IMethod
            Dim buttonResult As IButtonResult
            Dim newValueF = False
            Dim newValueS = False

            Dim lCalculationResultDTO As New CalculationResultDTO
            ' Single throws if no cell, or more than one cell, carries the selected id; everything
            ' below reads and writes this same cell object inside aMethod.
            Dim selectedCell = aMethod.MethodCells.Single(Function(x) x.CellId = aSelectedCellId)

            'Reset to default value in case compilation is disabled
            If (aActions And PostActionType.Calculation) = PostActionType.Calculation Then

                ' Marked as performed before evaluating, so a Nothing result below is reported as
                ' an attempted but failed calculation.
                lCalculationResultDTO.WasPerformed = True

                calculationResult = MethodCells.EvaluateCalculationCell(aMethod, selectedCell.CellId)
                If calculationResult Is Nothing Then
                    lCalculationResultDTO.Succeeded = False
                Else
                    lCalculationResultDTO.Succeeded = True
                    ' ValueF is always overwritten, even with Nothing; ValueS and the raw value
                    ' are copied only when present. newValueF records that a raw value (ValueR)
                    ' came back, not ValueF.
                    selectedCell.ValueF = calculationResult.ValueF
                    If calculationResult.ValueS IsNot Nothing Then
                        newValueS = True
                        selectedCell.ValueS = calculationResult.ValueS

                    End If
                    If calculationResult.ValueR IsNot Nothing Then
                        newValueF = True
                        selectedCell.Value_R = calculationResult.ValueR
                    End If
                End If

            Else
                ' A skipped calculation counts as succeeded, so the early return below only fires
                ' when a calculation actually failed.
                lCalculationResultDTO.WasPerformed = False
                lCalculationResultDTO.Succeeded = True
            End If

            'Further computation is not required.
            If lCalculationResultDTO.WasPerformed And Not lCalculationResultDTO.Succeeded Then
                Return New PostActionResult(Of MethodFullDTO) With {
                    .CalculationResult = lCalculationResultDTO
                }
            End If

            If (aActions And PostActionType.Validation) = PostActionType.Validation Then
                ' Clone the MethodDto from Front end Because it validation alter the object MethodDto 
                Dim MethodDtoClone = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MethodFullDTO)(Newtonsoft.Json.JsonConvert.SerializeObject(aMethod))
                validationResult = MethodCells.Validate(aSelectedCellId, aTargetCf, MethodDtoClone)

            End If

            If (aActions And PostActionType.Format) = PostActionType.Format Then
                ' Check recently new calulation value.
                If newValueF Or newValueS Then
                    If newValueS Then
                        formatResult = New FormattedValueDTO With {.DecimalValue = calculationResult.ValueF, .StringValue = calculationResult.ValueS, .IsValid = True}
                    Else
                        formatResult = FormatValue(validationResult, aMethod, aSelectedCellId)
                    End If
                    If newValueF Then
                        formatResult.RawValue = calculationResult.ValueR
                    Else
                        formatResult.RawValue = calculationResult.ValueF
                    End If
                Else
                    ' With no new calculation values, cells linked to a Component go through
                    ' measurement ranges using the ValueF of their dilution cell; all other cells
                    ' use FormatValue. If the Format flag is not set, formatResult stays Nothing.
                    If selectedCell.Component IsNot Nothing Then
                        Dim fixedDilutionValue = GetDilutionValue(aMethod, selectedCell.Dilution)
                        formatResult = New MeasurementRanges.MeasurementRanges(Session).HandleMeasurementRanges(selectedCell.ValueF, fixedDilutionValue, selectedCell)
                    Else
                        formatResult = FormatValue(validationResult, aMethod, aSelectedCellId)
                    End If

                End If
            End If
            ' The button path needs both the PostAction flag and a Button cell. In every other
            ' case, including when the flag is absent, ExecutePostAction still runs whenever the
            ' cell names a post action function.
            If (aActions And PostActionType.PostAction) = PostActionType.PostAction AndAlso selectedCell.CellType = CellType.Button Then
                buttonResult = ExecuteButtonAction(aMethod, selectedCell)

                If buttonResult IsNot Nothing Then
                    ' The button's parent method becomes the post action result, so its cell
                    ' change sets are merged in the same way as a normal post-back.
                    postActionResult = buttonResult.ButtonParent
                End If

            Else
                postActionResult = ExecutePostAction(aMethod, selectedCell)
            End If
            Dim result = MergeResults(validationResult, postActionResult, formatResult, lCalculationResultDTO)
            If buttonResult IsNot Nothing Then
                ' Arguments is copied with ?. so a button result without arguments gives an
                ' argument list of Nothing.
                result.ButtonResult = New ButtonResultDTO With {
                    .Arguments = buttonResult.Arguments?.Select(Function(arg) New ButtonResultArgumentDTO() With {
                        .Name = arg.Name, .Value = arg.Value
                    }).ToList(),
                    .FunctionName = buttonResult.FunctionName,
                    .StandardAction = buttonResult.StandardAction
                }
            End If
            Return result
        End Function

        ''' <summary>
        ''' Returns the ValueF of the dilution cell, or Nothing when no dilution cell id is given or
        ''' no cell in the method has that id.
        ''' </summary>
        Public Function GetDilutionValue(aMethodFromFrontEnd As MethodFullDTO, aDilutionCellId As Decimal?) As Double?
            If aDilutionCellId Is Nothing Then Return Nothing
            Dim fixedDilutionCell = aMethodFromFrontEnd.MethodCells.FirstOrDefault(Function(x) x.CellId = aDilutionCellId)
            If fixedDilutionCell IsNot Nothing Then Return fixedDilutionCell.ValueF
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing when the cell has no function name or the name resolves to no
        ''' IButtonActionFunction; otherwise returns what the custom code returns.
        ''' </summary>
        Private Function ExecuteButtonAction(aMethod As MethodFullDTO, aTriggerCell As MethodCellHeaderDTO) As IButtonResult
            If String.IsNullOrWhiteSpace(aTriggerCell.PostActionFunction) Then Return Nothing
            Dim lResult As IButtonResult = Nothing
            Dim buttonAction = CustomFunctionResolver.GetCustomFunction(Of IButtonActionFunction)(aTriggerCell.PostActionFunction)

            If buttonAction IsNot Nothing Then

                Try
                    Dim iCalMethod = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aMethod), IMethod)
                    ' Single throws inside the Try when the trigger cell is missing, so that case
                    ' also surfaces as the BusinessException below.
                    Dim iCalMethodCell As IMethodCell = iCalMethod.MethodCells.Single(Function(aMeCell) aMeCell.Cell = aTriggerCell.CellId)


                    ' Saving and data-layer sync are switched off so the custom code only changes
                    ' objects in memory. Change tracking is switched on so MergeResults can read
                    ' each cell's ChangeSet.
                    Session.SaveChangesDisabled = True
                    DirectCast(iCalMethod, ISynchronizable).DataLayerSyncronizationEnabled = False
                    For Each lMeCell As IHasChangeTracking In iCalMethod.MethodCells.Cast(Of IHasChangeTracking)()
                        lMeCell.ChangeTrackingEnabled = True
                        DirectCast(lMeCell, ISynchronizable).DataLayerSyncronizationEnabled = False
                    Next
                    ' The stopwatch scope wraps only the custom code call, so conversion and setup
                    ' time are not counted.
                    Using lMonitor = New CustomCodeStopwatchScope(Session, buttonAction)
                        lResult = buttonAction.Execute(iCalMethodCell, iCalMethod)
                    End Using

                Catch ex As Exception
                    ' The original exception is only logged; the caller receives a
                    ' BusinessException built from the translated "CustomFunctionMethodCell" text.
                    Dim errorMessage = String.Format("Custom function invocation MethodCellsCalculationPostBack of type '{0}' failed!", GetType(ICustomFunctionCalculationWithContext).Name)
                    Log.[Error](errorMessage, ex)
                    Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionMethodCell"), GetType(ICustomFunctionCalculationWithContext).Name))
                End Try
            End If
            Return lResult
        End Function
        ''' <summary>
        ''' Execute a post action method
        ''' </summary>
        Private Function ExecutePostAction(aMethod As MethodFullDTO, aTriggerCell As MethodCellHeaderDTO) As IMethod
            ' Returns Nothing when no function name is set or it resolves to no
            ' ICustomFunctionCalculationPostBack.
            If String.IsNullOrWhiteSpace(aTriggerCell.PostActionFunction) Then Return Nothing
            Dim lResult As IMethod = Nothing
            Dim lValueList = New MethodCellValueList(Session)
            Dim postAction As ICustomFunctionCalculationPostBack = CustomFunctionResolver.GetCustomFunction(Of ICustomFunctionCalculationPostBack)(aTriggerCell.PostActionFunction)
            If postAction IsNot Nothing Then

                Try
                    lResult = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aMethod), IMethod)
                    ' Before the custom code runs, drop-down and list-box cells get their value
                    ' lists filled from the stored cell definition, looked up by method ID,
                    ' version and cell. Cells with no stored definition keep the value list they
                    ' already have.
                    Dim methodCells = lResult.MethodCells.Where(Function(x) x.CellType = CellType.DropDownList OrElse x.CellType = CellType.ListBox).ToList()
                    For Each methodCell As IMethodCell In methodCells
                        Dim cell = Session.Context.RndvMtCell.FindFast(Session.Context, aMethod.ID, aMethod.Version, methodCell.Cell)
                        If cell IsNot Nothing Then
                            Dim lookUp = cell.LOOK_UP_PTR_MTCELL
                            Dim valuList = lValueList.FillValueList(cell, lValueList.GetValueListType(lookUp), Nothing, cell.FORMAT, False, False)
                            DirectCast(methodCell, IHasValueList).ValueList = New List(Of IValueListItem)(valuList)
                        End If
                    Next
                    Dim iCalMethodCell As IMethodCell = lResult.MethodCells.Single(Function(aMeCell) aMeCell.Cell = aTriggerCell.CellId)

                    ' Same setup as the button path: changes stay in memory and are tracked per
                    ' cell for MergeResults.
                    Session.SaveChangesDisabled = True
                    DirectCast(lResult, ISynchronizable).DataLayerSyncronizationEnabled = False
                    For Each lMeCell As IHasChangeTracking In lResult.MethodCells.Cast(Of IHasChangeTracking)()
                        lMeCell.ChangeTrackingEnabled = True
                        DirectCast(lMeCell, ISynchronizable).DataLayerSyncronizationEnabled = False
                    Next
                    Using lMonitor = New CustomCodeStopwatchScope(Session, postAction)
                        postAction.Execute(iCalMethodCell, lResult)
                    End Using

                Catch ex As Exception
                    Dim errorMessage = String.Format("Custom function invocation MethodCellsCalculationPostBack of type '{0}' failed!", GetType(ICustomFunctionCalculationWithContext).Name)
                    Log.[Error](errorMessage, ex)
                    Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionMethodCell"), GetType(ICustomFunctionCalculationWithContext).Name))
                End Try
            End If
            ' Holds the changed customization object when a post-back function ran, and Nothing
            ' when none was resolved.
            Return lResult
        End Function

        ''' <summary>
        ''' Prefers the cell from the validated copy, so formatting sees values as validation left
        ''' them. Formatted values are written back into whichever header was chosen, and only when
        ''' the formatter reports the value as valid.
        ''' </summary>
        Private Function FormatValue(aValidationResult As IValidationResultDTO(Of MethodFullDTO),
                                     aMethod As MethodFullDTO, aSelectedCellId As Decimal?) As FormattedValueDTO
            Dim cellHeader As MethodCellHeaderDTO

            If aValidationResult IsNot Nothing AndAlso aValidationResult.ValidatedInstance IsNot Nothing Then
                cellHeader = aValidationResult.ValidatedInstance.MethodCells.First(Function(x) x.CellId = aSelectedCellId)
            Else
                cellHeader = aMethod.MethodCells.First(Function(x) x.CellId = aSelectedCellId)
            End If
            Dim formatResult = New ValueFormatter(Session).FormatResult(cellHeader.ValueF, cellHeader.ValueS,
                                                                        cellHeader.Format)

            'Original value is valid, so copy values to a method
            If formatResult.IsValid Then
                ' A DecimalValue of Nothing keeps the current ValueF. Otherwise the decimal is
                ' converted to Double, so for example DecimalValue 3.10 stores ValueF 3.1, while
                ' ValueS takes StringValue as it is.
                cellHeader.ValueF = If(formatResult.DecimalValue Is Nothing, cellHeader.ValueF,
                                        If(formatResult.DecimalValue Is Nothing, Nothing, Convert.ToDouble(formatResult.DecimalValue.GetValueOrDefault)))
                cellHeader.ValueS = formatResult.StringValue
            End If
            Return formatResult
        End Function

        Private Shared Function MergeResults(aValidationResult As IValidationResultDTO(Of MethodFullDTO),
                                             aPostActionResult As IMethod,
                                             aFormatResult As FormattedValueDTO, lCalculationResultDTO As [CalculationResultDTO]) As PostActionResult(Of MethodFullDTO)
            ' Builds the response without changing any input. Validation, format and calculation
            ' results are attached as they come, so any of the first two may be Nothing.
            Dim result = New PostActionResult(Of MethodFullDTO)
            If aPostActionResult IsNot Nothing Then
                ' Maps each changed cell's id to its ChangeSet. Cells with an empty ChangeSet are
                ' left out, and Result stays unset when no cell changed.
                Dim resultDictionary = New Dictionary(Of Decimal, Dictionary(Of String, Object))()
                For Each methodCell As IMethodCell In aPostActionResult.MethodCells
                    Dim changing As IHasChangeTracking = methodCell
                    If changing.ChangeSet.Count > 0 Then
                        resultDictionary(methodCell.Cell.Value) = changing.ChangeSet
                    End If
                Next
                If resultDictionary.Count > 0 Then result.Result = resultDictionary
            End If


            result.ValidationResult = aValidationResult
            result.FormatResult = aFormatResult
            result.CalculationResult = lCalculationResultDTO
            Return result
        End Function
    End Class
End Namespace
