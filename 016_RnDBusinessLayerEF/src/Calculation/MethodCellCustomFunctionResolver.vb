' Runs custom functions called from a method's calculation expressions against that method's
' cells. Execute looks up the function by id and converts the evaluated argument values into
' calculation arguments. It tags each argument with the method cell it came from, then calls the
' function with a lazily loaded method object. The method and a cache of its cells keyed by short
' description are built on first use and kept for the life of the resolver. Results go back
' through the value set handler, and a string result also records a custom calculation execution
' event.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Calculation
Imports RnD.Calculation.ExpressionTree.NCalc
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Utilities
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Calculation
    Public Class MethodCellCustomFunctionResolver
        Inherits BusinessObject
        Implements IMethodCellCustomFunctionResolver

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(MethodCellCustomFunctionResolver))
        Private mMethodDTO As MethodFullDTO
        Private mMethod As IMethod
        ''' <summary>
        ''' Lets callers always get an IValueType: a missing number becomes the shared empty value
        ''' instead of Nothing.
        ''' </summary>
        Private Function GetNumericOrEmpty(aValue As Double?) As IValueType
            If aValue.HasValue Then
                Return New NumericValue(aValue)
            End If
            Return EmptyValue.Instance
        End Function
        ''' <summary>
        ''' Only boolean and numeric values pass; they are converted with the invariant culture, so
        ''' True becomes 1 whatever the current locale. Any other type throws, showing the value, or
        ''' a blank if it is empty.
        ''' </summary>
        Private Function GetDoubleArgument(aValue As IValueType) As Double
            Select Case aValue.ValueType
                Case ValueTypes.BooleanValue, ValueTypes.NumericValue
                    Return Convert.ToDouble(
                        aValue.GetValue(),
                        Globalization.CultureInfo.InvariantCulture)
                Case Else
                    Throw New Exception(
                        $"Invalid argument [{If(aValue.IsEmpty, "", aValue.GetValue())}]. Function only accepts numeric arguments")
            End Select
        End Function

        ''' <summary>
        ''' Numeric and boolean values fill both Value and ValueR with the same double, and strings
        ''' fill only ValueS. Any other value type, including empty, throws, so a single empty
        ''' argument makes the whole Execute call fail.
        ''' </summary>
        Private Function GetArgument(aValue As IValueType) As ICalculationArgument
            Select Case aValue.ValueType
                Case ValueTypes.BooleanValue, ValueTypes.NumericValue
                    Dim lDoubleValue As Double = Convert.ToDouble(
                        aValue.GetValue(),
                        Globalization.CultureInfo.InvariantCulture)
                    Return New CalculationArgument() With {
                        .Value = lDoubleValue,
                        .ValueR = lDoubleValue
                    }
                Case ValueTypes.StringValue
                    Return New CalculationArgument() With {
                        .ValueS = aValue.GetValue().ToString()
                    }
                Case Else
                    Throw New Exception($"Invalid argument [{If(aValue.IsEmpty, "", aValue.GetValue())}].")
            End Select
        End Function

        ''' <summary>
        ''' Built once from the DTO on first access, with data layer synchronization turned off on
        ''' the method and on each of its cells; later accesses reuse this same instance.
        ''' </summary>
        Private ReadOnly Property Method As IMethod
            Get
                If mMethod Is Nothing Then
                    mMethod = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(mMethodDTO), IMethod)
                    mMethod.DataLayerSyncronizationEnabled = False
                    For Each lMethodCell As IMethodCell In mMethod.MethodCells
                        lMethodCell.DataLayerSyncronizationEnabled = False
                    Next
                End If
                Return mMethod
            End Get
        End Property

        Private lMethodCellsById As Dictionary(Of String, IMethodCell)
        ''' <summary>
        ''' Looks a cell up by its short description and caches the result per id, so repeated
        ''' argument ids don't rescan the method's cells.
        ''' </summary>
        Private ReadOnly Property MethodCell(id As String) As IMethodCell
            Get
                If (id Is Nothing) Then
                    ' if the id is nothing, the last edited column is requested. This property is not supported yet.
                    Return Nothing
                Else
                    If lMethodCellsById Is Nothing Then
                        lMethodCellsById = New Dictionary(Of String, IMethodCell)()
                    End If
                    If lMethodCellsById.ContainsKey(id) Then
                        Return lMethodCellsById(id)
                    Else
                        Dim lMethodCell As IMethodCell = Method.MethodCells.FirstOrDefault(Function(x) x.ShortDescription = id)
                        ' A miss is cached too, as Nothing, so an unknown id is searched only once
                        ' and keeps returning Nothing.
                        lMethodCellsById(id) = lMethodCell
                        Return lMethodCell
                    End If
                End If
            End Get
        End Property

        Friend Sub New(
            aMethodDTO As MethodFullDTO,
            aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)

            Me.mMethodDTO = aMethodDTO
        End Sub

        ''' <summary>
        ''' Returns the function's numeric result, or the empty value. The handler's FunctionFound
        ''' and IsEvaluated flags tell the caller whether the function existed and produced a
        ''' result.
        ''' </summary>
        Public Function Execute(
            aFunctionId As String,
            aArguments As List(Of IValueType),
            aArgumentCellIds As List(Of String),
            aCalculationCell As ICellBase,
            aValueSSetHandler As IValueSetHandler) As IValueType _
            Implements IMethodCellCustomFunctionResolver.Execute


            ' Nothing here means the id did not resolve; that case skips straight to FunctionFound
            ' = False and an empty result.
            Dim lFunction As CustomFunctionTypes.ICustomFunctionCalculationBase = Session.CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.ICustomFunctionCalculationBase)(aFunctionId)

            ' Save current state flag
            Dim lSaveChangesState = Me.Session.SaveChangesDisabled

            ' If the function is resolved perform processing
            aValueSSetHandler.IsEvaluated = False
            If lFunction IsNot Nothing Then
                Try
                    ' Saving is disabled while custom code runs; the Finally block puts back
                    ' whatever the flag was before, even when the function throws.
                    Me.Session.SaveChangesDisabled = True
                    ' Wraps every custom code call in a stopwatch scope tied to the session and
                    ' the function.
                    Using New Utilities.CustomCodeStopwatchScope(Session, lFunction)
                        aValueSSetHandler.FunctionFound = True
                        If TypeOf lFunction Is CustomFunctionTypes.ICustomFunctionCalculationWithContext Then
                            Dim lCaclulationSetValueS = False

                            Dim lCalcFunction As CustomFunctionTypes.ICustomFunctionCalculationWithContext = DirectCast(lFunction, CustomFunctionTypes.ICustomFunctionCalculationWithContext)
                            Dim lArguments As List(Of ICalculationArgument) = aArguments.Select(AddressOf GetArgument).ToList()
                            For i As Integer = 0 To lArguments.Count - 1
                                ' Argument cell ids are read by the same index as the arguments,
                                ' so that list must be at least as long as aArguments. A Nothing
                                ' id gives the argument a Nothing context.
                                lArguments(i).Context = MethodCell(aArgumentCellIds(i))
                            Next

                            Dim lCalculationMethodCell As IMethodCell = MethodCell(aCalculationCell.Id)
                            Dim lCurrentResult As CustomCalculationResult = lCalcFunction.Execute(lArguments, Method, lCalculationMethodCell)

                            ' A dummy handler never receives string or raw values and never
                            ' triggers the execution event.
                            If lCurrentResult.ValueS IsNot Nothing AndAlso Not aValueSSetHandler.IsDummy Then
                                aValueSSetHandler.StringValue = lCurrentResult.ValueS
                                lCaclulationSetValueS = True
                                TriggerCustomCalculationExecutionEvent(lCalculationMethodCell)
                            End If

                            If lCurrentResult.ValueR IsNot Nothing AndAlso Not aValueSSetHandler.IsDummy Then
                                aValueSSetHandler.RawValue = lCurrentResult.ValueR.Value
                            End If


                            aValueSSetHandler.IsEvaluated = True
                            ' When a string was written and ValueF is absent, 0 is returned
                            ' instead of empty. For example, ValueS "abc" with ValueF Nothing
                            ' yields NumericValue(0), while the same result with a dummy handler
                            ' yields empty.
                            If Not aValueSSetHandler.IsDummy And lCaclulationSetValueS And Not lCurrentResult.ValueF.HasValue Then
                                Return New NumericValue(0)
                            End If

                            Return GetNumericOrEmpty(lCurrentResult.ValueF)
                        ElseIf TypeOf lFunction Is IMethodCellCustomCalculation Then
                            Dim lCalcFunction As IMethodCellCustomCalculation = DirectCast(lFunction, IMethodCellCustomCalculation)
                            ' This kind of function gets the plain argument values, with no
                            ' conversion and no cell context, and a Nothing result is turned into
                            ' empty.
                            Dim lResult As IValueType = lCalcFunction.Execute(aArguments.Select(Function(x) x.GetValue()).ToList(), Method, MethodCell(aCalculationCell.Id))
                            aValueSSetHandler.IsEvaluated = True
                            If lResult Is Nothing Then
                                lResult = EmptyValue.Instance
                            End If
                            Return lResult

                        End If
                    End Using

                Catch ex As Exception
                    ' Every failure inside the Try, including argument conversion errors, is
                    ' logged here with the original exception. The BusinessException thrown to the
                    ' caller carries only the translated message, not the inner exception.
                    Dim lMessageLog As String = $"Custom function invocation '{aFunctionId.ToString()}' of type '{GetType(ICustomFunctionCalculationBase).Name}' failed!"
                    Log.Error(lMessageLog, ex)
                    Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aFunctionId.ToString(), GetType(ICustomFunctionCalculationBase).Name))
                Finally
                    ' always restore saveChangedDisabled state
                    Me.Session.SaveChangesDisabled = lSaveChangesState
                End Try

            Else
                aValueSSetHandler.FunctionFound = False
            End If


            ' Reached when the function was not found, or when it implements neither of the two
            ' handled interfaces.
            Return EmptyValue.Instance
        End Function

        ''' <summary>
        ''' Finds the row whose seven keys match the cell's identifiers, with any missing identifier
        ''' treated as 0. The event is inserted only when such a row exists.
        ''' </summary>
        Private Sub TriggerCustomCalculationExecutionEvent(aMethodCell As IMethodCell)
            ' Log custom code execution to DB
            Dim lSCVals = New With {
                .ID_SAMPLE = aMethodCell.Sample.GetValueOrDefault(),
                .ID_PARAMETERGROUP = aMethodCell.ParameterGroup.GetValueOrDefault(),
                .ID_PARAMETERGROUPNODE = aMethodCell.ParameterGroupNode.GetValueOrDefault(),
                .ID_PARAMETER = aMethodCell.Parameter.GetValueOrDefault(),
                .ID_PARAMETERNODE = aMethodCell.ParameterNode.GetValueOrDefault(),
                .ID_METHOD = aMethodCell.Method.GetValueOrDefault(),
                .ID_METHODNODE = aMethodCell.MethodNode.GetValueOrDefault()
            }

            ' All seven keys must match exactly; if several rows match, the first one is used.
            Dim lSC = Session.Context.RndvScMe.FirstOrDefault(Function(x) x.SC = lSCVals.ID_SAMPLE AndAlso
                    x.PG = lSCVals.ID_PARAMETERGROUP AndAlso
                    x.PGNODE = lSCVals.ID_PARAMETERGROUPNODE AndAlso
                    x.PA = lSCVals.ID_PARAMETER AndAlso
                    x.PANODE = lSCVals.ID_PARAMETERNODE AndAlso
                    x.ME = lSCVals.ID_METHOD AndAlso
                    x.MENODE = lSCVals.ID_METHODNODE)
            If lSC IsNot Nothing Then
                InsertEvent(lSC, EventType.CustomCalculationExecution)
            End If
        End Sub
    End Class
End Namespace
