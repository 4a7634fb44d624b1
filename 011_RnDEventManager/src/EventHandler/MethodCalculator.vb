' Derives a parameter's value from the results of its methods, choosing a strategy by the
' parameter's CALC_METHOD: average, custom function, first executed, last executed, or a direct
' copy. Calculate is the entry point: it resolves the parameter's customization object,
' dispatches, and restores the session's authorization flag. Each strategy first applies the
' MIN_NR_RESULTS convention, then counts the methods holding a numeric VALUE_F or a non-empty
' VALUE_S. When there are enough results, it writes a value through IParameter.SaveValue and has
' the LifecycleManager evaluate the parent parameter with the event held by the instance.
' GetFormat and GetConvertedValue turn a single method's result into the parameter's unit and
' format, and helper objects are created lazily from the same Session.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Constant
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.CustomFunctions
Imports RnD.CustomFunctionTypes
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.BaseTypes
Imports RnD.Model

Namespace EventHandler

    ''' <summary>
    ''' Relies on the inherited Session for the authorization flag, the data context, the custom
    ''' function resolver and the construction of every lazily created helper.
    ''' </summary>
    Public Class MethodCalculator
        Inherits RnD.BusinessLayer.EF.Base.SessionObject

        Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(MethodCalculator))
        ''' <summary>
        ''' The event being handled; every EvaluateLifecycle call in this class passes it along with
        ''' the parameter.
        ''' </summary>
        Private ReadOnly mEvent As EventData
        ''' <summary>
        ''' Backing fields for the lazily created helper properties near the end of the class; each
        ''' is built from Session on first use.
        ''' </summary>
        Private mCustomizationHelper As CustomizationHelper
        Private mLifecycleManager As LifecycleManager
        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Private mUnitConverter As UnitConverter
        Private mValueFormatter As RnD.BusinessLayer.EF.Common.ValueFormatter

        ''' <summary>
        ''' A LifecycleManager passed here is reused; if Nothing is passed, the LifecycleManager
        ''' property creates one on first use.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData, ByVal aLifecycleManager As LifecycleManager)
            MyBase.New(aSession)
            mEvent = aEvent
            mLifecycleManager = aLifecycleManager
            sLogger.Info("MethodCalculator instance created.")
        End Sub

        ''' <summary>
        ''' A CALC_METHOD value that matches none of the five cases falls through the Select with no
        ''' calculation, no save and no lifecycle evaluation.
        ''' </summary>
        Friend Sub Calculate(ByVal aMethod As RnD.EventManager.DomainModel.Method)

            ' The caller's setting is saved so the Finally block can put it back even when a
            ' strategy throws.
            Dim lDisableAuthorizationCheck = Session.DisableAuthorizationCheck
            Session.DisableAuthorizationCheck = True
            Try
                ' The strategies write through the customization object rather than the raw
                ' entity, so anything that does not implement IParameter is rejected before any
                ' calculation starts.
                Dim lParameter = TryCast(CustomizationHelper.GetCustomizationObject(aMethod.Parameter.OriginalEntity), RnD.Model.IParameter)
                If lParameter Is Nothing Then Throw New RnD.Common.Exceptions.BusinessException("The object received as an argument is not a parameter!")

                Select Case aMethod.Parameter.Entity.CALC_METHOD

                    Case CalculationMethod.A
                        CalculateAverage(aMethod, lParameter)

                    Case CalculationMethod.C
                        CalculateCustomFunction(aMethod, lParameter)

                    Case CalculationMethod.F
                        CalculateFirstExecuted(aMethod, lParameter)

                    Case CalculationMethod.L
                        CalculateLastExecuted(aMethod, lParameter)

                    Case CalculationMethod.N
                        NoCalculation(aMethod, lParameter)

                End Select

            Finally
                Session.DisableAuthorizationCheck = lDisableAuthorizationCheck
            End Try

        End Sub

        ''' <summary>
        ''' Copies the result of the triggering method itself, not that of any other method, onto
        ''' the parameter once enough methods across the parameter hold results.
        ''' </summary>
        Private Sub NoCalculation(aMethod As RnD.EventManager.DomainModel.Method, aCustomizationParameter As RnD.Model.IParameter)

            CheckMinNrResultConvention(aMethod)

            Dim lResultsList = aMethod.Parameter.Methods.Where(Function(x) x.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(x.Entity.VALUE_S))
            ' A result is a numeric VALUE_F or a non-empty VALUE_S. Unlike the average, this count
            ' does not exclude SS CANCELED_SS. A MIN_NR_RESULTS of 0 or -1 always passes.
            Dim lCalculate = lResultsList.Count() >= aMethod.Parameter.Entity.MIN_NR_RESULTS
            If Not lCalculate Then Return

            ' If the triggering method has no result of its own, nothing is saved and the
            ' lifecycle is not evaluated, even when other methods have results.
            If aMethod.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(aMethod.Entity.VALUE_S) Then

                Dim lCalculatedFormat As String = GetFormat(aMethod, aCustomizationParameter)
                ' The value is converted to the parameter's unit and format, but SaveValue below
                ' receives the method's own FORMAT and UNIT.
                Dim lConvertedValue As ConvertResult = GetConvertedValue(aCustomizationParameter, aMethod, lCalculatedFormat)

                ' MAP method
                aCustomizationParameter.SaveValue(lConvertedValue.DecimalValue, lConvertedValue.StringValue, aMethod.Entity.FORMAT, aMethod.Entity.UNIT, False)

                sLogger.Info("Evaluating parent object (parameter) life-cycle.")
                LifecycleManager.EvaluateLifecycle(aMethod.Parameter, mEvent)

            End If

        End Sub

        ''' <summary>
        ''' Shadows hides any inherited member with the same name. The parameter's own Format wins;
        ''' the method's FORMAT is used only when the parameter's is Nothing, empty or whitespace.
        ''' </summary>
        Private Shadows Function GetFormat(aMethod As RnD.EventManager.DomainModel.Method, ByVal aCustomizationParameter As RnD.Model.IParameter) As String

            Dim lCalculatedFormat As String = aCustomizationParameter.Format
            If String.IsNullOrWhiteSpace(lCalculatedFormat) Then
                lCalculatedFormat = aMethod.Entity.FORMAT
            End If

            Return lCalculatedFormat

        End Function

        ''' <summary>
        ''' The count check matches NoCalculation. Once it passes, the parameter's end date is
        ''' stamped and its lifecycle evaluated whether or not the custom function exists.
        ''' </summary>
        Private Sub CalculateCustomFunction(ByVal aMethod As RnD.EventManager.DomainModel.Method, ByVal aCustomizationParameter As RnD.Model.IParameter)

            CheckMinNrResultConvention(aMethod)

            Dim lResultsList = aMethod.Parameter.Methods.Where(Function(x) x.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(x.Entity.VALUE_S))
            Dim lCalculate = lResultsList.Count() >= aMethod.Parameter.Entity.MIN_NR_RESULTS
            If Not lCalculate Then Return

            ' CALC_CF names the function to resolve; it must implement
            ' ICustomParameterCalculation, which receives the parameter object and writes any
            ' result itself.
            Dim lCustomFunction = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomParameterCalculation)(aMethod.Parameter.Entity.CALC_CF)

            ' Set before Execute, so the custom function sees the current client-time end date and
            ' can overwrite it.
            aCustomizationParameter.ExecutionEndDate = TimeZone.ClientTimeZoneNow
            If lCustomFunction IsNot Nothing Then
                Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                    ' The call runs inside a CustomCodeStopwatchScope that is disposed as soon as
                    ' Execute returns or throws.
                    lCustomFunction.Execute(aCustomizationParameter)
                End Using
            Else
                ' A missing function is only logged. The end date stays set and the lifecycle
                ' evaluation below still runs.
                sLogger.Error(String.Format("Parameter calculation custom function '{0}' was not found!", aMethod.Parameter.Entity.CALC_CF))
            End If

            sLogger.Info("Evaluating parent object (parameter) life-cycle.")
            LifecycleManager.EvaluateLifecycle(aMethod.Parameter, mEvent)

        End Sub

        ''' <summary>
        ''' Methods with SS CANCELED_SS are neither counted nor waited for. Every other method must
        ''' have EXEC_END_DATE before anything is saved.
        ''' </summary>
        Private Sub CalculateAverage(ByVal aMethod As RnD.EventManager.DomainModel.Method, ByVal aCustomizationParameter As RnD.Model.IParameter)

            ' With MIN_NR_RESULTS = -1 the parameter dates are cleared here, and the count check
            ' below still passes because any count is at least -1.
            CheckMinNrResultConvention(aMethod)

            ' Any method whose SS has no value throws on SS.Value here and in the All check below,
            ' so SS is expected to be set on every method.
            Dim lResultsCount = aMethod.Parameter.Methods.Where(Function(x) x.Entity.SS.Value <> DBConstants.CANCELED_SS AndAlso (x.Entity.VALUE_F.HasValue OrElse (x.Entity.VALUE_S IsNot Nothing AndAlso x.Entity.VALUE_S.Length > 0))).Count()
            Dim lAllMethodsWithResultsDone = aMethod.Parameter.Methods.All(Function(aPa) aPa.Entity.EXEC_END_DATE.HasValue OrElse aPa.Entity.SS.Value = DBConstants.CANCELED_SS)

            ' Both conditions must hold. For example, with MIN_NR_RESULTS = 2, two results and a
            ' third method not yet finished and not canceled, nothing is saved until a later event
            ' finds that method done.
            If lResultsCount >= aMethod.Parameter.Entity.MIN_NR_RESULTS Then

                If lAllMethodsWithResultsDone Then

                    Dim lNewFormat As String = aMethod.Parameter.Entity.FORMAT
                    Dim lNewUnit As String = aMethod.Parameter.Entity.UNIT

                    ' try to set the parameter display unit to the first method display unit (the method with the smalest monitor order
                    If String.IsNullOrWhiteSpace(lNewUnit) Then
                        ' Methods are ordered by MENODE, and the first one with a non-blank UNIT
                        ' supplies it. If none has a unit, lNewUnit stays blank.
                        Dim lFirstMethodWithUnitSet = aMethod.Parameter.Methods.OrderBy(Function(x) x.Entity.MENODE).FirstOrDefault(Function(x) Not String.IsNullOrWhiteSpace(x.Entity.UNIT))
                        If lFirstMethodWithUnitSet IsNot Nothing Then lNewUnit = lFirstMethodWithUnitSet.Entity.UNIT
                    End If

                    ' calculate average value
                    Dim lCalculateValue As Double? = 0.0 ' sum the values
                    ' Counts only the numeric values that enter the sum, which can be fewer than
                    ' lResultsCount because text-only results are counted there but not averaged.
                    Dim lNumberOfMethods As Integer = 0 ' the number of methods which where calculated
                    Dim lAverageValue As Double? = Nothing
                    Dim lAverageText As String = Nothing

                    ' With exactly one result, the value is copied rather than averaged, so a
                    ' text-only result can still be saved.
                    If lResultsCount = 1 Then

                        ' Single cannot fail here because the same predicate produced a count of
                        ' exactly 1.
                        Dim lSingleMethodWithResult = aMethod.Parameter.Methods.Single(Function(x) x.Entity.SS.Value <> DBConstants.CANCELED_SS AndAlso (x.Entity.VALUE_F.HasValue OrElse (x.Entity.VALUE_S IsNot Nothing AndAlso x.Entity.VALUE_S.Length > 0)))
                        lNewFormat = GetFormat(lSingleMethodWithResult, aCustomizationParameter)

                        ' This path converts to the parameter's Unit and takes its format from
                        ' GetFormat, but it still saves lNewUnit, which may come from the
                        ' parameter or a method.
                        Dim lConvertedValue As ConvertResult = GetConvertedValue(aCustomizationParameter, lSingleMethodWithResult, lNewFormat)

                        lAverageValue = lConvertedValue.DecimalValue
                        lAverageText = lConvertedValue.StringValue

                    Else

                        ' more than one method has results
                        ' build average value
                        For Each lParameterMethod In aMethod.Parameter.Methods
                            ' Only VALUE_F takes part. A method with just VALUE_S adds nothing to
                            ' the sum or to lNumberOfMethods.
                            If (lParameterMethod.Entity.SS <> DBConstants.CANCELED_SS) AndAlso lParameterMethod.Entity.VALUE_F IsNot Nothing Then
                                ' Each value is converted from its own method's unit to lNewUnit
                                ' before summing, so mixed units average in one unit.
                                lCalculateValue += UnitConverter.Convert(lParameterMethod.Entity.UNIT, lParameterMethod.Entity.VALUE_F.Value, lNewUnit)
                                lNumberOfMethods += 1
                            End If
                        Next

                        ' calculating average value
                        If lNumberOfMethods <> 0 Then

                            ' Example: values 10 and 20, already in lNewUnit, give 30 / 2 = 15. If
                            ' every counted result was text-only, the divisor stays 0 and
                            ' lAverageValue stays Nothing.
                            lAverageValue = lCalculateValue / lNumberOfMethods

                        End If

                    End If

                    ' Stamped even when the value check below fails, for example when all results
                    ' were text-only in the multi-result case, where lAverageText is never set.
                    aCustomizationParameter.ExecutionEndDate = TimeZone.ClientTimeZoneNow
                    ' The lifecycle evaluation after this runs whether or not a value was saved.
                    If lAverageValue IsNot Nothing OrElse (lAverageText IsNot Nothing AndAlso lAverageText.Length > 0) Then
                        ' MAP method
                        aCustomizationParameter.SaveValue(lAverageValue, lAverageText, lNewFormat, lNewUnit, False)
                    End If
                    sLogger.Info("Evaluating parent object (parameter) life-cycle.")
                    LifecycleManager.EvaluateLifecycle(aMethod.Parameter, mEvent)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Waits until every method, without exception, has EXEC_END_DATE. It then takes the latest
        ''' one whose Status.SS is not CANCELED_SS.
        ''' </summary>
        Private Sub CalculateLastExecuted(ByVal aMethod As RnD.EventManager.DomainModel.Method, ByVal aCustomizationParameter As RnD.Model.IParameter)

            ' The count below does not exclude canceled methods, unlike the average, so a canceled
            ' method that holds a value still counts toward MIN_NR_RESULTS.
            CheckMinNrResultConvention(aMethod)

            Dim lResultsCount = aMethod.Parameter.Methods.Where(Function(x) x.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(x.Entity.VALUE_S)).Count()
            ' Unlike the average, a canceled method without EXEC_END_DATE keeps the whole
            ' calculation waiting.
            Dim lAllMethodsWithResultsDone = aMethod.Parameter.Methods.All(Function(aPa) aPa.Entity.EXEC_END_DATE.HasValue)

            If lResultsCount >= aMethod.Parameter.Entity.MIN_NR_RESULTS Then

                If lAllMethodsWithResultsDone Then

                    ' get the last executed method
                    Dim lLastExecutedMethod = aMethod.Parameter.Methods.OrderByDescending(Function(x) x.Entity.EXEC_END_DATE).FirstOrDefault(Function(x) x.Entity.EXEC_END_DATE.HasValue AndAlso x.Status.SS <> DBConstants.CANCELED_SS)

                    ' Stamped once all methods are done, even if the chosen method has no result
                    ' and nothing is saved below.
                    aCustomizationParameter.ExecutionEndDate = TimeZone.ClientTimeZoneNow
                    If lLastExecutedMethod IsNot Nothing AndAlso (lLastExecutedMethod.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(lLastExecutedMethod.Entity.VALUE_S)) Then

                        Dim lConvertedValue As New ConvertResult
                        lConvertedValue.DecimalValue = lLastExecutedMethod.Entity.VALUE_F
                        lConvertedValue.StringValue = lLastExecutedMethod.Entity.VALUE_S

                        ' The lookup uses the triggering method's ME and MT_VERSION, not the
                        ' chosen method's, so MT_VERSION must have a value. AsEnumerable loads the
                        ' RndvMtMr rows before filtering in memory.
                        Dim lMtMr = Session.Context.RndvMtMr.AsEnumerable.Where(Function(x) x.MT = aMethod.Entity.ME AndAlso x.VERSION = aMethod.Entity.MT_VERSION.Value).FirstOrDefault

                        ' Three outcomes: no matching row means convert; a row with no limits set
                        ' means convert; a row with any of the four limits set keeps the raw
                        ' VALUE_F and VALUE_S unconverted.
                        If lMtMr IsNot Nothing Then

                            If lMtMr.H_DETECTION_LIMIT Is Nothing AndAlso lMtMr.H_DETERM_LIMIT Is Nothing AndAlso lMtMr.L_DETECTION_LIMIT Is Nothing AndAlso lMtMr.L_DETERM_LIMIT Is Nothing Then

                                Dim lCalculatedFormat = GetFormat(lLastExecutedMethod, aCustomizationParameter)
                                lConvertedValue = GetConvertedValue(aCustomizationParameter, lLastExecutedMethod, lCalculatedFormat)

                            End If

                        Else
                            Dim lCalculatedFormat = GetFormat(lLastExecutedMethod, aCustomizationParameter)
                            lConvertedValue = GetConvertedValue(aCustomizationParameter, lLastExecutedMethod, lCalculatedFormat)
                        End If

                        ' map parameter.value from last executed method.value
                        aCustomizationParameter.SaveValue(lConvertedValue.DecimalValue, lConvertedValue.StringValue, lLastExecutedMethod.Entity.FORMAT, lLastExecutedMethod.Entity.UNIT, False)
                        ' Reached only when a value was saved, so a last-executed method without a
                        ' result leaves the lifecycle unevaluated.
                        sLogger.Info("Evaluating parent object (parameter) life-cycle.")
                        LifecycleManager.EvaluateLifecycle(aMethod.Parameter, mEvent)

                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Unlike last-executed, this does not wait for all methods to finish. It takes the
        ''' earliest EXEC_END_DATE among methods whose SS is not CANCELED_SS, and sets the end date
        ''' only when a value is saved.
        ''' </summary>
        Private Sub CalculateFirstExecuted(ByVal aMethod As RnD.EventManager.DomainModel.Method, ByVal aCustomizationParameter As RnD.Model.IParameter)

            ' Same count rule as NoCalculation: canceled methods with values still count toward
            ' MIN_NR_RESULTS.
            CheckMinNrResultConvention(aMethod)

            Dim lResultsList = aMethod.Parameter.Methods.Where(Function(x) x.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(x.Entity.VALUE_S))
            Dim lCalculate = lResultsList.Count() >= aMethod.Parameter.Entity.MIN_NR_RESULTS
            If Not lCalculate Then Return

            ' Unfinished methods and those with Entity.SS equal to CANCELED_SS are skipped, and
            ' the earliest end date wins. A later event can therefore save a different value only
            ' if an earlier end date appears.
            Dim lFirstExecutedMethod = aMethod.Parameter.Methods.Where(Function(x) x.Entity.EXEC_END_DATE.HasValue AndAlso x.Entity.SS.Value <> DBConstants.CANCELED_SS).OrderBy(Function(x) x.Entity.EXEC_END_DATE).FirstOrDefault
            If lFirstExecutedMethod IsNot Nothing AndAlso (lFirstExecutedMethod.Entity.VALUE_F.HasValue OrElse Not String.IsNullOrEmpty(lFirstExecutedMethod.Entity.VALUE_S)) Then

                Dim lConvertedValue As New ConvertResult
                lConvertedValue.DecimalValue = lFirstExecutedMethod.Entity.VALUE_F
                lConvertedValue.StringValue = lFirstExecutedMethod.Entity.VALUE_S

                ' Same limit lookup as CalculateLastExecuted: it is keyed on the triggering
                ' method, and a row with any detection or determination limit suppresses
                ' conversion.
                Dim lMtMr = Session.Context.RndvMtMr.AsEnumerable.Where(Function(x) x.MT = aMethod.Entity.ME AndAlso x.VERSION = aMethod.Entity.MT_VERSION.Value).FirstOrDefault

                If lMtMr IsNot Nothing Then

                    If lMtMr.H_DETECTION_LIMIT Is Nothing AndAlso lMtMr.H_DETERM_LIMIT Is Nothing AndAlso lMtMr.L_DETECTION_LIMIT Is Nothing AndAlso lMtMr.L_DETERM_LIMIT Is Nothing Then

                        Dim lCalculatedFormat = GetFormat(lFirstExecutedMethod, aCustomizationParameter)
                        lConvertedValue = GetConvertedValue(aCustomizationParameter, lFirstExecutedMethod, lCalculatedFormat)

                    End If

                Else
                    Dim lCalculatedFormat = GetFormat(lFirstExecutedMethod, aCustomizationParameter)
                    lConvertedValue = GetConvertedValue(aCustomizationParameter, lFirstExecutedMethod, lCalculatedFormat)
                End If

                ' The saved FORMAT and UNIT are the chosen method's own, even when the value was
                ' converted to the parameter's unit.
                aCustomizationParameter.ExecutionEndDate = TimeZone.ClientTimeZoneNow
                aCustomizationParameter.SaveValue(lConvertedValue.DecimalValue, lConvertedValue.StringValue, lFirstExecutedMethod.Entity.FORMAT, lFirstExecutedMethod.Entity.UNIT, False)
                sLogger.Info("Evaluating parent object (parameter) life-cycle.")
                LifecycleManager.EvaluateLifecycle(aMethod.Parameter, mEvent)

            End If

        End Sub

        ''' <summary>
        ''' The method argument may be any method whose result is being copied, not only the last
        ''' executed one. Conversion applies only to a numeric VALUE_F; a text-only result passes
        ''' through unchanged.
        ''' </summary>
        Private Function GetConvertedValue(ByVal aCustomizationParameter As RnD.Model.IParameter, ByVal lLastExecutedMethod As RnD.EventManager.DomainModel.Method,
                                           ByVal aFormat As String) As ConvertResult

            Dim lConvertedValue As New ConvertResult
            lConvertedValue.DecimalValue = lLastExecutedMethod.Entity.VALUE_F
            ' Becomes True only when the numeric value was converted or needs a different format,
            ' and only then is the text rebuilt.
            Dim lArguments As Boolean = False

            ' apply unit conversion if needed
            If Not String.IsNullOrWhiteSpace(aCustomizationParameter.Unit) AndAlso
                                        String.Compare(aCustomizationParameter.Unit, lLastExecutedMethod.Entity.UNIT) <> 0 Then
                ' Reached when the parameter has a non-blank Unit that differs from the method's
                ' UNIT; String.Compare is case-sensitive, so units that differ only in case are
                ' converted too.
                If lConvertedValue.DecimalValue IsNot Nothing Then
                    lConvertedValue.DecimalValue = UnitConverter.Convert(lLastExecutedMethod.Entity.UNIT, lConvertedValue.DecimalValue.Value, aCustomizationParameter.Unit)
                    lArguments = True
                End If
            End If

            ' analyze if the format is different
            If Not String.IsNullOrWhiteSpace(aCustomizationParameter.Format) AndAlso
                    String.Compare(aCustomizationParameter.Format, lLastExecutedMethod.Entity.FORMAT) <> 0 Then
                ' A format difference alone does not change the number; it only forces the text to
                ' be regenerated from it with aFormat.
                If lConvertedValue.DecimalValue IsNot Nothing Then
                    lArguments = True
                End If
            End If

            ' check if arguments where modified
            If lArguments Then
                ' DecimalValue cannot be Nothing here because lArguments is only set when it has a
                ' value. The method's VALUE_S is passed to FormatResult along with the number.
                lConvertedValue.StringValue = ValueFormatter.FormatResult(Convert.ToDecimal(lConvertedValue.DecimalValue), lLastExecutedMethod.Entity.VALUE_S, aFormat).StringValue
            Else
                lConvertedValue.StringValue = lLastExecutedMethod.Entity.VALUE_S
            End If

            Return lConvertedValue

        End Function

        ''' <summary>
        ''' A MIN_NR_RESULTS of -1 clears the parameter's execution start and end dates and
        ''' evaluates its lifecycle, while the calling strategy continues afterwards. Any other
        ''' value leaves the parameter untouched.
        ''' </summary>
        Private Sub CheckMinNrResultConvention(ByVal aMethod As RnD.EventManager.DomainModel.Method)

            Dim lMinNrResults = aMethod.Parameter.Entity.MIN_NR_RESULTS
            ' Runs before any strategy's own end-date stamping, so a strategy that later saves a
            ' value sets ExecutionEndDate again through the customization object.
            If lMinNrResults = -1 Then
                aMethod.Parameter.Entity.EXEC_START_DATE = Nothing
                aMethod.Parameter.Entity.EXEC_END_DATE = Nothing
                LifecycleManager.EvaluateLifecycle(aMethod.Parameter, mEvent)
            End If

        End Sub

        ''' <summary>
        ''' This helper and the four below are created on first access from Session and then reused
        ''' for the life of the calculator.
        ''' </summary>
        Private ReadOnly Property CustomizationHelper As CustomizationHelper
            Get
                If mCustomizationHelper Is Nothing Then
                    mCustomizationHelper = New CustomizationHelper(Session)
                End If
                Return mCustomizationHelper
            End Get
        End Property

        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        ''' <summary>
        ''' Returns the instance given to the constructor if there was one; otherwise one is created
        ''' here on first use.
        ''' </summary>
        Private ReadOnly Property LifecycleManager As LifecycleManager
            Get
                If mLifecycleManager Is Nothing Then
                    mLifecycleManager = New LifecycleManager(Session)
                End If
                Return mLifecycleManager
            End Get
        End Property

        Private ReadOnly Property UnitConverter As UnitConverter
            Get
                If mUnitConverter Is Nothing Then
                    mUnitConverter = New UnitConverter(Session)
                End If
                Return mUnitConverter
            End Get
        End Property

        Private ReadOnly Property ValueFormatter As RnD.BusinessLayer.EF.Common.ValueFormatter
            Get
                If mValueFormatter Is Nothing Then mValueFormatter = New RnD.BusinessLayer.EF.Common.ValueFormatter(Session)
                Return mValueFormatter
            End Get
        End Property

        ''' <summary>
        ''' Holds the numeric and text forms of a result together; either may be Nothing, and
        ''' SaveValue receives both.
        ''' </summary>
        Private Class ConvertResult
            Property DecimalValue As Double?
            Property StringValue As String
        End Class

    End Class

End Namespace
