' Evaluates the calculated cells of a method sheet and returns the results or writes them back
' onto the method's cell entities. TryEvaluateMethodSheet maps the method entity into a
' MethodFullDTO and fills in each cell's type, component and dilution from the method definition.
' GetEvaluatedCells then wraps every cell as a variable evaluator, builds a MethodSheet and
' evaluates the calculated cells through the formula evaluator factory. Resolved values are
' compared with the stored ones at a shared decimal precision, formatted through
' EvaluateMeasurementRanges and stored. Unresolved cells are cleared, and an optional
' SampleMethodCells given to the constructor receives output for methods that are confirmed
' complete.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Model
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF

Namespace MethodDefinition
    Public Class MethodSheetEvaluator
        Inherits Base.BusinessObject
        Implements IMethodSheetEvaluator

        ''' <summary>
        ''' Set only by the second constructor. TryEvaluateMethodSheet hands cell output to it only
        ''' when this field is set and a worksheet override flag is passed.
        ''' </summary>
        Private mSampleMethodCells As SampleMethodCells = Nothing

        Private mFormulaEvaluatorFactory As ConcreteFormulaEvaluatorFactory
        Private ReadOnly Property FormulaEvaluatorFactory As ConcreteFormulaEvaluatorFactory
            Get
                If mFormulaEvaluatorFactory Is Nothing Then mFormulaEvaluatorFactory = New ConcreteFormulaEvaluatorFactory
                Return mFormulaEvaluatorFactory
            End Get
        End Property

        Private mMeasurementRanges As MeasurementRanges.MeasurementRanges
        ''' <summary>
        ''' Created with the current session on first access and reused afterwards;
        ''' EvaluateMeasurementRanges uses it for cells whose definition has a component.
        ''' </summary>
        Private ReadOnly Property MeasurementRanges As MeasurementRanges.MeasurementRanges
            Get
                If mMeasurementRanges Is Nothing Then
                    mMeasurementRanges = New MeasurementRanges.MeasurementRanges(Session)
                End If
                Return mMeasurementRanges
            End Get
        End Property


        Private mCustomFunction As CustomFunctions.CustomFunction
        Private ReadOnly Property CustomFunction As CustomFunctions.CustomFunction
            Get
                If mCustomFunction Is Nothing Then mCustomFunction = New CustomFunctions.CustomFunction(Session)
                Return mCustomFunction
            End Get
        End Property

        ''' <summary>
        ''' Single throws unless exactly one definition row matches the method id, version and cell
        ''' id.
        ''' </summary>
        Public Overridable Function GetMethodCellDefintion(aMethodId As Decimal, aMethodVersion As Decimal, aCellId As Decimal) As RndvMtCell Implements IMethodSheetEvaluator.GetMethodCellDefintion
            Return Me.Session.Context.RndvMtCell.Single(Function(aCell) aCell.MT = aMethodId AndAlso aCell.VERSION = aMethodVersion AndAlso aCell.CELL = aCellId)
        End Function

        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The passed instance is stored as is, so output handed over later goes to the caller's
        ''' own SampleMethodCells.
        ''' </summary>
        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection), ByRef aSampleMethodCells As SampleMethodCells)
            MyBase.New(aSession)
            mSampleMethodCells = aSampleMethodCells
        End Sub

        ''' <summary>
        ''' Passing aCalculationCellId makes GetEvaluatedCells treat only that calculated field as a
        ''' target, while other calculated fields act as plain variables. The empty handler and
        ''' loader leave the entities untouched, and a spreadsheet cell that asks its loader for
        ''' data raises an exception.
        ''' </summary>
        Public Function EvaluateCalculations(aChangedMethod As MethodFullDTO, aCalculationCellId As Decimal) As CellCalculationResult
            Dim lEvaluatedCells = GetEvaluatedCells(aChangedMethod, New EmptyOnExpressionEvaluationFinishedHandler, New EmptySpreadSheetLoader, aCalculationCellId)

            Dim lResults As New List(Of CellCalculationResult)(lEvaluatedCells.Count())

            For Each lCalculatedCell In lEvaluatedCells
                If lCalculatedCell.Resolved Then
                    lResults.Add(New CellCalculationResult With {
                                 .Cell = lCalculatedCell.Id, .ValueF = lCalculatedCell.GetNumericValue,
                                 .ValueS = lCalculatedCell.GetStringValue, .ValueR = lCalculatedCell.GetRawValue})
                End If
            Next

            ' Only resolved cells are collected, so this yields Nothing when the target cell could
            ' not be resolved.
            Return lResults.SingleOrDefault()

        End Function

        Private Class EmptySpreadSheetLoader
            Implements ISpreadSheetLoader

            Public Function Load(aMethodCell As MethodCellHeaderDTO) As BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO Implements ISpreadSheetLoader.Load
                Throw New Exception("Spreasheet should be loaded already")
            End Function
        End Class


        ''' <summary>
        ''' Builds one variable evaluator per method cell, lists the calculated cells to evaluate,
        ''' runs the sheet evaluation and returns those same calculated cell objects, whose Resolved
        ''' flag and values then hold the results.
        ''' </summary>
        Private Function GetEvaluatedCells(aMethodFullDto As MethodFullDTO, aEvaluationContext As IOnExpressionEvaluationFinishedHandler, aSpreadSheetLoader As ISpreadSheetLoader, Optional aCalculatedCellId As Decimal? = Nothing) As IEnumerable(Of ICalculatedMethodCell)

            'get all cells and calculated cells
            Dim lVariables As New List(Of IVariableCell)
            Dim lCalculatedCells As New List(Of ICalculatedMethodCell)

            ' A single type getter instance is shared by every cell evaluator built in this call.
            Dim lCellValueTypeGetter As New CellValueTypeGetter

            For Each lMethodCell As MethodCellHeaderDTO In aMethodFullDto.MethodCells
                Select Case lMethodCell.CellType
                    Case CellType.CalculatedField
                        ' With no target id, every calculated field is evaluated. With an id, a
                        ' cell whose CellId is Nothing or different becomes a plain variable,
                        ' because the null comparison turns into False and is then negated.
                        If aCalculatedCellId.HasValue AndAlso Not (lMethodCell.CellId = aCalculatedCellId).GetValueOrDefault() Then
                            lVariables.Add(New MethodCellEvaluator(lMethodCell, lCellValueTypeGetter))
                        Else
                            ' Added to both lists: as a variable so other formulas can reference
                            ' its result, and as a cell the sheet must evaluate.
                            Dim lCalculatedCell = New CalculatedMethodCellEvaluator(lMethodCell, lCellValueTypeGetter, aEvaluationContext)
                            lVariables.Add(lCalculatedCell)
                            lCalculatedCells.Add(lCalculatedCell)
                        End If
                    Case CellType.SPREADSHEET
                        ' Spreadsheet cells get their data through the loader passed in, which
                        ' differs between EvaluateCalculations and TryEvaluateMethodSheet.
                        lVariables.Add(New MethodCellSpreadSheetEvaluator(lMethodCell, aSpreadSheetLoader))
                    Case Else
                        lVariables.Add(New MethodCellEvaluator(lMethodCell, lCellValueTypeGetter))
                End Select
            Next

            'create method sheet
            Dim lMethodCellCustomFunctionResolver As New MethodCellCustomFunctionResolver(aMethodFullDto, Session)
            Dim lVariableReplacer = New VariableReplacer()
            ' ToDictionary throws on a repeated Id, so every cell of the method needs a distinct
            ' Id.
            Dim lVariableResolver = New VariableResolver(New VariableEvaluatorStore(lVariables.ToDictionary(Function(x) x.Id, Function(x) CType(x, IVariableEvaluator))))
            Dim lMethodSheet As New MethodSheet(lCalculatedCells, lVariableReplacer, lVariableResolver, lMethodCellCustomFunctionResolver)

            ' Get all evaluators based on dependencies
            Dim lAllEvaluators = New ConcreteFormulaEvaluatorFactory().GetSheetEvaluator(lMethodSheet)
            ' evaluate changed cells
            lAllEvaluators.Evaluate(lMethodSheet.GetCalculatedCells())

            ' These are the same objects passed to Evaluate, so callers read the results from
            ' them.
            Return lCalculatedCells
        End Function

        Public Sub TryEvaluateMethodSheet(aChangedMethod As RndvScMe,
                       Optional aSpreadSheets As Dictionary(Of Decimal?, BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO) = Nothing,
                       Optional aWorksheetOverride As Boolean? = Nothing)
            Dim lChangedMethod As New MethodFullDTO
            CustomMapper.Map(aChangedMethod, lChangedMethod)
            ' The mapped cells carry values but not definition data; that is added by the next
            ' step.
            lChangedMethod.MethodCells = aChangedMethod.RndvScMeCell.Select(CustomMapper.RndvScMeCell_MeCellDtoCompiled).ToList()

            ' Must run before GetEvaluatedCells, which chooses each cell's evaluator from the
            ' CellType set here.
            PopulateCellComponentsAndDilution(lChangedMethod)

            Dim lEvaluationContext As New OnExpressionEvaluationFinishedHandler(aChangedMethod, Me)

            ' Spreadsheets supplied by the caller are used first; others are loaded from the
            ' entity's cells on demand.
            Dim lSpreadSheetLoader As New SpreadSheetLoader(aChangedMethod, Session, aSpreadSheets)

            Dim lEvaluatedCells As IEnumerable(Of ICalculatedMethodCell) = GetEvaluatedCells(lChangedMethod, lEvaluationContext, lSpreadSheetLoader)

            For Each lCalculatedCell In lEvaluatedCells
                ' A calculated cell's Id matches the entity cell's CELL_SHORT_DESC; First throws
                ' if no entity cell has it.
                Dim lCalculatedMethodCell = aChangedMethod.RndvScMeCell.First(Function(x) x.CELL_SHORT_DESC = lCalculatedCell.Id)
                If lCalculatedCell.Resolved Then
                    Dim lNumericValue = lCalculatedCell.GetNumericValue()

                    Dim lCellTypeDefinition = GetMethodCellDefintion(aChangedMethod.ME, aChangedMethod.MT_VERSION.Value,
                                                                     lCalculatedMethodCell.CELL)

                    '-----------------------------------------------
                    'Formatting the value according to the cell type

                    Dim lFormattedValue As FormattedValueDTO = Nothing
                    ' With a dilution defined, the string and raw values are dropped so
                    ' EvaluateMeasurementRanges skips its early return and formats through the
                    ' component or format path.
                    If lCellTypeDefinition.DILUTION IsNot Nothing Then
                        lFormattedValue = EvaluateMeasurementRanges(lCalculatedMethodCell, lCellTypeDefinition, aChangedMethod, lNumericValue, Nothing, Nothing)
                    Else
                        lFormattedValue = EvaluateMeasurementRanges(lCalculatedMethodCell, lCellTypeDefinition, aChangedMethod, lNumericValue, lCalculatedCell.GetStringValue, lCalculatedCell.GetRawValue)
                    End If

                    ' Convert.ToDecimal of Nothing gives 0, and lIsDifferent stays True unless
                    ' both the stored and new numbers are present.
                    Dim lOldValue As Decimal = Convert.ToDecimal(lCalculatedMethodCell.VALUE_F)
                    Dim lIsDifferent = True

                    If lCalculatedMethodCell.VALUE_F IsNot Nothing And lNumericValue IsNot Nothing Then
                        'Skip update when values are the same up to measurement rate
                        Dim lCurrentValue As Decimal = Convert.ToDecimal(lCalculatedMethodCell.VALUE_F)

                        'Extract number of digits 
                        Dim lOldValuePrecision = GetPrecision(lCurrentValue)
                        ' Precision here is the decimal scale, the count of stored fraction digits
                        ' including trailing zeros, so 1.50 has scale 2.
                        Dim lNewValuePrecision = GetPrecision(lNumericValue.Value)
                        ' The smaller scale is used. Example: stored 1.25 (scale 2) and new 1.2549
                        ' (scale 4) give scale 2; the new value rounds to 1.25, equals the old
                        ' one, and the cell is left as is.
                        Dim lCommonPrecision = If(lOldValuePrecision > lNewValuePrecision, lNewValuePrecision, lOldValuePrecision)

                        'Round both numbers to the critical precision to make numbers comparison
                        lOldValue = Decimal.Round(lCurrentValue, lCommonPrecision)
                        Dim lNewValue = Decimal.Round(lNumericValue.Value, lCommonPrecision)
                        lIsDifferent = Not lOldValue.Equals(lNewValue)
                    End If

                    If Not lIsDifferent Then

                        ' Even when the numbers match, a non-empty stored text that differs from
                        ' the newly formatted string forces an update; an empty stored text does
                        ' not.
                        If lCalculatedMethodCell.VALUE_F Is Nothing AndAlso lNumericValue IsNot Nothing OrElse
                            (Not String.IsNullOrEmpty(lCalculatedMethodCell.VALUE_S) AndAlso Not lCalculatedMethodCell.VALUE_S.Equals(lFormattedValue.StringValue)) Then
                            'Value was empty or its text changed. Need to populate
                        Else
                            'They were equal for calculations purposes. Let's not update the value due to potential rounding changes
                            Continue For
                        End If
                    End If

                    ' The stored number is the formatted decimal value, not the raw evaluation
                    ' result.
                    lCalculatedMethodCell.VALUE_F = lFormattedValue.DecimalValue
                    lCalculatedMethodCell.VALUE_S = lFormattedValue.StringValue
                    lCalculatedMethodCell.VALUE_R = lFormattedValue.RawValue

                    lCalculatedMethodCell.WHAT = What.CALCULATED.ToString()

                    Dim lCalculatedMethodCellDto As New MethodCellStub()

                    CustomMapper.Map(lCalculatedMethodCell, lCalculatedMethodCellDto)
                    ' The component comes from the definition cell with the same CELL number, or 0
                    ' when the navigation chain is not loaded.
                    If lCalculatedMethodCell.RndvScMe?.RndvMt?.RndvMtCell IsNot Nothing Then
                        lCalculatedMethodCellDto.Component = lCalculatedMethodCell.RndvScMe.RndvMt.RndvMtCell.FirstOrDefault(Function(x) x.CELL = lCalculatedMethodCell.CELL).CP
                    Else
                        lCalculatedMethodCellDto.Component = 0
                    End If

                    ' Output is forwarded only when an override flag was passed, a
                    ' SampleMethodCells exists, the method is confirmed complete and the flag is
                    ' False.
                    If aWorksheetOverride.HasValue AndAlso mSampleMethodCells IsNot Nothing Then
                        If aChangedMethod.CONFIRM_COMPLETE = NullableBool.True AndAlso Not aWorksheetOverride.Value Then
                            mSampleMethodCells.HandleMethodCellOutput(lCalculatedMethodCellDto)
                        End If
                    End If

                Else
                    ' Values are cleared and the cell marked calculated only if something was
                    ' stored, so cells that are already empty stay untouched.
                    If lCalculatedMethodCell.VALUE_F IsNot Nothing Or lCalculatedMethodCell.VALUE_S IsNot Nothing Or
                       lCalculatedMethodCell.VALUE_R IsNot Nothing Then

                        lCalculatedMethodCell.VALUE_F = Nothing
                        lCalculatedMethodCell.VALUE_S = Nothing
                        lCalculatedMethodCell.VALUE_R = Nothing
                        lCalculatedMethodCell.WHAT = What.CALCULATED.ToString()

                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Copies type, component and dilution from the definition row found by the key order
        ''' (method id, version, cell id); ID, Version and each CellId must be set, as .Value is
        ''' read.
        ''' </summary>
        Private Sub PopulateCellComponentsAndDilution(lMethodDTO As MethodFullDTO)
            Dim lMethodId = lMethodDTO.ID.Value
            Dim lMethodVersion = lMethodDTO.Version.Value

            For Each lCell In lMethodDTO.MethodCells
                'Add cell component
                Dim lCellDefinition = Me.Session.Context.RndvMtCell.Find(lMethodId, lMethodVersion, lCell.CellId.Value)
                lCell.CellType = lCellDefinition.CELL_TP
                lCell.Component = lCellDefinition.CP
                lCell.Dilution = lCellDefinition.DILUTION
            Next
        End Sub


        ''' <summary>
        ''' Picks a formatting path in order. A supplied string is used as is and marked valid; a
        ''' raw value alone causes the number to be formatted with the cell's FORMAT. Otherwise a
        ''' definition component routes the number through measurement ranges together with the
        ''' dilution cell's value, and with no component the number is only formatted. On the first
        ''' two paths RawValue is the given raw value, or the number when none is given.
        ''' </summary>
        Friend Function EvaluateMeasurementRanges(aCalculatedMethodCell As RndvScMeCell,
                                                  aCellType As RndvMtCell,
                                                  aChangedMethod As RndvScMe,
                                                  aNumericValue As Decimal?,
                                                  aStringValue As String,
                                                  aRawValue As Decimal?) As FormattedValueDTO Implements IMethodSheetEvaluator.EvaluateMeasurementRanges
            'Cell validation
            Dim lIsStringValue = aStringValue IsNot Nothing
            Dim lIsRawValue = aRawValue IsNot Nothing

            If lIsStringValue Or lIsRawValue Then
                Dim lFormattedValue As FormattedValueDTO
                If lIsStringValue Then
                    lFormattedValue = New FormattedValueDTO With {.DecimalValue = aNumericValue, .StringValue = aStringValue, .IsValid = True}
                Else
                    lFormattedValue = ValueFormatter.FormatResult(aNumericValue, String.Empty, aCalculatedMethodCell.FORMAT)
                End If
                If lIsRawValue Then
                    lFormattedValue.RawValue = aRawValue
                Else
                    lFormattedValue.RawValue = aNumericValue
                End If
                Return lFormattedValue
            End If

            If aCellType.CP IsNot Nothing Then
                Dim lDilutionMethodCell As RndvScMeCell = Nothing

                If aCellType.DILUTION IsNot Nothing Then
                    ' The dilution cell is the entity cell whose CELL equals the definition's
                    ' DILUTION; First throws if none exists.
                    lDilutionMethodCell = aChangedMethod.RndvScMeCell.First(Function(x) x.CELL = aCellType.DILUTION.Value)
                End If

                Dim lLookup = New MethodCellHeaderDTO()

                CustomMapper.Map(aCalculatedMethodCell, lLookup)
                ' The component is taken from the definition rather than from the mapped entity
                ' cell.
                lLookup.Component = aCellType.CP

                Return MeasurementRanges.HandleMeasurementRanges(aNumericValue, lDilutionMethodCell?.VALUE_F, lLookup)
            Else
                Return ValueFormatter.FormatResult(aNumericValue, String.Empty, aCalculatedMethodCell.FORMAT)
            End If
        End Function

        Private Shared Function GetPrecision(aNumber As Decimal) As Integer
            ' Element 3 of GetBits holds the flags word, where bits 16 to 23 store the scale;
            ' shifting by 16 and masking with &HFF extracts it, so 1.250 gives 3.
            Dim lBits As Integer = Decimal.GetBits(aNumber)(3)
            Return (lBits >> 16) And &HFF
        End Function


        ''' <summary>
        ''' Supplies spreadsheet data to spreadsheet cell evaluators, serving it from a dictionary
        ''' and loading and caching it on a miss.
        ''' </summary>
        Friend Class SpreadSheetLoader
            Implements ISpreadSheetLoader
            Private ReadOnly Session As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection)
            Private ReadOnly SpreadSheets As Dictionary(Of Decimal?, BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO)

            Public Sub New(aRndvScMeCell As RndvScMe, aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), Optional aSpreadSheets As Dictionary(Of Decimal?, BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO) = Nothing)
                Me.RndvScMeCell = aRndvScMeCell
                ' A missing dictionary is replaced by an empty one. A supplied dictionary is kept
                ' by reference, so spreadsheets loaded later are also written into the caller's
                ' dictionary.
                Me.SpreadSheets = If(aSpreadSheets Is Nothing,
                    New Dictionary(Of Decimal?, RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO), aSpreadSheets)
                Me.Session = aSession
            End Sub

            Private mSampleSpreadSheetMethodCell As Sample.SampleSpreadSheetMethodCell
            ''' <summary>
            ''' Created with the session on first use and reused for later loads.
            ''' </summary>
            Private ReadOnly Property SpreadSheetMethodCell As Sample.SampleSpreadSheetMethodCell
                Get
                    If mSampleSpreadSheetMethodCell Is Nothing Then
                        mSampleSpreadSheetMethodCell = New Sample.SampleSpreadSheetMethodCell(Session)
                    End If

                    Return mSampleSpreadSheetMethodCell
                End Get
            End Property

            ''' <summary>
            ''' The method entity whose cells are searched when a spreadsheet is not cached.
            ''' </summary>
            Public Property RndvScMeCell As RndvScMe
            Public Function Load(aMethodCell As BusinessLayer.Interfaces.Model.MethodCellHeaderDTO) As BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO Implements ISpreadSheetLoader.Load
                Dim lSpreadSheetDto As BusinessLayer.Interfaces.Model.SpreadSheet.SpreadSheetDTO = Nothing

                ' A missing key or a cached Nothing both cause a load from the entity cell with
                ' the same CELL number, and the result is cached under the cell id.
                If Not SpreadSheets.TryGetValue(aMethodCell.CellId, lSpreadSheetDto) OrElse lSpreadSheetDto Is Nothing Then
                    lSpreadSheetDto = SpreadSheetMethodCell.GetSpreadSheet(RndvScMeCell.RndvScMeCell.First(Function(x) x.CELL = aMethodCell.CellId.Value))
                    SpreadSheets(aMethodCell.CellId) = lSpreadSheetDto
                End If

                Return lSpreadSheetDto
            End Function
        End Class
    End Class
End Namespace
