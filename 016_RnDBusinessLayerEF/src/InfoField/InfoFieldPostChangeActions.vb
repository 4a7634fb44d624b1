' Runs the server-side work that follows edits to the fields of one info card. Execute sorts the
' post actions and seeds one result per action Id. It then writes the posted values into a card
' graph that is deserialized once and shared. After that it runs the simple-calculation,
' calculation, validation, format, fill-related-fields and quantity-calculation stages in that
' fixed order, skipping any stage that no action needs. The stages pass data through shared state:
' the Result entries, the old-value dictionaries that validations read, and the calculated cells
' that formatting reads. The nested IObjectWithValue adapters let every stage read and write grid,
' component, BOM item, BOM header and plain field values in one way, most of them by reflection on
' a property name.
Imports System.Globalization
Imports System.Reflection
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF

Namespace InfoField
Partial Public Class InfoFieldPostChangeActions
    Inherits BusinessObject

#Region "Constants"

    ''' <summary>
    ''' Key looked up in a card-level change set. When it is present, its value is cast to
    ''' ThreeState and the whole card change set is returned under key -1 next to the per-field
    ''' changes.
    ''' </summary>
    Private Shared ReadOnly mIsProtected_STR As String = "IsProtected"

#End Region


#Region "Private class properties"

    ''' <summary>
    ''' The post actions to run, with the card's parent and the sheet variables.
    ''' </summary>
    Friend Property PostActionCollection As InfoFieldPostActionCollectionDTO

    ''' <summary>
    ''' One result per post action, by post action Id.
    ''' </summary>
    Private ReadOnly Property Result As New InfoFieldPostActionResults

    ''' <summary>
    ''' The calculated cells by post action Id, kept so that their values can be formatted.
    ''' </summary>
    Private ReadOnly Property CellsToFormat As New Dictionary(Of Integer, IHasNumericAndStringValue)

    Private mInfoField As InfoField

    ''' <summary>
    ''' Created on first use with this object's Session and then reused, so every validation call in
    ''' one Execute run goes through the same InfoField business object.
    ''' </summary>
    Private ReadOnly Property InfoField As InfoField
        Get
            If mInfoField Is Nothing Then mInfoField = New InfoField(Session)
            Return mInfoField
        End Get
    End Property

    Private mInfoCard As RnD.BusinessLayer.EF.InfoCard.InfoCard

    ''' <summary>
    ''' Created on first use with this object's Session and then reused by the quantity calculations
    ''' and every fill-related-fields call in the run.
    ''' </summary>
    Private ReadOnly Property InfoCard As RnD.BusinessLayer.EF.InfoCard.InfoCard
        Get
            If mInfoCard Is Nothing Then mInfoCard = New RnD.BusinessLayer.EF.InfoCard.InfoCard(Session)
            Return mInfoCard
        End Get
    End Property

    Private mInfoCardParent As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards

    ''' <summary>
    ''' Deserialized once from the text of PostActionCollection.InfoCardParent and then cached.
    ''' Every stage works on this one object graph, so values written by SetInfoFieldNewValues or
    ''' FormatValue are what later calculations, validations and fill-related calls see. The same
    ''' instance is also passed to those calls as the card's parent.
    ''' </summary>
    Private ReadOnly Property InfoCardParent As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards
        Get
            If mInfoCardParent Is Nothing Then _
                mInfoCardParent = PostActionCollection.InfoCardParent.ToString().Deserialize(Of RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards)()
            Return mInfoCardParent
        End Get
    End Property

    Private mInfoCardDTO As InfoCardFullDTO

    ''' <summary>
    ''' The first card of the deserialized parent. GetInfoFieldFor and EvaluateCalculations search
    ''' its InfoFields, so every edited field must belong to InfoCards(0) of the parent.
    ''' </summary>
    Private ReadOnly Property InfoCardDTO As InfoCardFullDTO
        Get
            If mInfoCardDTO Is Nothing Then mInfoCardDTO = InfoCardParent.InfoCards(0)
            Return mInfoCardDTO
        End Get
    End Property

#End Region

#Region "Public class methods"

    ''' <summary>
    ''' Needs PostActionCollection to be set first. Exceptions caught inside the validation, format
    ''' and post-action stages only mark that action Failed. An exception from ordering, value
    ''' writing, either calculation stage, or a non-business error in quantity calculation leaves
    ''' Execute without returning a Result.
    ''' </summary>
    Friend Function Execute() As InfoFieldPostActionResults
        ' Sorting first makes every later loop, and so the order of writes into the shared card,
        ' follow InfoCardNodeNumber. LINQ OrderBy is stable, so actions with equal node numbers
        ' keep their incoming order.
        OrderPostActionsByNodeNumber()

        ' Must come before every other stage, because each of them reads or updates Result.Results
        ' by post action Id and expects an entry for every action.
        BuildEmptyResults()
        ' New values are written only when some action needs validation, a post action or a
        ' quantity calculation. With nothing but formats and calculations, the card keeps its
        ' current values and the old-value dictionaries stay empty; EvaluateValidations is the one
        ' reader of those dictionaries, and it does not run then.
        If Not HasOnlyFormatAndCalculation() Then
            SetInfoFieldNewValues()
        End If

        ' The calculation stages fill CellsToFormat and each CalculationResult, and validation
        ' fills ValidationResult. EvaluateFormats reads all three, so it must stay after them.
        If HasAnySimpleCalculation() Then EvaluateSimpleCalculations()
        If HasAnyCalculation() Then EvaluateCalculations()
        If HasAnyValidation() Then EvaluateValidations()
        If HasAnyFormatValue() Then EvaluateFormats()
        ' Fill-related-fields and quantity calculations come last and work on the card as left by
        ' the writes above, including values FormatValue wrote back during the format stage.
        If HasAnyPostAction() Then EvaluatePostActions()
        If HasAnyQuantityCalculation() Then EvaluateQuantityCalculations()
        Return Result
    End Function

#End Region

#Region "Private class methods"

    ''' <summary>
    ''' Replaces PostActions with a new sorted List, so later code that enumerates
    ''' PostActionCollection.PostActions sees the sorted order.
    ''' </summary>
    Private Sub OrderPostActionsByNodeNumber()
        PostActionCollection.PostActions _
            = PostActionCollection.PostActions _
                .OrderBy(Function(x)
                             Return x.InfoCardNodeNumber
                         End Function) _
                .ToList()
    End Sub

    ''' <summary>
    ''' Constructs the Result with a calculation status for each post action that is not performed and succeeded.
    ''' </summary>
    Private Sub BuildEmptyResults()
        ' Every action starts with WasPerformed False and Succeeded True. An action that no
        ' calculation stage touches therefore reads as not performed rather than failed.
        For Each postAction In PostActionCollection.PostActions
            'build a result for each action, with a flag whether it needs to be done, or is set to succeeded already
            Dim lCalculationSatus As New CalculationResultDTO
            lCalculationSatus.WasPerformed = False
            lCalculationSatus.Succeeded = True

            Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(postAction)

            If lInfoField IsNot Nothing Then
                ' A BOM field gets a BomPostActionResult whenever any action in the whole
                ' collection needs a quantity calculation, not just this one.
                ' EvaluateQuantityCalculations casts the BOM entries to BomPostActionResult, and
                ' that cast depends on this choice.
                If lInfoField.DisplayType = DisplayType.BillOfMaterial AndAlso HasAnyQuantityCalculation() Then
                    Result.Results.Add(postAction.Id, New BomPostActionResult With {.CalculationResult = lCalculationSatus})
                Else
                    Result.Results.Add(postAction.Id, New PostActionResult With {.CalculationResult = lCalculationSatus})
                End If
            Else
                ' An action without an InfoFieldNodeNumber has no field and gets a plain
                ' PostActionResult.
                Result.Results.Add(postAction.Id, New PostActionResult With {.CalculationResult = lCalculationSatus})
            End If

        Next
    End Sub

    ''' <summary>
    ''' Pre-edit numeric and string values keyed by post action Id (an Integer widened to Decimal).
    ''' SetInfoFieldNewValues fills them for grid, component, BOM item and plain field cells, and
    ''' the validation calls receive them as the old values.
    ''' </summary>
    Private CellOldValues As New Dictionary(Of Decimal, Double?)
    Private CellOldStringValues As New Dictionary(Of Decimal, String)
    ''' <summary>
    ''' A separate store for BOM header field edits. ValidateBomField reads these instead of the
    ''' cell dictionaries when the action has no BomItemNumber.
    ''' </summary>
    Private BomHeaderFieldOldValues As New Dictionary(Of Decimal, Double?)
    Private BomHeaderFieldOldStringValues As New Dictionary(Of Decimal, String)

    ''' <summary>
    ''' For each action with a field, builds an adapter for the edited cell, records its current
    ''' values under the action Id, then writes the posted values into the shared card. The values
    ''' are recorded before SetValue, so they are the pre-edit ones. A repeated action Id makes
    ''' Dictionary.Add throw.
    ''' </summary>
    Private Sub SetInfoFieldNewValues()
        For Each postAction In PostActionCollection.PostActions
            Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(postAction)
            ' Actions without an info field node number write and record nothing.
            If lInfoField Is Nothing Then Continue For

            Select Case lInfoField.DisplayType
                Case DisplayType.ParameterProfileGrid
                    ' A grid edit needs the parameter sequence to find its row. Without one,
                    ' nothing is written or recorded for this action.
                    If Not postAction.ParameterSequence.HasValue Then
                        Continue For
                    End If

                    Dim cellValue As IObjectWithValue = Nothing
                    ' First throws when no parameter in the spec set has the given sequence.
                    Dim parameter As ParameterPPSGFullDTO = _
                        lInfoField.ParameterSpecSetGrid.SpecSet.Where(Function(x) x.Sequence = _
                                                                postAction.ParameterSequence.Value).First()
                    ' An attribute Id selects an attribute of the parameter, which holds only a
                    ' string. Otherwise ParameterProperty names the cell. With neither set,
                    ' cellValue stays Nothing and the action is skipped.
                    If postAction.AttributeID.HasValue Then
                        cellValue = New PPGridAttributeCellValue(parameter.Attributes.First(Function(x) x.ID.Value = postAction.AttributeID.Value), postAction.ParameterSequence.Value)
                    ElseIf Not String.IsNullOrEmpty(postAction.ParameterProperty) Then
                        cellValue = New PPGridCellValue(parameter, postAction.ParameterProperty)
                    End If

                    If cellValue Is Nothing Then Continue For

                    CellOldValues.Add(postAction.Id, cellValue.ValueF)
                    CellOldStringValues.Add(postAction.Id, cellValue.ValueS)
                    ' Grid cells take the new values from the action itself. Component and BOM
                    ' item edits take them from their change DTOs instead.
                    cellValue.SetValue(postAction.DecimalValue, postAction.StringValue)
                Case DisplayType.ComponentList
                    ' Only AddComponent actions write a cell value here. Any other component list
                    ' action writes and records nothing in this stage.
                    If postAction.ComponentListAction Is Nothing OrElse postAction.ComponentListAction.Type <> ComponentListActionType.AddComponent Then
                        Continue For
                    End If

                    ' Only the first modified component is applied. Its Identifier picks the
                    ' component, and its AttributeID or Property picks the cell.
                    Dim changesToApply As ComponentChangeDTO = postAction.ComponentListAction.ModifiedComponents.First()

                    Dim cellValue As IObjectWithValue = Nothing

                    Dim component As ComponentFullDTO = lInfoField.ComponentList.Components.Where(Function(x) x.Identifier = changesToApply.Identifier.Value).First()

                    ' Whether the cell is an attribute or a property is decided by the action's
                    ' AttributeID, while the attribute itself is looked up with the change DTO's
                    ' AttributeID.
                    If postAction.AttributeID.HasValue Then
                        cellValue = New SpecificationComponentAttributeCellValue(component.Attributes.First(Function(x) x.ID.Value = changesToApply.AttributeID.Value), changesToApply.Identifier.Value)
                    Else
                        cellValue = New SpecificationComponentCellValue(component, changesToApply.Property)
                    End If

                    CellOldValues.Add(postAction.Id, cellValue.ValueF)
                    CellOldStringValues.Add(postAction.Id, cellValue.ValueS)
                    cellValue.SetValue(changesToApply.DecimalValue, changesToApply.StringValue)
                Case DisplayType.BillOfMaterial
                    ' An item cell edit applies its value to one BOM item, a header cell edit to
                    ' a header field. Any other BOM action type writes nothing and records no old
                    ' value.
                    If postAction.BomAction IsNot Nothing AndAlso postAction.BomAction.Type = BomActionType.BomItemCellEdit Then
                        ' Only the first modified BOM item is applied. Its Identifier is matched
                        ' against ItemNumber, and First throws if no item matches.
                        Dim bomItemAction As BomItemChangeDTO = postAction.BomAction.ModifiedBomItems.First()

                        Dim bomItem As BillOfMaterialItemFullDTO = lInfoField.BillOfMaterial.BomItems.Where(Function(x) x.ItemNumber = bomItemAction.Identifier.Value).First()

                        Dim cellValue As IObjectWithValue
                        If postAction.AttributeID.HasValue Then
                            ' The attribute lookup uses the change DTO's AttributeID. The adapter
                            ' is given the action's BomItemNumber, which must therefore have a
                            ' value whenever AttributeID does.
                            cellValue = New SpecificationBomItemAttributeCellValue(bomItem.Attributes.First(Function(x) x.ID.Value = bomItemAction.AttributeID.Value), postAction.BomItemNumber.Value)
                        Else
                            cellValue = New SpecificationBomItemCellValue(bomItem, bomItemAction.Property)
                        End If

                        CellOldValues.Add(postAction.Id, cellValue.ValueF)
                        CellOldStringValues.Add(postAction.Id, cellValue.ValueS)
                        cellValue.SetValue(bomItemAction.DecimalValue, bomItemAction.StringValue)
                    ElseIf postAction.BomAction IsNot Nothing AndAlso postAction.BomAction.Type = BomActionType.BomHeaderCellEdit Then
                        'This is only a bomheaderUpdate
                        Dim changesToApply As BomHeaderChangeDTO = postAction.BomAction.ModifiedBomHeader

                        ' A header edit takes the property name from the action's BomProperty and
                        ' the values from ModifiedBomHeader. Its old values go to the header
                        ' dictionaries that ValidateBomField reads.
                        Dim cellValue As IObjectWithValue = New SpecificationBomHeaderFieldValue(lInfoField.BillOfMaterial, postAction.BomProperty)

                        BomHeaderFieldOldValues.Add(postAction.Id, cellValue.ValueF)
                        BomHeaderFieldOldStringValues.Add(postAction.Id, cellValue.ValueS)
                        cellValue.SetValue(changesToApply.DecimalValue, changesToApply.StringValue)
                    End If
                Case DisplayType.SpreadsheetSize
                    'there are no info fields associated with this control
                    Continue For
                Case Else
                    ' Every other display type is a plain field whose value sits in InfoFieldValue
                    ' and InfoFieldValueF on the field DTO itself.
                    Dim cellValue As InfoFieldValue = New InfoFieldValue(lInfoField)

                    CellOldValues.Add(postAction.Id, cellValue.ValueF)
                    CellOldStringValues.Add(postAction.Id, cellValue.ValueS)
                    cellValue.SetValue(postAction.DecimalValue, postAction.StringValue)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' True when no action needs a post action, validation or quantity calculation, including when
    ''' the list is empty. The non-short-circuit Or runs all three checks for each action.
    ''' </summary>
    Private Function HasOnlyFormatAndCalculation() As Boolean
        Return Not PostActionCollection.PostActions.Any(Function(x) x.PostActionNeeded() Or x.ValidationNeeded() _
        Or x.QuantityCalcualtionNeeded())
    End Function

    ''' <summary>
    ''' This and the checks below each scan the whole list, so one matching action is enough to run
    ''' its stage for the collection. The stage itself then filters per action.
    ''' </summary>
    Private Function HasAnyCalculation() As Boolean
        Return PostActionCollection.PostActions.Any(Function(x) x.CalculationNeeded())
    End Function

    Private Function HasAnySimpleCalculation() As Boolean
        Return PostActionCollection.PostActions.Any(Function(x) x.SimpleCalculationNeeded())
    End Function

    Private Function HasAnyFormatValue() As Boolean
        Return PostActionCollection.PostActions.Any(Function(x) x.FormatNeeded())
    End Function

    Private Function HasAnyPostAction() As Boolean
        Return PostActionCollection.PostActions.Any(Function(x) x.PostActionNeeded())
    End Function


    ''' <remarks>Called in cases when button with quantity calculations are clicked. </remarks>
    Private Function HasAnyQuantityCalculation() As Boolean
        Return PostActionCollection.PostActions.Any(Function(x) x.QuantityCalcualtionNeeded())
    End Function

    Private Function HasAnyValidation() As Boolean
        Return PostActionCollection.PostActions.Any(Function(x) x.ValidationNeeded())
    End Function

    ''' <summary>
    ''' Gets the info field Dto for a postaction
    ''' </summary>
    Private Function GetInfoFieldFor(lPostAction As PostActionDTO) As InfoFieldFullDTO
        ' A field is identified by the pair of node number and ID. The non-short-circuit And reads
        ' InfoFieldID.Value as well, so an action with a node number must also carry an ID. First
        ' throws InvalidOperationException when no field of InfoCardDTO matches, instead of
        ' returning Nothing.
        If lPostAction.InfoFieldNodeNumber.HasValue Then
            Return InfoCardDTO.InfoFields.First(Function(x) x.InfoFieldNodeNumber.Value = lPostAction.InfoFieldNodeNumber.Value _
                          And x.ID.Value = lPostAction.InfoFieldID.Value)
        Else
            Return Nothing
        End If
    End Function

#Region "calculations"

    ''' <summary>
    ''' Evaluates formulas that see only the sheet variables sent with the collection and the other
    ''' simple cells, not the card's info fields. This is unlike EvaluateCalculations.
    ''' </summary>
    Private Sub EvaluateSimpleCalculations()
        'build calculation variables from numeric and string valuestore
        Dim lResolver = New CellValueTypeGetter()

        Dim lAllCells As Dictionary(Of Integer, BasicCalculatedCell) = New Dictionary(Of Integer, BasicCalculatedCell)()
        For Each lPostAction In PostActionCollection.PostActions
            If lPostAction.SimpleCalculationNeeded Then
                ' Each cell is named "Cell" plus the action Id, so action 12 becomes "Cell12". The
                ' sheet below is keyed by this name.
                Dim lCell As BasicCalculatedCell = New BasicCalculatedCell("Cell" & lPostAction.Id, lPostAction.Formula, lPostAction.Format, lResolver)
                lAllCells.Add(lPostAction.Id, lCell)
            End If
        Next

        ' Numeric, string and empty variables share one name space. Add throws if the same name
        ' appears in more than one of the three collections.
        Dim allVariables As Dictionary(Of String, IValueType) = New Dictionary(Of String, IValueType)

        For Each lVariable In PostActionCollection.NumericVariables
            allVariables.Add(lVariable.Key, New NumericValue(lVariable.Value))
        Next

        For Each lVariable In PostActionCollection.StringVariables
            allVariables.Add(lVariable.Key, New StringValue(lVariable.Value))
        Next

        For Each lVariable In PostActionCollection.EmptyVariables
            allVariables.Add(lVariable.Key, EmptyValue.Instance)
        Next

        Dim rv As New VariableReplacer
        Dim lSheet = New RnD.BusinessLayer.EF.Calculation.BasicSheet(allVariables, lAllCells.ToDictionary(Of String, ICalculatedCell)(Function(x) x.Value.Id, Function(x) x.Value), rv)
        Dim lEvaluatorFactory As New ConcreteFormulaEvaluatorFactory()
        ' Evaluation updates the BasicCalculatedCell objects in place. The loop below reads their
        ' Resolved state and keeps the same objects for formatting.
        lEvaluatorFactory.GetSheetEvaluator(lSheet).Evaluate(lSheet.GetCalculatedCells())

        For Each x In lAllCells
            SetCalculationResult(x.Value, x.Key)
            ' CellsToFormat.Add rejects a key that is already present. An action Id can therefore
            ' receive a cell from only one of the two calculation stages.
            Me.CellsToFormat.Add(x.Key, x.Value)
        Next
    End Sub

    ''' <summary>
    ''' Evaluates quantity calculations for BOM (work in progress version)
    ''' </summary>
    Private Sub EvaluateQuantityCalculations()
        ' For each action that needs a quantity calculation on a BOM field, asks InfoCard to
        ' recompute quantities for the BOM edit. The validation outcome is stored on the
        ' BomPostActionResult, and the changes in the returned card are collected in the same
        ' shape TryEvaluatePostAction uses.
        For Each lPostAction In PostActionCollection.PostActions
            If lPostAction.QuantityCalcualtionNeeded Then

                Dim lChangedCard As IInfoCard = Nothing
                ' The cast to BomPostActionResult below holds because BuildEmptyResults chose that
                ' type for BOM fields whenever any quantity calculation is needed, which is true
                ' whenever this stage runs.
                Dim postActionResult As PostActionResult = Result.Results(lPostAction.Id)
                Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(lPostAction)

                ' Fields of any other display type are left untouched, and lChangedCard stays
                ' Nothing for them.
                If lInfoField.DisplayType = DisplayType.BillOfMaterial Then
                    Try
                        ' The call returns a pair: Item1 is the card with the recalculated values,
                        ' and Item2 is the quantity validation result.
                        Dim value = InfoCard.CalculateQuantityValuesOnBomEdit(lPostAction.InfoFieldID.Value, lPostAction.InfoFieldNodeNumber.Value, _
                                                          lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, _
                                                          lPostAction.BomAction, InfoCardParent)
                        lChangedCard = value.Item1
                        CType(postActionResult, BomPostActionResult).QuantityCalculationValidationResult = value.Item2

                    Catch bEx As BusinessException
                        ' A BusinessException turns into a validation result that carries the
                        ' field's node number and the message. No changed card is reported in that
                        ' case. Any other exception propagates out of Execute.
                        CType(postActionResult, BomPostActionResult).QuantityCalculationValidationResult = New QuantityCalculationValidationResult With {
                            .InfoFieldNodeNumber = lInfoField.InfoFieldNodeNumber,
                            .ErrorMessage = bEx.Message
                        }
                    End Try

                End If

                ' The card's own change set is read before SyncChanges runs on its fields.
                If lChangedCard IsNot Nothing Then
                    Dim lChangedFields As Dictionary(Of Decimal, Dictionary(Of String, Object)) = New Dictionary(Of Decimal, Dictionary(Of String, Object))()

                    'Show save dialog with protect button when value is auto calculated
                    Dim cardChangeSet = DirectCast(lChangedCard, IHasChangeTracking).ChangeSet
                    Dim vIsProtectedValue As Object
                    ' The IsProtected entry must hold a boxed ThreeState, or DirectCast throws.
                    ' When the entry is absent, or there is no change set, the value is NotSet and
                    ' the card-level changes are left out of the result.
                    Dim vIsProtected As ThreeState = If(cardChangeSet IsNot Nothing AndAlso
                        cardChangeSet.TryGetValue(mIsProtected_STR, vIsProtectedValue),
                        DirectCast(vIsProtectedValue, ThreeState), ThreeState.NotSet)

                    For Each s In lChangedCard.InfoFields
                        ' SyncChanges pulls nested object changes into the field's ChangeSet.
                        ' Without it, edits deep inside a grid or BOM would not show up in the
                        ' count checked below.
                        CType(s, IHasNestedObjectsWithChangeTracking).SyncChanges()
                        Dim lSpreadSheetChanges As IHasChangeTracking = DirectCast(s, IHasChangeTracking)
                        ' Only fields with at least one change are reported, keyed by their node
                        ' number. For example, fields 3 and 5 changed plus an IsProtected entry on
                        ' the card gives keys 3, 5 and -1.
                        If lSpreadSheetChanges.ChangeSet.Count > 0 Then lChangedFields(s.InfoFieldNodeNumber.Value) = lSpreadSheetChanges.ChangeSet
                    Next

                    'Add card changes to results
                    If vIsProtected <> ThreeState.NotSet Then lChangedFields(-1) = cardChangeSet

                    ' QuantityCalculationResult is set only when something changed. Otherwise it
                    ' keeps its earlier value.
                    If lChangedFields.Count > 0 Then CType(postActionResult, BomPostActionResult).QuantityCalculationResult = lChangedFields
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one InfoCardSheet from the calculated cells of the actions that need a calculation,
    ''' plus a variable for every field of the card. It evaluates the sheet with the card-aware
    ''' custom functions and then records success per action.
    ''' </summary>
    Private Sub EvaluateCalculations()
        Dim allVariables As Dictionary(Of String, IVariableEvaluator) = New Dictionary(Of String, IVariableEvaluator)
        Dim lResolver = New CellValueTypeGetter()
        Dim allCells As Dictionary(Of Integer, ICalculatedCell) = New Dictionary(Of Integer, ICalculatedCell)()

        For Each lPostAction In PostActionCollection.PostActions

            If lPostAction.CalculationNeeded Then

                Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(lPostAction)

                Select Case lInfoField.DisplayType
                    Case DisplayType.CalculatedField
                        ' A calculated field is both a cell to compute and a variable other
                        ' formulas can read, so it goes into both dictionaries.
                        Dim variable = New CalculatedInfoFieldEvaluator(lInfoField, ValueFormatter, lResolver)
                        allCells.Add(lPostAction.Id, variable)
                        allVariables.Add(variable.Id, variable)
                    Case DisplayType.ParameterProfileGrid
                        Dim variable As ParameterSpecInfoFieldEvaluator
                        ' The lookup uses the field's Identifier while the Add uses variable.Id.
                        ' An evaluator made for an earlier action on the same grid is reused only
                        ' when those two keys are equal.
                        If allVariables.ContainsKey(lInfoField.Identifier) Then
                            variable = allVariables.Item(lInfoField.Identifier)
                        Else
                            variable = New ParameterSpecInfoFieldEvaluator(lInfoField, ValueFormatter, lResolver)
                            allVariables.Add(variable.Id, variable)
                        End If

                        Try

                            ' The cell identifier selects the grid cell. An identifier that cannot
                            ' be resolved raises InvalidCellIdentifierException, which is caught
                            ' below.
                            Dim cells = variable.GetCalculatedCell(lPostAction.CellIdentifier)
                            For Each item In cells
                                ' Each returned cell is keyed by the one post action Id, and
                                ' Dictionary.Add rejects a repeated key. This works only while the
                                ' call yields at most one cell.
                                allCells.Add(lPostAction.Id, item)
                            Next

                        Catch e As InvalidCellIdentifierException
                            ' With no cell added, this action keeps WasPerformed False. The format
                            ' stage then finds no CellsToFormat entry for it, its lookup throws,
                            ' and EvaluateFormats marks the action Failed.
                            Log.Warn(e.ToString())
                        End Try
                    Case DisplayType.BillOfMaterial
                        Dim variable As BomInfoFieldEvaluator
                        If allVariables.ContainsKey(lInfoField.Identifier) Then
                            variable = allVariables.Item(lInfoField.Identifier)
                        Else
                            variable = New BomInfoFieldEvaluator(lInfoField, lResolver)
                            allVariables.Add(variable.Id, variable)
                        End If

                        Try
                            ' A BOM yields a single calculated cell per identifier, handled with
                            ' the same log-and-skip rule for invalid identifiers as the grid.
                            Dim cell = variable.GetCalculatedCell(lPostAction.CellIdentifier)
                            allCells.Add(lPostAction.Id, cell)
                        Catch e As InvalidCellIdentifierException
                            Log.Warn(e.ToString())
                        End Try
                End Select
            End If
        Next

        ' Every field of the card becomes a readable variable, so formulas can refer to any field,
        ' not just the edited ones.
        For Each lInfoField As InfoFieldFullDTO In InfoCardDTO.InfoFields
            Dim variable As IVariableCell
            Select Case lInfoField.DisplayType
                Case DisplayType.ParameterProfileGrid
                    variable = New ParameterSpecInfoFieldEvaluator(lInfoField, ValueFormatter, lResolver)
                Case DisplayType.BillOfMaterial
                    variable = New BomInfoFieldEvaluator(lInfoField, lResolver)
                Case DisplayType.SpreadsheetSize
                    variable = New InfoFieldSpreadSheetEvaluator(lInfoField)
                Case Else
                    variable = New VariableInfoFieldEvaluator(lInfoField, lResolver)
            End Select
            ' Evaluators added in the first loop win over the ones built here, since they already
            ' hold the cells being calculated.
            If Not allVariables.ContainsKey(variable.Id) Then
                allVariables.Add(variable.Id, variable)
            End If
        Next

        ' Gives formulas access to card-level custom functions, resolved against the session, the
        ' deserialized parent and the first card.
        Dim customFunctionResolver = New InfoFieldCustomFunctionResolver(Me.Session, Me.InfoCardParent, Me.InfoCardDTO)
        Dim rv As New VariableReplacer
        Dim vr As New VariableResolver(New VariableEvaluatorStore(allVariables))
        Dim re As New RangeExpander(vr)
        ' The sheet maps each cell by its own Id, and the resolver and range expander let formulas
        ' read the variables and ranges built above.
        Dim lSheet = New InfoCardSheet(allCells.ToDictionary(Of String, ICalculatedCell)(Function(x) x.Value.Id, Function(x) x.Value), rv, vr, re, customFunctionResolver)
        Dim lEvaluatorFactory As New ConcreteFormulaEvaluatorFactory()
        lEvaluatorFactory.GetSheetEvaluator(lSheet).Evaluate(lSheet.GetCalculatedCells())

        ' Results are written per post action Id, so SetCalculationResult finds the entry that
        ' BuildEmptyResults created.
        For Each x In allCells
            SetCalculationResult(x.Value, x.Key)
            Me.CellsToFormat.Add(x.Key, x.Value)
        Next
    End Sub

    ''' <summary>
    ''' Any cell that reaches this point counts as performed. Succeeded mirrors Resolved, so an
    ''' unresolved formula gives WasPerformed True and Succeeded False, and TryEvaluateFormat then
    ''' formats empty values.
    ''' </summary>
    Private Sub SetCalculationResult(calculatedCell As ICanBeCalculated, aPostActionIds As Integer)
        Dim lCalculationStatus As CalculationResultDTO = Result.Results(aPostActionIds).CalculationResult
        If calculatedCell.Resolved Then
            lCalculationStatus.WasPerformed = True
            lCalculationStatus.Succeeded = True
        Else
            lCalculationStatus.WasPerformed = True
            lCalculationStatus.Succeeded = False
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Runs the matching InfoField validation for each action that needs one and stores its
    ''' InfoFieldValidationResult. Any exception marks only that action Failed, and the loop
    ''' continues with the next action.
    ''' </summary>
    Private Sub EvaluateValidations()
        For Each lPostAction In PostActionCollection.PostActions
            If Not lPostAction.ValidationNeeded Then
                Continue For
            End If

            Try

                Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(lPostAction)
                Dim lFieldValidationStatus As InfoFieldValidationResult

                'As BOM field and grid cells are separate info fields, they will have
                ' both infoFieldNodeNumber and Cell identifdier/bom items, and thus 
                'Requires separate treatment

                Select Case lInfoField.DisplayType
                    Case DisplayType.ParameterProfileGrid
                        ' The old values come from SetInfoFieldNewValues. If that method skipped
                        ' this action, for example because it had no parameter sequence, the
                        ' dictionary lookup throws KeyNotFoundException and the catch marks the
                        ' action Failed.
                        lFieldValidationStatus = InfoField.ValidatePPSGCell(lPostAction.InfoFieldID, lPostAction.InfoFieldNodeNumber, _
                                                lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber,
                                                lPostAction.ParameterSequence, lPostAction.ParameterProperty, lPostAction.AttributeID, lPostAction.TargetCf, InfoCardParent,
                                                lPostAction.DecimalValue, CellOldValues(lPostAction.Id), lPostAction.StringValue, CellOldStringValues(lPostAction.Id))
                        Result.Results(lPostAction.Id).ValidationResult = lFieldValidationStatus
                    Case DisplayType.ComponentList
                        If lPostAction.ComponentListAction IsNot Nothing AndAlso lPostAction.ComponentListAction.Type = ComponentListActionType.AddComponent Then
                            ' The stored Double? old value is converted to the Decimal? that the
                            ' validation call takes. Component actions other than AddComponent get
                            ' no ValidationResult.
                            Dim lOldValue As Decimal? = CellOldValues(lPostAction.Id)
                            Dim lOldStringValue As String = CellOldStringValues(lPostAction.Id)
                            Dim changesToApply As ComponentChangeDTO = lPostAction.ComponentListAction.ModifiedComponents.First()

                            ' As in SetInfoFieldNewValues, the identifier, property, attribute and
                            ' new values come from the first modified component, not from the
                            ' action.
                            lFieldValidationStatus = InfoField.ValidateSpecificationComponentCell(lPostAction.InfoFieldID, lPostAction.InfoFieldNodeNumber,
                                lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, changesToApply.Identifier, changesToApply.Property, changesToApply.AttributeID, lPostAction.TargetCf, InfoCardParent, changesToApply.DecimalValue, lOldValue, changesToApply.StringValue, lOldStringValue)

                            Result.Results(lPostAction.Id).ValidationResult = lFieldValidationStatus
                        End If
                    Case DisplayType.BillOfMaterial
                        'Header field edit may also be validated
                        If lPostAction.BomItemNumber.HasValue AndAlso lPostAction.BomItemNumber.HasValue Then
                            ' An action with a BomItemNumber is a cell edit and is validated
                            ' against the BOM item old values.
                            lFieldValidationStatus = InfoField.ValidateBomCell(lPostAction.InfoFieldID, lPostAction.InfoFieldNodeNumber,
                                lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, lPostAction.BomItemNumber, lPostAction.BomProperty, lPostAction.AttributeID, lPostAction.TargetCf, InfoCardParent,
                                                                                lPostAction.DecimalValue, CellOldValues(lPostAction.Id),
                                                                                       lPostAction.StringValue, CellOldStringValues(lPostAction.Id))
                        Else
                            ' Without a BomItemNumber the edit is treated as a header field edit,
                            ' and its old values come from the header dictionaries filled in
                            ' SetInfoFieldNewValues.
                            lFieldValidationStatus = InfoField.ValidateBomField(lPostAction.InfoFieldID, lPostAction.InfoFieldNodeNumber,
                                                            lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, lPostAction.BomProperty, lPostAction.TargetCf, _
                                                           InfoCardParent,
                                                                                lPostAction.DecimalValue, BomHeaderFieldOldValues(lPostAction.Id),
                                                                                lPostAction.StringValue, BomHeaderFieldOldStringValues(lPostAction.Id))
                        End If
                        Result.Results(lPostAction.Id).ValidationResult = lFieldValidationStatus
                    Case Else
                        'Infofield and spreadsheet count as infoFields
                        lFieldValidationStatus = InfoField.ValidateInfoField(lPostAction.InfoFieldID, lPostAction.InfoFieldNodeNumber,
                                                                            lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, lPostAction.TargetCf, InfoCardParent)
                        ' A plain field is validated from its state in the card alone. No new or
                        ' old values are passed.
                        Result.Results(lPostAction.Id).ValidationResult = lFieldValidationStatus

                End Select
            Catch ex As Exception
                ' The error is logged, and the result keeps whatever fields were set before the
                ' failure.
                Log.Error(ex.Message, ex)

                Result.Results(lPostAction.Id).Failed = True
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Formats each action that needs it, in its own try block, so one failing format marks only
    ''' that action Failed.
    ''' </summary>
    Private Sub EvaluateFormats()
        For Each lPostAction In PostActionCollection.PostActions
            If Not lPostAction.FormatNeeded Then
                Continue For
            End If

            Try
                TryEvaluateFormat(lPostAction)
            Catch ex As Exception
                Log.Error(ex.Message, ex)

                Result.Results(lPostAction.Id).Failed = True
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Chooses which value to format in order: the posted value for format-only actions, then a
    ''' calculated cell, then the posted value for quantity calculations, and finally FormatValue on
    ''' the validation outcome. If none applies, FormatResult is left Nothing.
    ''' </summary>
    Private Sub TryEvaluateFormat(lPostAction As PostActionDTO)
        Dim lPostActionResult As PostActionResult = Me.Result.Results(lPostAction.Id)

        Dim formattedResult As FormattedValueDTO = Nothing

        ' A format-only action formats exactly what the client posted, with the action's Format
        ' string.
        If lPostAction.OnlyFormat() Then
            formattedResult = Me.ValueFormatter.FormatResult(lPostAction.DecimalValue, lPostAction.StringValue, lPostAction.Format)
        Else
            ' A calculated value is formatted only when there is no validation. With a validation,
            ' FormatValue below formats the validated value instead.
            If (lPostAction.CalculationNeeded Or lPostAction.SimpleCalculationNeeded) And Not lPostAction.ValidationNeeded Then
                'Get value from calculation
                Dim calculatedCell As IHasNumericAndStringValue = Me.CellsToFormat(lPostAction.Id)

                If lPostActionResult.CalculationResult.Succeeded Then
                    formattedResult = Me.ValueFormatter.FormatResult(calculatedCell.GetNumericValue, calculatedCell.GetStringValue, lPostAction.Format)
                Else
                    ' A failed calculation still returns a formatted result, built from empty
                    ' values with the action's format.
                    formattedResult = Me.ValueFormatter.FormatResult(Nothing, Nothing, lPostAction.Format)
                End If
            ElseIf lPostAction.QuantityCalcualtionNeeded() Then
                ' For a quantity calculation, the posted values are formatted, since the
                ' recalculated quantities are returned separately as changed fields.
                formattedResult = Me.ValueFormatter.FormatResult(lPostAction.DecimalValue, lPostAction.StringValue, lPostAction.Format)
            End If

            If formattedResult Is Nothing Then
                If lPostAction.ValidationNeeded() OrElse lPostAction.PostActionNeeded Then
                    ' ValidationResult is Nothing when no validation ran for this action, for
                    ' example an action that needs only a post action. FormatValue then reads the
                    ' card's current values.
                    formattedResult = Me.FormatValue(lPostAction, lPostActionResult.ValidationResult)
                End If
            End If
        End If

        ' The formatted value is stored even when FormatResult reports it invalid, so the client
        ' still receives the formatter's verdict.
        lPostActionResult.FormatResult = formattedResult
    End Sub

    ''' <summary>
    ''' Runs the fill-related-fields logic per action in its own try block. A failure is logged and
    ''' marks only that action Failed.
    ''' </summary>
    Private Sub EvaluatePostActions()
        For Each lPostAction In PostActionCollection.PostActions
            If Not lPostAction.PostActionNeeded Then
                Continue For
            End If

            Try
                TryEvaluatePostAction(lPostAction)
            Catch ex As Exception
                Log.Error(ex.Message, ex)

                Result.Results(lPostAction.Id).Failed = True
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Calls the InfoCard fill routine that fits the field's display type, then returns the field
    ''' changes of the resulting card keyed by node number, in the same shape as the quantity
    ''' calculation stage.
    ''' </summary>
    Private Sub TryEvaluatePostAction(lPostAction As PostActionDTO)
        Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(lPostAction)

        Dim lResultCard As IInfoCard = Nothing
        Dim lActionResult As PostActionResult = Result.Results(lPostAction.Id)

        ' A field whose PostAction text is empty or whitespace calls no fill routine, and its
        ' Result is left unchanged.
        If Not String.IsNullOrWhiteSpace(lInfoField.PostAction) Then
            Select Case lInfoField.DisplayType
                Case DisplayType.Button
                    ' The button call also gets the client's SelectedItems. It returns the card to
                    ' inspect for changes, together with the function the client should run.
                    Dim lResult As IButtonResult = Me.InfoCard.FillRelatedInfoFieldsInternalOnButtonClick(lPostAction.InfoFieldID.Value, lPostAction.InfoFieldNodeNumber.Value,
                                                                                                          lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, InfoCardParent, PostActionCollection.SelectedItems)
                    lResultCard = lResult.ButtonParent
                    ' When Arguments is Nothing, the null-conditional chain also skips ToList and
                    ' leaves Arguments of the DTO Nothing.
                    lActionResult.ButtonResult = New ButtonResultDTO With {.FunctionName = lResult.FunctionName, .StandardAction = lResult.StandardAction,
                                                                           .Arguments = lResult.Arguments?.Select(Function(arg) New ButtonResultArgumentDTO() With {.Name = arg.Name, .Value = arg.Value}).ToList()}
                Case DisplayType.ComponentList
                    ' Component list, BOM and grid edits pass their action DTO, so the fill
                    ' routine knows which cells changed.
                    lResultCard = Me.InfoCard.FillRelatedInfoFieldsOnComponentListEdit(lPostAction.InfoFieldID.Value, lPostAction.InfoFieldNodeNumber.Value,
                                                                                       lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, lPostAction.ComponentListAction, InfoCardParent)
                Case DisplayType.BillOfMaterial
                    lResultCard = Me.InfoCard.FillRelatedInfoFieldsOnBomEdit(lPostAction.InfoFieldID.Value, lPostAction.InfoFieldNodeNumber.Value,
                                                                             lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, lPostAction.BomAction, InfoCardParent)

                Case DisplayType.ParameterProfileGrid
                    lResultCard = Me.InfoCard.FillRelatedInfoFieldsOnPPSGEdit(lPostAction.InfoFieldID.Value, lPostAction.InfoFieldNodeNumber.Value,
                                                                              lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, lPostAction.PPSGAction, InfoCardParent)
                Case Else
                    lResultCard = Me.InfoCard.FillRelatedInfoFieldsInternal(lPostAction.InfoFieldID.Value, lPostAction.InfoFieldNodeNumber.Value,
                                                                            lPostAction.InfoCardId, lPostAction.InfoCardNodeNumber, InfoCardParent)
            End Select
        End If


        If lResultCard IsNot Nothing Then
            Dim lChangedFields As Dictionary(Of Decimal, Dictionary(Of String, Object)) = New Dictionary(Of Decimal, Dictionary(Of String, Object))()

            ' The card's change set is read before SyncChanges runs on its fields, and it is added
            ' under key -1 when it holds an IsProtected entry.
            Dim cardChangeSet = DirectCast(lResultCard, IHasChangeTracking).ChangeSet
            Dim vIsProtectedValue As Object
            Dim vIsProtected As ThreeState = If(cardChangeSet IsNot Nothing AndAlso
                cardChangeSet.TryGetValue(mIsProtected_STR, vIsProtectedValue),
                DirectCast(vIsProtectedValue, ThreeState), ThreeState.NotSet)

            ' SyncChanges folds nested changes into each field's ChangeSet. After that, fields
            ' with no changes are dropped.
            For Each s In lResultCard.InfoFields
                CType(s, IHasNestedObjectsWithChangeTracking).SyncChanges()
                Dim lSpreadSheetChanges As IHasChangeTracking = DirectCast(s, IHasChangeTracking)
                If lSpreadSheetChanges.ChangeSet.Count > 0 Then lChangedFields(s.InfoFieldNodeNumber.Value) = lSpreadSheetChanges.ChangeSet
            Next

            'Add card changes to results
            If vIsProtected <> ThreeState.NotSet Then lChangedFields(-1) = cardChangeSet

            ' Result is set only when at least one field or the card changed. Otherwise it keeps
            ' its previous value.
            If lChangedFields.Count > 0 Then lActionResult.Result = lChangedFields
        End If
    End Sub

#End Region

#Region "Constructor and logger"

    Private ReadOnly Log As LorriVio.Logger.ILog
    ''' <summary>
    ''' Leaves PostActionCollection Nothing. The caller must assign it before Execute, because every
    ''' stage and the lazy InfoCardParent read it.
    ''' </summary>
    Friend Sub New(aSession As ISession(Of RnDConnection), aLogger As ILog)
        MyBase.New(aSession)  ' Call the parent constructor 
        Log = aLogger
    End Sub

    ''' <summary>
    ''' The usual entry point: session and logger go through the other constructor, then the actions
    ''' to run are attached.
    ''' </summary>
    Public Sub New(aSession As ISession(Of RnDConnection), aLogger As ILog, aPostActionCollection As InfoFieldPostActionCollectionDTO)
        Me.New(aSession, aLogger)
        Me.PostActionCollection = aPostActionCollection
    End Sub

    ''' <summary>
    ''' Used to take the final decision about what data to set when validatation  is performed.
    ''' </summary>
    Private Function FormatValue(aPostaction As PostActionDTO, aValidationResult As InfoFieldValidationResult) As FormattedValueDTO

        ' Builds an adapter for the edited cell that carries the validation result. When the
        ' validation result asks for a value to be set, the adapter reads its values from the
        ' result instead of the card. Those values are then formatted and written back.
        Dim lIObjectWithValue As IObjectWithValue = Nothing

        Dim lInfoField As InfoFieldFullDTO = GetInfoFieldFor(aPostaction)

        Select Case lInfoField.DisplayType
            Case DisplayType.ParameterProfileGrid
                Dim parameter As ParameterPPSGFullDTO = _
                   lInfoField.ParameterSpecSetGrid.SpecSet.Where(Function(x) x.Sequence = _
                                                        aPostaction.ParameterSequence.Value).First()

                If aPostaction.AttributeID.HasValue Then
                    ' Attribute adapters read only the attribute's own string, so the validation
                    ' result does not change what is formatted for attribute cells.
                    lIObjectWithValue = New PPGridAttributeCellValue(parameter.Attributes.First(Function(x) x.ID.Value = aPostaction.AttributeID.Value), aPostaction.ParameterSequence.Value, aValidationResult)
                Else
                    lIObjectWithValue = New PPGridCellValue(parameter, aPostaction.ParameterProperty, aValidationResult)
                End If


            Case DisplayType.ComponentList
                If aPostaction.ComponentListAction IsNot Nothing AndAlso aPostaction.ComponentListAction.Type = ComponentListActionType.AddComponent Then
                    Dim changesToApply As ComponentChangeDTO = aPostaction.ComponentListAction.ModifiedComponents.First()

                    Dim component As ComponentFullDTO = lInfoField.ComponentList.Components.Where(Function(x) x.Identifier = changesToApply.Identifier.Value).First()

                    If aPostaction.AttributeID.HasValue Then
                        lIObjectWithValue = New SpecificationComponentAttributeCellValue(component.Attributes.First(Function(x) x.ID.Value = changesToApply.AttributeID.Value), changesToApply.Identifier.Value, aValidationResult)
                    Else
                        lIObjectWithValue = New SpecificationComponentCellValue(component, changesToApply.Property, aValidationResult)
                    End If
                End If
            Case DisplayType.BillOfMaterial
                ' A BomItemNumber marks an item cell. Its absence marks a header field, the same
                ' split that EvaluateValidations uses.
                If aPostaction.BomItemNumber.HasValue Then
                    Dim bomItem As BillOfMaterialItemFullDTO = lInfoField.BillOfMaterial.BomItems.Where(Function(x) x.ItemNumber = aPostaction.BomItemNumber.Value).First()

                    If aPostaction.AttributeID.HasValue Then
                        lIObjectWithValue = New SpecificationBomItemAttributeCellValue(bomItem.Attributes.First(Function(x) x.ID.Value = aPostaction.AttributeID.Value), aPostaction.BomItemNumber.Value, aValidationResult)
                    ElseIf SpecificationBomItemCellValue.PropertyHasFormat(aPostaction.BomProperty) Then
                        lIObjectWithValue = New SpecificationBomItemCellValue(bomItem, aPostaction.BomProperty, aValidationResult)
                    Else
                        lIObjectWithValue = New InfoFieldValue(lInfoField, aValidationResult)
                    End If
                Else
                    ' Without a BomItemNumber the edit is a header field edit.
                    lIObjectWithValue = New SpecificationBomHeaderFieldValue(lInfoField.BillOfMaterial, aPostaction.BomProperty, aValidationResult)
                End If
            Case Else
                lIObjectWithValue = New InfoFieldValue(lInfoField, aValidationResult)
        End Select

        ' The adapter's Double? becomes Decimal? before formatting; for example, 2.5 gives 2.5D
        ' and Nothing stays Nothing. A fresh ValueFormatter is built on this Session.
        Dim formatAndValue As FormattedValueDTO = New ValueFormatter(Session).FormatResult(If(lIObjectWithValue.ValueF.HasValue, Convert.ToDecimal(lIObjectWithValue.ValueF.Value), CType(Nothing, Decimal?)), lIObjectWithValue.ValueS, lIObjectWithValue.Format)

        If formatAndValue.IsValid Then
            ' An edit field whose formatted text is Nothing gets an empty string instead, so the
            ' field is cleared rather than left unset.
            If lInfoField.DisplayType = DisplayType.EditField AndAlso formatAndValue.StringValue Is Nothing Then
                formatAndValue.StringValue = ""
            End If

            ' Only valid results are written back. SetValue updates the card DTO and, for adapters
            ' that mirror into a validation result with SetValue set, that result too.
            lIObjectWithValue.SetValue(formatAndValue.DecimalValue, formatAndValue.StringValue)
        End If

        ' The formatted value is returned whether or not it was valid. The caller stores it as the
        ' action's FormatResult.
        Return formatAndValue
    End Function


#End Region

    ''' <summary>
    ''' Adapter for a grid parameter attribute. An attribute holds only a string, so the numeric
    ''' side is always Nothing and any numeric value passed in is dropped.
    ''' </summary>
    Friend Class PPGridAttributeCellValue
        Implements IObjectWithValue

        Public Sub New(lAttribute As AttributeDTO, aParameterSequence As Decimal, Optional infoFieldChanges As InfoFieldValidationResult = Nothing)
            mAttribute = lAttribute
            mInfoFieldChanges = infoFieldChanges
        End Sub

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mAttribute.Format
            End Get
        End Property

        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                Return mAttribute.Value
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Writes the string into the attribute and ignores aValueF and the validation result.
        ''' </summary>
        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            mAttribute.Value = aValueS
        End Sub

        Private mDTOType As Type = GetType(AttributeDTO)

        Private ReadOnly mAttribute As AttributeDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mHasChanges As Boolean = False
    End Class

    ''' <summary>
    ''' Adapter for one named property of a grid parameter, resolved by reflection. A numeric
    ''' property is paired with an optional "String" plus name text property; any other property is
    ''' handled as a string-only cell.
    ''' </summary>
    Friend Class PPGridCellValue
        Implements IObjectWithValue

        Private ReadOnly Property StringPropertyName As String
        Private ReadOnly Property NumericPropertyName As String

        Private ReadOnly Property HasNumericValue As Boolean
        Private ReadOnly Property HasStringValue As Boolean

        ''' <summary>
        ''' Instance field initializers run before this body, so mDTOType already holds the spec DTO
        ''' type when the reflection lookups below run.
        ''' </summary>
        Public Sub New(lParameter As ParameterPPSGFullDTO, parameterProperty As String, Optional infoFieldChanges As InfoFieldValidationResult = Nothing)
            mParameter = lParameter
            mInfoFieldChanges = infoFieldChanges
            ' We currently have at most one numeric one, and a string property for each parameter in a cell

            Dim propInfo = mDTOType.GetProperty(parameterProperty)
            ' GetProperty with a return type finds the property only if it is declared as Double?.
            ' For a Double? property X, the numeric side is X and the string side is "StringX"
            ' when the DTO declares it; if it does not, HasStringValue stays False.
            If mDTOType.GetProperty(parameterProperty, GetType(Double?)) IsNot Nothing Then
                HasNumericValue = True
                _NumericPropertyName = parameterProperty
                mNumericProperty = mDTOType.GetProperty(NumericPropertyName)
                _StringPropertyName = "String" & parameterProperty
                mStringProperty = mDTOType.GetProperty(StringPropertyName, GetType(String))

                If mStringProperty IsNot Nothing Then
                    HasStringValue = True
                End If
            Else
                ' Any property that is not Double? is used as a plain string cell under its own
                ' name.
                HasNumericValue = False
                HasStringValue = True
                _NumericPropertyName = Nothing
                _StringPropertyName = parameterProperty
                mStringProperty = mDTOType.GetProperty(StringPropertyName)
            End If
        End Sub

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mParameter.Format
            End Get
        End Property


        ''' <summary>
        ''' When a validation result asks for its values to be set, it overrides the DTO. This lets
        ''' FormatValue format the validated value rather than the stored one.
        ''' </summary>
        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                If HasStringValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.StringValue
                    Else
                        Return CType(mStringProperty.GetValue(mParameter), String)
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same override rule as ValueS. Otherwise the numeric property is read and cast to
        ''' Double?.
        ''' </summary>
        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                If HasNumericValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.NumericValue
                    Else
                        Return DirectCast(mNumericProperty.GetValue(mParameter), Double?)
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' The Decimal? input is converted to Double before assignment, because the numeric
        ''' property found above is Double?.
        ''' </summary>
        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            If HasNumericValue Then
                If aValueF IsNot Nothing Then
                    mNumericProperty.SetValue(mParameter, Convert.ToDouble(aValueF))
                Else
                    mNumericProperty.SetValue(mParameter, Nothing)
                End If
            End If

            If HasStringValue Then
                mStringProperty.SetValue(mParameter, aValueS)
            End If

            'It is too early to set the var's values at this point (InfoFieldValidationResult is 
            'being used to carry the changes from transformation to this method). It is first
            'when the transformation process returns to this functions caller will new values be applied to server side variables,
            'and this is too late to modify the results sent to the client as they are already
            'stored in the result object.
            If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                ' The values are read back from the DTO after writing and copied into the
                ' validation result, so the result sent to the client matches what was stored. The
                ' numeric value is converted with the invariant culture.
                If HasNumericValue Then mInfoFieldChanges.NumericValue = If(mNumericProperty.GetValue(mParameter) Is Nothing, CType(Nothing, Double?), Convert.ToDouble(mNumericProperty.GetValue(mParameter), CultureInfo.InvariantCulture))

                If HasStringValue Then mInfoFieldChanges.StringValue = CType(mStringProperty.GetValue(mParameter), String)
            End If
        End Sub

        Private mDTOType As Type = GetType(ParameterPPSGSpecificationDTO)

        Private ReadOnly mParameter As ParameterPPSGFullDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mNumericProperty As PropertyInfo
        Private mStringProperty As PropertyInfo
    End Class

    ''' <summary>
    ''' Same attribute adapter as the grid one, for a component attribute. Only the string is read
    ''' and written, and the validation result is not consulted.
    ''' </summary>
    Friend Class SpecificationComponentAttributeCellValue
        Implements IObjectWithValue

        Public Sub New(lAttribute As AttributeDTO, aComponentIdentifier As Decimal, Optional infoFieldChanges As InfoFieldValidationResult = Nothing)
            mAttribute = lAttribute
            mInfoFieldChanges = infoFieldChanges
        End Sub

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mAttribute.Format
            End Get
        End Property

        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                Return mAttribute.Value
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                Return Nothing
            End Get
        End Property

        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            mAttribute.Value = aValueS
        End Sub

        Private mDTOType As Type = GetType(AttributeDTO)

        Private ReadOnly mAttribute As AttributeDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mHasChanges As Boolean = False
    End Class

    ''' <summary>
    ''' Adapter for one named component property. The component cell utilities decide which
    ''' properties are numeric or NullableBool and resolve the text property; the numeric property
    ''' itself is looked up on ComponentFullDTO.
    ''' </summary>
    Friend Class SpecificationComponentCellValue
        Implements IObjectWithValue

        Private ReadOnly Property StringPropertyName As String
        Private ReadOnly Property NumericPropertyName As String

        Private ReadOnly Property HasNumericValue As Boolean
        Private ReadOnly Property IsNullableBool As Boolean
        Private ReadOnly Property HasStringValue As Boolean

        Public Sub New(aComponent As ComponentFullDTO, aComponentProperty As String, Optional aInfoFieldChanges As InfoFieldValidationResult = Nothing)
            mComponent = aComponent
            mInfoFieldChanges = aInfoFieldChanges

            ' We currently have at most one numeric one, and a string property for each parameter in a cell

            Dim lInfo = mDTOType.GetProperty(aComponentProperty)

            ' A numeric property X gets "StringX" as its text companion when the utilities resolve
            ' one. Otherwise only the number is read and written.
            If ComponentCellUtilities.IsNumericProperty(aComponentProperty) Then
                HasNumericValue = True
                _NumericPropertyName = aComponentProperty
                mNumericProperty = mDTOType.GetProperty(NumericPropertyName)
                _StringPropertyName = "String" & aComponentProperty
                mStringProperty = ComponentCellUtilities.GetProperty(StringPropertyName)

                If mStringProperty IsNot Nothing Then
                    HasStringValue = True
                End If
            Else
                HasNumericValue = False
                HasStringValue = True
                _NumericPropertyName = Nothing
                _StringPropertyName = aComponentProperty
                mStringProperty = ComponentCellUtilities.GetProperty(StringPropertyName)

                ' NullableBool properties are stored as an enum but read and written as lowercase
                ' text. See ValueS and SetValue.
                If ComponentCellUtilities.IsNullableBoolProperty(aComponentProperty) Then
                    IsNullableBool = True
                End If
            End If
        End Sub

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mComponent.Format
            End Get
        End Property


        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                If HasStringValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.StringValue
                    Else
                        ' The enum is read as an integer: 1 gives the lowercase name of
                        ' NullableBool.True, 2 that of NullableBool.False, and any other value
                        ' gives Nothing.
                        Dim propertyValue = mStringProperty.GetValue(mComponent)
                        If IsNullableBool Then
                            Select Case CInt(propertyValue)
                                Case 1
                                    Return NullableBool.True.ToString.ToLower
                                Case 2
                                    Return NullableBool.False.ToString.ToLower
                                Case Else
                                    Return Nothing
                            End Select
                        End If
                        Return CStr(mStringProperty.GetValue(mComponent))
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                If HasNumericValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.NumericValue
                    Else
                        ' A stored Nothing stays Nothing. Any other value is converted to Double.
                        Dim propertyNumericValue = mNumericProperty.GetValue(mComponent)
                        If propertyNumericValue IsNot Nothing Then
                            Return Convert.ToDouble(propertyNumericValue)
                        Else
                            Return Nothing
                        End If
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            If HasNumericValue Then
                If aValueF IsNot Nothing Then
                    ' The Decimal? is assigned as given, unlike the grid adapter, which converts
                    ' to Double first.
                    mNumericProperty.SetValue(mComponent, aValueF)
                Else
                    mNumericProperty.SetValue(mComponent, Nothing)
                End If
            End If

            If HasStringValue Then
                ' Text is matched case-insensitively: empty or Nothing sets Undefined, the name of
                ' NullableBool.True in any case sets True, and any other non-empty text sets
                ' False. For example, "TRUE" gives True and "yes" gives False.
                If IsNullableBool Then
                    If String.IsNullOrEmpty(aValueS) Then
                        mStringProperty.SetValue(mComponent, RnD.Common.Enums.NullableBool.Undefined)
                    Else
                        Select Case aValueS.ToLower
                            Case RnD.Common.Enums.NullableBool.True.ToString.ToLower
                                mStringProperty.SetValue(mComponent, RnD.Common.Enums.NullableBool.True)
                            Case Else
                                mStringProperty.SetValue(mComponent, RnD.Common.Enums.NullableBool.False)
                        End Select
                    End If
                Else
                    mStringProperty.SetValue(mComponent, aValueS)
                End If
            End If

            'It is too early to set the var's values at this point (InfoFieldValidationResult is 
            'being used to carry the changes from transformation to this method). It is first
            'when the transformation process returns to this functions caller will new values be applied to server side variables,
            'and this is too late to modify the results sent to the client as they are already
            'stored in the result object.
            If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                ' After writing, the stored values are read back into the validation result, and
                ' NullableBool values are turned back into lowercase text by the same 1/2 mapping
                ' as ValueS.
                If HasNumericValue Then
                    Dim propertyNumericValue = mNumericProperty.GetValue(mComponent)
                    If propertyNumericValue IsNot Nothing Then
                        mInfoFieldChanges.NumericValue = Convert.ToDouble(propertyNumericValue)
                    Else
                        mInfoFieldChanges.NumericValue = Nothing
                    End If
                End If

                If HasStringValue Then
                    Dim propertyStringValue = mStringProperty.GetValue(mComponent)
                    If IsNullableBool Then
                        Select Case CInt(propertyStringValue)
                            Case 1
                                mInfoFieldChanges.StringValue = NullableBool.True.ToString.ToLower
                            Case 2
                                mInfoFieldChanges.StringValue = NullableBool.False.ToString.ToLower
                            Case Else
                                mInfoFieldChanges.StringValue = Nothing
                        End Select
                    Else
                        mInfoFieldChanges.StringValue = CType(mStringProperty.GetValue(mComponent), String)
                    End If
                End If
            End If
        End Sub

        Private mDTOType As Type = GetType(ComponentFullDTO)

        Private ReadOnly mComponent As ComponentFullDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mNumericProperty As PropertyInfo
        Private mStringProperty As PropertyInfo
    End Class

    ''' <summary>
    ''' Same attribute adapter, for a BOM item attribute. Only the attribute's string is read and
    ''' written, and the validation result is not consulted.
    ''' </summary>
    Friend Class SpecificationBomItemAttributeCellValue
        Implements IObjectWithValue

        Public Sub New(lAttribute As AttributeDTO, aBomItemIdentifier As Decimal, Optional infoFieldChanges As InfoFieldValidationResult = Nothing)
            mAttribute = lAttribute
            mInfoFieldChanges = infoFieldChanges
        End Sub

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mAttribute.Format
            End Get
        End Property

        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                Return mAttribute.Value
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                Return Nothing
            End Get
        End Property

        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            mAttribute.Value = aValueS
        End Sub

        Private mDTOType As Type = GetType(AttributeDTO)

        Private ReadOnly mAttribute As AttributeDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mHasChanges As Boolean = False
    End Class

    ''' <summary>
    ''' Adapter for one named BOM item property. The BOM cell utilities classify it as numeric,
    ''' NullableBool or plain Boolean, and the reads and writes differ by that class.
    ''' </summary>
    Friend Class SpecificationBomItemCellValue
        Implements IObjectWithValue

        Private ReadOnly Property StringPropertyName As String
        Private ReadOnly Property NumericPropertyName As String

        Private ReadOnly Property HasNumericValue As Boolean
        Private ReadOnly Property IsNullableBool As Boolean
        Private ReadOnly Property HasStringValue As Boolean
        Private ReadOnly Property IsBoolean As Boolean

        Public Sub New(aBillOfMaterial As BillOfMaterialItemFullDTO, aBomProperty As String, Optional aInfoFieldChanges As InfoFieldValidationResult = Nothing)
            mBillOfMaterial = aBillOfMaterial
            mInfoFieldChanges = aInfoFieldChanges

            ' We currently have at most one numeric one, and a string property for each parameter in a cell

            Dim lInfo = mDTOType.GetProperty(aBomProperty)

            ' A numeric property X gets "StringX" as its text companion when the utilities resolve
            ' one.
            If BomCellUtilities.IsNumericProperty(aBomProperty) Then
                HasNumericValue = True
                _NumericPropertyName = aBomProperty
                mNumericProperty = mDTOType.GetProperty(NumericPropertyName)
                _StringPropertyName = "String" & aBomProperty
                mStringProperty = BomCellUtilities.GetProperty(StringPropertyName)

                If mStringProperty IsNot Nothing Then
                    HasStringValue = True
                End If
            Else
                HasNumericValue = False
                HasStringValue = True
                _NumericPropertyName = Nothing
                _StringPropertyName = aBomProperty
                mStringProperty = BomCellUtilities.GetProperty(StringPropertyName)

                ' A property can be flagged both NullableBool and Boolean. The NullableBool
                ' handling is checked first in both ValueS and SetValue.
                If BomCellUtilities.IsNullableBoolProperty(aBomProperty) Then
                    IsNullableBool = True
                End If

                If BomCellUtilities.IsBoolProperty(aBomProperty) Then
                    IsBoolean = True
                End If
            End If
        End Sub

        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                If HasStringValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.StringValue
                    Else
                        Dim propertyValue = mStringProperty.GetValue(mBillOfMaterial)
                        ' The enum is read as an integer: 1 gives the lowercase name of
                        ' NullableBool.True, 2 that of NullableBool.False, and any other value
                        ' gives Nothing.
                        If IsNullableBool Then
                            Select Case CInt(propertyValue)
                                Case 1
                                    Return NullableBool.True.ToString.ToLower
                                Case 2
                                    Return NullableBool.False.ToString.ToLower
                                Case Else
                                    Return Nothing
                            End Select
                        End If
                        ' A plain Boolean reads as "True" or "False", the Boolean ToString text,
                        ' not the lowercase form used for NullableBool.
                        If IsBoolean Then
                            If CBool(propertyValue) Then
                                Return True.ToString()
                            End If

                            Return False.ToString()
                        End If
                        Return CStr(mStringProperty.GetValue(mBillOfMaterial))
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                If HasNumericValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.NumericValue
                    Else
                        Dim propertyNumericValue = mNumericProperty.GetValue(mBillOfMaterial)
                        If propertyNumericValue IsNot Nothing Then
                            Return Convert.ToDouble(propertyNumericValue)
                        Else
                            Return Nothing
                        End If
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mBillOfMaterial.Format
            End Get
        End Property

        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            If HasNumericValue Then
                If aValueF IsNot Nothing Then
                    ' The Decimal? is assigned as given to the numeric property.
                    mNumericProperty.SetValue(mBillOfMaterial, aValueF)
                Else
                    mNumericProperty.SetValue(mBillOfMaterial, Nothing)
                End If
            End If

            If HasStringValue Then
                If IsNullableBool Then
                    If String.IsNullOrEmpty(aValueS) Then
                        mStringProperty.SetValue(mBillOfMaterial, RnD.Common.Enums.NullableBool.Undefined)
                    Else
                        Select Case aValueS.ToLower
                            Case RnD.Common.Enums.NullableBool.True.ToString.ToLower
                                mStringProperty.SetValue(mBillOfMaterial, RnD.Common.Enums.NullableBool.True)
                            Case Else
                                mStringProperty.SetValue(mBillOfMaterial, RnD.Common.Enums.NullableBool.False)
                        End Select
                    End If
                ElseIf IsBoolean Then
                    ' A plain Boolean is set True only when the text equals "true" ignoring case.
                    ' Any other text sets False.
                    If aValueS.ToLower.Equals(True.ToString.ToLower) Then
                        mStringProperty.SetValue(mBillOfMaterial, True)
                    Else
                        mStringProperty.SetValue(mBillOfMaterial, False)
                    End If
                Else
                    mStringProperty.SetValue(mBillOfMaterial, aValueS)
                End If
            End If

            'It is too early to set the var's values at this point (InfoFieldValidationResult is 
            'being used to carry the changes from transformation to this method). It is first
            'when the transformation process returns to this functions caller will new values be applied to server side variables,
            'and this is too late to modify the results sent to the client as they are already
            'stored in the result object.
            If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                If HasNumericValue Then
                    Dim propertyNumericValue = mNumericProperty.GetValue(mBillOfMaterial)
                    If propertyNumericValue IsNot Nothing Then
                        mInfoFieldChanges.NumericValue = Convert.ToDouble(propertyNumericValue)
                    Else
                        mInfoFieldChanges.NumericValue = Nothing
                    End If
                End If

                ' For a plain Boolean, the stored value is copied back through CType to String,
                ' giving "True" or "False".
                If HasStringValue Then
                    Dim propertyStringValue = mStringProperty.GetValue(mBillOfMaterial)
                    If IsNullableBool Then
                        Select Case CInt(propertyStringValue)
                            Case 1
                                mInfoFieldChanges.StringValue = NullableBool.True.ToString.ToLower
                            Case 2
                                mInfoFieldChanges.StringValue = NullableBool.False.ToString.ToLower
                            Case Else
                                mInfoFieldChanges.StringValue = Nothing
                        End Select
                    Else
                        mInfoFieldChanges.StringValue = CType(mStringProperty.GetValue(mBillOfMaterial), String)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Tells FormatValue whether a BOM item property gets its own cell adapter. Non-numeric
        ''' properties are formatted through the whole BOM field's value instead.
        ''' </summary>
        Public Shared Function PropertyHasFormat(aPropertyName As String) As Boolean
            Return BomCellUtilities.IsNumericProperty(aPropertyName)
        End Function

        Private mDTOType As Type = GetType(BillOfMaterialItemFullDTO)

        Private ReadOnly mBillOfMaterial As BillOfMaterialItemFullDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mNumericProperty As PropertyInfo
        Private mStringProperty As PropertyInfo
    End Class

    ''' <summary>
    ''' Adapter for one named property of the BOM header, resolved by reflection on
    ''' BillOfMaterialFullDTO. It follows the same numeric, text and NullableBool rules as the item
    ''' adapter.
    ''' </summary>
    Friend Class SpecificationBomHeaderFieldValue
        Implements IObjectWithValue

        Private ReadOnly Property StringPropertyName As String
        Private ReadOnly Property NumericPropertyName As String

        Private ReadOnly Property HasNumericValue As Boolean
        Private ReadOnly Property IsNullableBool As Boolean
        Private ReadOnly Property HasStringValue As Boolean

        Public Sub New(aBillOfMaterial As BillOfMaterialFullDTO, aBomProperty As String, Optional aInfoFieldChanges As InfoFieldValidationResult = Nothing)
            mBillOfMaterial = aBillOfMaterial
            mInfoFieldChanges = aInfoFieldChanges

            ' We currently have at most one numeric one, and a string property for each parameter in a cell

            Dim property0 = mDTOType.GetProperty(aBomProperty)
            ' Header numbers count as numeric only when the property is declared Decimal?. The
            ' grid adapter instead requires Double?.
            If mDTOType.GetProperty(aBomProperty, GetType(Decimal?)) IsNot Nothing Then
                HasNumericValue = True
                _NumericPropertyName = aBomProperty
                mNumericProperty = mDTOType.GetProperty(NumericPropertyName)
                _StringPropertyName = "String" & aBomProperty
                ' Without a "String" plus name companion, the header cell keeps only its numeric
                ' side.
                If mDTOType.GetProperty(StringPropertyName) IsNot Nothing Then
                    mStringProperty = mDTOType.GetProperty(StringPropertyName)
                    HasStringValue = True
                End If
            Else
                HasNumericValue = False
                HasStringValue = True
                _NumericPropertyName = Nothing
                _StringPropertyName = aBomProperty
                mStringProperty = mDTOType.GetProperty(aBomProperty)

                ' A text property typed NullableBool switches reads and writes to the lowercase
                ' true/false mapping.
                If mDTOType.GetProperty(StringPropertyName, GetType(NullableBool)) IsNot Nothing Then
                    IsNullableBool = True
                End If
            End If
        End Sub

        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                If HasStringValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.StringValue
                    Else
                        Dim propertyValue = mStringProperty.GetValue(mBillOfMaterial)
                        If IsNullableBool Then
                            ' The enum is read as an integer: 1 gives the lowercase name of
                            ' NullableBool.True, 2 that of NullableBool.False, and any other value
                            ' gives Nothing.
                            Select Case CInt(propertyValue)
                                Case 1
                                    Return NullableBool.True.ToString.ToLower
                                Case 2
                                    Return NullableBool.False.ToString.ToLower
                                Case Else
                                    Return Nothing
                            End Select
                        End If
                        Return CStr(mStringProperty.GetValue(mBillOfMaterial))
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                If HasNumericValue Then
                    If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                        Return mInfoFieldChanges.NumericValue
                    Else
                        Dim propertyNumericValue = mNumericProperty.GetValue(mBillOfMaterial)
                        If propertyNumericValue IsNot Nothing Then
                            Return Convert.ToDouble(propertyNumericValue)
                        Else
                            Return Nothing
                        End If
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mBillOfMaterial.Format
            End Get
        End Property

        Public Overloads Sub SetValue(aValueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            If HasNumericValue Then
                If aValueF IsNot Nothing Then
                    ' The Decimal? is assigned as given, which matches the Decimal? property type
                    ' checked in the constructor.
                    mNumericProperty.SetValue(mBillOfMaterial, aValueF)
                Else
                    mNumericProperty.SetValue(mBillOfMaterial, Nothing)
                End If
            End If

            If HasStringValue Then
                ' Empty text sets Undefined, the name of NullableBool.True in any case sets True,
                ' and any other text sets False.
                If IsNullableBool Then
                    If String.IsNullOrEmpty(aValueS) Then
                        mStringProperty.SetValue(mBillOfMaterial, RnD.Common.Enums.NullableBool.Undefined)
                    Else
                        Select Case aValueS.ToLower
                            Case RnD.Common.Enums.NullableBool.True.ToString.ToLower
                                mStringProperty.SetValue(mBillOfMaterial, RnD.Common.Enums.NullableBool.True)
                            Case Else
                                mStringProperty.SetValue(mBillOfMaterial, RnD.Common.Enums.NullableBool.False)
                        End Select
                    End If
                Else
                    mStringProperty.SetValue(mBillOfMaterial, aValueS)
                End If
            End If

            'It is too early to set the var's values at this point (InfoFieldValidationResult is 
            'being used to carry the changes from transformation to this method). It is first
            'when the transformation process returns to this functions caller will new values be applied to server side variables,
            'and this is too late to modify the results sent to the client as they are already
            'stored in the result object.
            If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                ' The stored values are read back into the validation result, using the same
                ' conversions as ValueF and ValueS.
                If HasNumericValue Then
                    Dim propertyNumericValue = mNumericProperty.GetValue(mBillOfMaterial)
                    If propertyNumericValue IsNot Nothing Then
                        mInfoFieldChanges.NumericValue = Convert.ToDouble(propertyNumericValue)
                    Else
                        mInfoFieldChanges.NumericValue = Nothing
                    End If
                End If

                If HasStringValue Then
                    Dim propertyStringValue = mStringProperty.GetValue(mBillOfMaterial)
                    If IsNullableBool Then
                        Select Case CInt(propertyStringValue)
                            Case 1
                                mInfoFieldChanges.StringValue = NullableBool.True.ToString.ToLower
                            Case 2
                                mInfoFieldChanges.StringValue = NullableBool.False.ToString.ToLower
                            Case Else
                                mInfoFieldChanges.StringValue = Nothing
                        End Select
                    Else
                        mInfoFieldChanges.StringValue = CType(mStringProperty.GetValue(mBillOfMaterial), String)
                    End If
                End If
            End If
        End Sub

        Private mDTOType As Type = GetType(BillOfMaterialFullDTO)

        Private ReadOnly mBillOfMaterial As BillOfMaterialFullDTO
        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult

        Private mNumericProperty As PropertyInfo
        Private mStringProperty As PropertyInfo
    End Class

    ''' <summary>
    ''' Adapter for a plain info field, whose number and text sit directly on the field DTO as
    ''' InfoFieldValueF and InfoFieldValue.
    ''' </summary>
    Friend Class InfoFieldValue
        Implements IObjectWithValue

        Public Sub New(aInfoFieldDTO As InfoFieldDTO, Optional aInfoFieldChanges As InfoFieldValidationResult = Nothing)
            mInfoFieldChanges = aInfoFieldChanges
            mInfoField = aInfoFieldDTO
        End Sub

        Public ReadOnly Property ValueS As String Implements IObjectWithValue.ValueS
            Get
                ' When a validation result asks for its values to be set, it overrides the field's
                ' stored text. The numeric side below follows the same rule.
                If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                    Return mInfoFieldChanges.StringValue
                Else
                    Return mInfoField.InfoFieldValue
                End If
            End Get
        End Property

        Public ReadOnly Property ValueF As Double? Implements IObjectWithValue.ValueF
            Get
                If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                    Return mInfoFieldChanges.NumericValue
                Else
                    Return mInfoField.InfoFieldValueF
                End If
            End Get
        End Property

        ''' <summary>
        ''' Both sides are always written, so Nothing for either argument clears that side of the
        ''' field.
        ''' </summary>
        Public Overloads Sub SetValue(aVAlueF As Decimal?, aValueS As String) Implements IObjectWithValue.SetValue
            mInfoField.InfoFieldValueF = aVAlueF
            mInfoField.InfoFieldValue = aValueS

            ' The values just stored are copied into the validation result, so the client receives
            ' what the field now holds.
            If mInfoFieldChanges IsNot Nothing AndAlso mInfoFieldChanges.SetValue Then
                mInfoFieldChanges.NumericValue = mInfoField.InfoFieldValueF
                mInfoFieldChanges.StringValue = mInfoField.InfoFieldValue
            End If
        End Sub

        Public ReadOnly Property Format As String Implements IObjectWithValue.Format
            Get
                Return mInfoField.Format
            End Get
        End Property

        Private mHasChanges As Boolean = False

        Private ReadOnly mInfoFieldChanges As InfoFieldValidationResult
        Private ReadOnly mInfoField As InfoFieldDTO
    End Class

End Class
End Namespace
