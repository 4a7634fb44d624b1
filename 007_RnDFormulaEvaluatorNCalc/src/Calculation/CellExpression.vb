' Evaluates one cell's formula with NCalc, answering common math, text and logic functions itself
' and passing any other function name to subscribers through an event. The constructor compiles
' the formula, appends a marker to the root function call's name, and wires NCalc's function and
' parameter callbacks into this class. TryExecuteCustomFunction strips the marker and matches the
' name; unmatched names go out through EvaluateFunction with ValueSetHandler for the marked root
' call and FakeValueSetHandler for every other call. Parameter lookups are forwarded unchanged
' through EvaluateParameter. Subscribers should attach before Evaluate is called; the second
' constructor wires up neither callback.
Imports NCalc
Imports RnD.Calculation

Namespace Calculation
Public Class CellExpression

#Region "Constants"

    'Adds a few basic mathematical constants and functions.
    'Constants
    Const PI As Double = Math.PI
    Const E As Double = Math.E

#End Region

    ''' <summary>
    ''' Both fields stay Nothing or unwired when the object comes from the second constructor.
    ''' </summary>
    Protected mNCalcExpression As Global.NCalc.Expression
    ''' <summary>
    ''' The compiled tree is kept separately so its root node can be renamed before the Expression
    ''' is built from it.
    ''' </summary>
    Protected mNCalcLogicalExpression As Global.NCalc.Domain.LogicalExpression

#Region "Global Variables"
    Private _Cell As ICellBase
#End Region

#Region "Properties"
    Public ReadOnly Property Cell As ICellBase
        Get
            Return _Cell
        End Get
    End Property

    ''' <summary>
    ''' Passed with calls to the root function only; FakeValueSetHandler, built with True, goes with
    ''' all nested calls.
    ''' </summary>
    Public Property ValueSetHandler As IValueSetHandler = New ValueSetHandler(False)

    Private Property FakeValueSetHandler As ValueSetHandler = New ValueSetHandler(True)

    ''' <summary>
    ''' For example, a formula "Foo(Bar(1))" is evaluated as "Foo_MainFunction(Bar(1))", so Foo is
    ''' marked and Bar is not.
    ''' </summary>
    Const OuterMostFunctionMarker As String = "_MainFunction"
#End Region

    Public Sub New(ByVal aFormula As String, ByVal aCell As ICellBase)
        _Cell = aCell
        ' Compiled with caching off, so the renaming below changes only this expression's tree.
        mNCalcLogicalExpression = Global.NCalc.Expression.Compile(aFormula, True)

        ' Only a root function call is marked; in "Foo(1) + 2" the root is the addition, so no
        ' call carries the marker.
        If TypeOf (mNCalcLogicalExpression) Is Global.NCalc.Domain.[Function] Then
            Dim myFunction = DirectCast(mNCalcLogicalExpression, Global.NCalc.Domain.[Function])
            myFunction.Identifier.Name = myFunction.Identifier.Name & OuterMostFunctionMarker
        End If

        ' Built from the renamed tree, so NCalc reports the marked name when it reaches the root
        ' call.
        mNCalcExpression = New Global.NCalc.Expression(mNCalcLogicalExpression)
        AddHandler mNCalcExpression.EvaluateFunction, AddressOf FunctionEvaluated
        AddHandler mNCalcExpression.EvaluateParameter, AddressOf ParameterEvaluated
    End Sub

    ''' <summary>
    ''' This expression keeps its own handlers; Cell stays Nothing.
    ''' </summary>
    Public Sub New(aNCalcExpression As Global.NCalc.Expression)
        mNCalcExpression = aNCalcExpression
    End Sub

    ''' <summary>
    ''' Each call evaluates again from scratch and fires the callbacks again.
    ''' </summary>
    Public Function Evaluate() As Object
        Return mNCalcExpression.Evaluate()
    End Function

    'Calls when you calculate an mNCalcExpression like this: expression("Avg(1,2,%{MyField})")
    Private Sub FunctionEvaluated(ByVal name As String, ByVal args As FunctionArgs)
        'Try to execute custom functions
        TryExecuteCustomFunction(name, args)
    End Sub

    Private Sub ParameterEvaluated(ByVal name As String, ByVal args As ParameterArgs)
        RaiseEvent EvaluateParameter(name, args)
    End Sub

    ''' <summary>
    ''' Each case below evaluates its own argument expressions, so arguments are computed only when
    ''' used. Numeric arguments are usually converted to text and parsed again; text that does not
    ''' parse throws, and a missing argument index throws.
    ''' </summary>
    Public Sub TryExecuteCustomFunction(ByVal aName As String, arguments As FunctionArgs)
        Dim name As String
        ' Strips the outermost-call suffix before matching, e.g. "Foo_MainFunction" is matched as
        ' "Foo". The original name is kept in aName for choosing the handler below.
        If aName.EndsWith(OuterMostFunctionMarker) Then
            name = aName.Substring(0, aName.Length - OuterMostFunctionMarker.Length)
        Else
            name = aName
        End If

        With arguments
            ' Matching ignores case, so "SIN" and "sin" take the same branch.
            Select Case name.ToLower
                Case "j0" : arguments.Result = SpecialFunctions.J0(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "j1" : arguments.Result = SpecialFunctions.J1(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "y0" : arguments.Result = SpecialFunctions.Y0(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "y1" : arguments.Result = SpecialFunctions.Y1(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "jn" : arguments.Result = SpecialFunctions.Jn(Integer.Parse(.Parameters(0).Evaluate().ToString), Double.Parse(.Parameters(1).Evaluate().ToString))
                Case "yn" : arguments.Result = SpecialFunctions.Yn(Integer.Parse(.Parameters(0).Evaluate().ToString), Double.Parse(.Parameters(1).Evaluate().ToString))

                Case "sinh" : arguments.Result = SpecialFunctions.Sinh(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "cosh" : arguments.Result = SpecialFunctions.Cosh(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "tanh" : arguments.Result = SpecialFunctions.Tanh(Double.Parse(.Parameters(0).Evaluate().ToString))

                ' These three read their argument in degrees: sin(90) becomes Sin(0.5 * PI), which
                ' is 1.
                Case "sin" : arguments.Result = SpecialFunctions.Sin(FromDegreesToRadians(Double.Parse(.Parameters(0).Evaluate().ToString)))
                Case "cos" : arguments.Result = SpecialFunctions.Cos(FromDegreesToRadians(Double.Parse(.Parameters(0).Evaluate().ToString)))
                Case "tan" : arguments.Result = SpecialFunctions.Tan(FromDegreesToRadians(Double.Parse(.Parameters(0).Evaluate().ToString)))

                ' No degree conversion is applied to these arguments or results.
                Case "atan" : arguments.Result = SpecialFunctions.Atan(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "asin" : arguments.Result = SpecialFunctions.Asin(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "acos" : arguments.Result = SpecialFunctions.Acos(Double.Parse(.Parameters(0).Evaluate().ToString))

                ' "log" is base 10; "ln" is the natural logarithm.
                Case "log" : arguments.Result = SpecialFunctions.Log10(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "ln" : arguments.Result = SpecialFunctions.Ln(Double.Parse(.Parameters(0).Evaluate().ToString))

                ' Doubles its argument: x2(3) gives 6.
                Case "x2" : arguments.Result = (2 * Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "ceil" : arguments.Result = Math.Ceiling(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "floor" : arguments.Result = Math.Floor(Double.Parse(.Parameters(0).Evaluate().ToString))
                ' Both values are parsed as Integer: fmod(7, 3) gives 1, text such as "7.5" fails
                ' to parse, and a divisor of 0 throws.
                Case "fmod" : arguments.Result = (Integer.Parse(.Parameters(0).Evaluate().ToString) Mod Integer.Parse(.Parameters(1).Evaluate().ToString))
                Case "fabs" : arguments.Result = Math.Abs(Double.Parse(.Parameters(0).Evaluate().ToString))

                'Exponential functions
                Case "exp" : arguments.Result = SpecialFunctions.Exp(Double.Parse(.Parameters(0).Evaluate().ToString))
                Case "pow" : arguments.Result = SpecialFunctions.Pow(Double.Parse(.Parameters(0).Evaluate().ToString), Double.Parse(.Parameters(1).Evaluate().ToString))
                Case "sqrt" : arguments.Result = Math.Sqrt(Convert.ToDouble(.Parameters(0).Evaluate()))

                ' With no arguments Max throws, and so does Min below; Sum returns 0.
                Case "max"
                    Dim vals As List(Of Double) = New List(Of Double)
                    Dim val As Double
                    For Each NCalcExpression As Global.NCalc.Expression In .Parameters
                        val = Convert.ToDouble(NCalcExpression.Evaluate())
                        vals.Add(val)
                    Next
                    arguments.Result = vals.Max

                Case "min"
                    Dim vals As List(Of Double) = New List(Of Double)
                    Dim val As Double
                    For Each NCalcExpression In .Parameters
                        val = Convert.ToDouble(NCalcExpression.Evaluate())
                        vals.Add(val)
                    Next
                    arguments.Result = vals.Min

                Case "round"
                    ' One argument rounds with Math.Round's default to-even rule, so round(2.5)
                    ' gives 2; two arguments round away from zero, so round(2.5, 0) gives 3. Any
                    ' other count leaves Result unset.
                    If .Parameters.Count = 1 Then
                        arguments.Result = Math.Round(Double.Parse(.Parameters(0).Evaluate().ToString))
                    ElseIf .Parameters.Count = 2 Then
                        arguments.Result = Math.Round(Double.Parse(.Parameters(0).Evaluate().ToString), Integer.Parse(.Parameters(1).Evaluate().ToString), MidpointRounding.AwayFromZero)
                    End If

                Case "sum"
                    Dim vals As List(Of Double) = New List(Of Double)
                    Dim val As Double
                    For Each NCalcExpression In .Parameters
                        val = Convert.ToDouble(NCalcExpression.Evaluate())
                        vals.Add(val)
                    Next
                    arguments.Result = vals.Sum

                ' The first argument is the separator placed between the rest: concat("-", "a",
                ' "b") gives "a-b". With no arguments vals(0) throws.
                Case "concat"
                    Dim vals As List(Of String) = New List(Of String)
                    Dim val As String
                    For Each NCalcExpression In .Parameters
                        val = NCalcExpression.Evaluate.ToString
                        vals.Add(val)
                    Next
                    arguments.Result = String.Join(vals(0), vals.GetRange(1, vals.Count - 1))

                Case "isnull"
                    If .Parameters.Length < 1 Then
                        Throw New ArgumentException("IsNull must have at least one argument!")
                    ' With one argument the result is True when it evaluates to Nothing or fails
                    ' with either caught exception.
                    ElseIf .Parameters.Length = 1 Then
                        Dim isNotNullBool As Boolean = False
                        Try
                            isNotNullBool = .Parameters.First.Evaluate IsNot Nothing
                        Catch ex As InvalidValueException
                            isNotNullBool = False
                        Catch ex As ArgumentException
                            isNotNullBool = False
                        End Try

                        arguments.Result = Not isNotNullBool
                    ' With two or more arguments the first value is returned unless it is Nothing
                    ' or fails, in which case the second is evaluated and returned; further
                    ' arguments are ignored.
                    ElseIf .Parameters.Length > 1 Then
                        Dim isNotNullBool As Boolean = False
                        Dim value As Object = Nothing
                        Try
                            value = .Parameters.First.Evaluate
                            isNotNullBool = value IsNot Nothing
                        Catch ex As InvalidValueException
                            isNotNullBool = False
                        Catch ex As ArgumentException
                            isNotNullBool = False
                        End Try
                        If isNotNullBool Then
                            arguments.Result = value
                        Else
                            arguments.Result = .Parameters(1).Evaluate
                        End If
                    End If

                ' Only the chosen branch is evaluated, so the other may hold expressions that
                ' would fail.
                Case "if"
                    Dim parameter As Object
                    If .Parameters(0).Evaluate Then
                        parameter = .Parameters(1).Evaluate
                    Else
                        parameter = .Parameters(2).Evaluate
                    End If

                    ' Text results pass through; any other result becomes a Double, so if(true, 1,
                    ' 2) gives 1.0 and a Boolean branch gives 1 or 0.
                    If TypeOf parameter Is String Then
                        arguments.Result = parameter
                    Else
                        arguments.Result = Convert.ToDouble(parameter)
                    End If

                ' Compares as text, case-sensitive: in("b", "a", "b") gives True, in("B", "a",
                ' "b") gives False. With only the first argument the list is empty and the result
                ' is False.
                Case "in"
                    Dim parameterValues As List(Of String) = New List(Of String)
                    Dim condition As String = .Parameters(0).Evaluate
                    For i = 1 To .Parameters.Length - 1
                        Dim parameter As String = .Parameters(i).Evaluate
                        parameterValues.Add(parameter)
                    Next
                    arguments.Result = parameterValues.Contains(condition)

                ' Names not handled here go to subscribers, who set arguments.Result; the stripped
                ' name is sent, so subscribers never see the marker.
                Case Else
                    If aName.EndsWith(OuterMostFunctionMarker) Then
                        ' only add value set with "in" with the "main function" calls and not arguments to it.
                        RaiseEvent EvaluateFunction(name, arguments, ValueSetHandler, Me.Cell)
                    Else
                        RaiseEvent EvaluateFunction(name, arguments, FakeValueSetHandler, Me.Cell)
                    End If
            End Select
        End With
    End Sub

#Region "Additional Functions"

    ''' <summary>
    ''' 180 degrees becomes PI, 90 becomes PI / 2.
    ''' </summary>
    Private Function FromDegreesToRadians(ByVal angle As Double) As Double
        Return (angle / 180) * PI
    End Function

    Private Function FromRadianToDegree(ByVal angle As Double) As Double
        Return angle * 180 / PI
    End Function

#End Region

#Region "Methods/Events/Properties Passthrough"

    ''' <summary>
    ''' Reads and writes go straight to the wrapped NCalc expression, which throws if none is set.
    ''' </summary>
    Public Property Parameters As Dictionary(Of String, Object)
        Set(value As Dictionary(Of String, Object))
            mNCalcExpression.Parameters = value
        End Set
        Get
            Return mNCalcExpression.Parameters
        End Get
    End Property

    Public Property Options As INCalcOptions
        Set(value As INCalcOptions)
            mNCalcExpression.Options = value
        End Set
        Get
            Return mNCalcExpression.Options
        End Get
    End Property

    ''' <summary>
    ''' Raised only for function names the Select Case does not match, with the cell this expression
    ''' belongs to.
    ''' </summary>
    Public Event EvaluateFunction(ByVal name As String, ByVal args As FunctionArgs, valueSetHandler As IValueSetHandler, aCalculatedCell As ICellBase)
    Public Event EvaluateParameter(ByVal name As String, ByVal args As ParameterArgs)

#End Region
End Class
End Namespace
