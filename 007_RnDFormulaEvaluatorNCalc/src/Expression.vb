' Wraps an NCalc expression so formulas can call built-in math functions and host-defined
' functions through IExpression. The text constructor compiles the formula, tags its outermost
' function call with a marker suffix and hooks NCalc's function and parameter callbacks. When
' NCalc meets a function, FunctionEvaluated copies the call into a WFunctionArgs.
' TryExecuteCustomFunction then either writes a built-in result straight into the NCalc args or
' raises EvaluateFunction for the host. Parameter lookups go out through EvaluateParameter, and
' any value the host supplies is written back. The marker decides whether the host receives the
' real ValueSetHandler or a dummy one.
Imports RnD.Calculation.Sheets
Imports RnD.Calculation
Imports NCalc
Imports NCalc.Domain

Public Class Expression
    Implements IExpression


    ''' <summary>
    ''' Used only to turn degrees into radians for sin, cos and tan.
    ''' </summary>
    Private Const PI As Double = 3.141592653589793
    Private Const E As Double = 2.718281828459045

    ''' <summary>
    ''' The NCalc expression that Evaluate runs and whose callbacks feed this class. Both
    ''' constructors set it.
    ''' </summary>
    Protected mNCalcExpression As Global.NCalc.Expression
    ''' <summary>
    ''' Parsed tree kept only by the text constructor. Its top node may carry the renamed function
    ''' identifier.
    ''' </summary>
    Protected mNCalcLogicalExpression As Global.NCalc.Domain.LogicalExpression
    Public Property ValueSetHandler As IValueSetHandler Implements IExpression.ValueSetHandler
    ''' <summary>
    ''' Handler with IsDummy set, given to the host for calls nested inside the outermost one, so
    ''' only the outermost call reaches ValueSetHandler.
    ''' </summary>
    Private Property FakeValueSetHandler As ValueSetHandler 

    ''' <summary>
    ''' Suffix added to the top-level function name at construction. For "f(g(x))", NCalc reports
    ''' "f_MainFunction" and "g", which lets TryExecuteCustomFunction tell the two apart.
    ''' </summary>
    Private Const OuterMostFunctionMarker As String = "_MainFunction"

    Public Sub New(aBody As String, Optional aExpressionContext As RnD.Model.IMethodCell=Nothing)
        ValueSetHandler = New ValueSetHandler()
        FakeValueSetHandler = New ValueSetHandler(True)
        ExpressionContext = aExpressionContext
        ' The second argument is NCalc's no-cache flag, so this is a fresh tree and renaming its
        ' identifier cannot change a cached tree for the same text.
        mNCalcLogicalExpression = Global.NCalc.Expression.Compile(aBody, True)
        ' Only a formula whose whole body is one function call gets renamed. In "a + f(b)" the top
        ' node is not a Function, so no call carries the marker.
        If TypeOf mNCalcLogicalExpression Is Global.NCalc.Domain.Function Then
            Dim lLogicalFunction As Global.NCalc.Domain.Function = mNCalcLogicalExpression
            lLogicalFunction.Identifier.Name = lLogicalFunction.Identifier.Name + OuterMostFunctionMarker
        End If

        ' Built from the possibly renamed tree rather than from the text, so the rename takes
        ' effect during evaluation.
        mNCalcExpression = New Global.NCalc.Expression(mNCalcLogicalExpression)

        ' Only this constructor attaches handlers; the argument wrapper below attaches none.
        AddHandler mNCalcExpression.EvaluateFunction, AddressOf FunctionEvaluated
        AddHandler mNCalcExpression.EvaluateParameter, AddressOf ParameterEvaluated

    End Sub
    Public Event EvaluateFunction(name As String, args As IFunctionArgs, aValueSetHandler As IValueSetHandler, aExpressionContext As RnD.Model.IMethodCell) Implements IExpression.EvaluateFunction
    Public Event EvaluateParameter(name As String, args As IParameterArgs) Implements IExpression.EvaluateParameter

    ''' <summary>
    ''' Wraps an argument expression that NCalc hands to a function callback. It attaches no
    ''' handlers and leaves ExpressionContext as Nothing.
    ''' </summary>
    Public Sub New(aNCalcExpression As Global.NCalc.Expression)
        ValueSetHandler = New ValueSetHandler()
        FakeValueSetHandler = New ValueSetHandler(True)
        mNCalcExpression = aNCalcExpression
    End Sub

    ''' <summary>
    ''' For instances built from text, NCalc calls back into FunctionEvaluated and
    ''' ParameterEvaluated while this runs.
    ''' </summary>
    Public Function Evaluate() As Object Implements IExpression.Evaluate
        Return mNCalcExpression.Evaluate
    End Function

    ''' <summary>
    ''' Arguments are wrapped, not evaluated, so the host decides whether and when to evaluate each
    ''' one.
    ''' </summary>
    Private Sub FunctionEvaluated(name As String, args As Global.NCalc.FunctionArgs)
        Dim lFunctionArgs As WFunctionArgs = New WFunctionArgs()
        lFunctionArgs.HasResult = args.HasResult
        Dim lParameters As IList(Of IExpression) = New List(Of IExpression)()
        For Each lParameter As Global.NCalc.Expression In args.Parameters
            Dim lWExpression As RnD.FormulaEvaluator.NCalc.Expression = New Expression(lParameter)
            lParameters.Add(lWExpression)
        Next

        lFunctionArgs.Parameters = lParameters.ToArray()
        lFunctionArgs.Result = args.Result
        ' The original NCalc args are kept so built-ins can write results back. A Result the host
        ' sets on lFunctionArgs is not copied back here, so host results must go through
        ' BaseObject.
        lFunctionArgs.BaseObject = args
        TryExecuteCustomFunction(name, lFunctionArgs)
    End Sub

    ''' <summary>
    ''' The host gets a copy of HasResult and Result, not the NCalc args; a result it sets is
    ''' handed back to NCalc.
    ''' </summary>
    Private Sub ParameterEvaluated(name As String, args As ParameterArgs)
        Dim lParameterArgs As WParameterArgs = New WParameterArgs()
        lParameterArgs.HasResult = args.HasResult
        lParameterArgs.Result = args.Result
        RaiseEvent EvaluateParameter(name, lParameterArgs)
        ' Writes back when the host set HasResult or supplied a value that is not Nothing.
        ' Otherwise NCalc's args are left as they were.
        If lParameterArgs.HasResult OrElse lParameterArgs.Result IsNot Nothing Then args.Result = lParameterArgs.Result
    End Sub

    ''' <summary>
    ''' Built-in cases need BaseObject to hold NCalc FunctionArgs, because they read arguments and
    ''' write results through baseArgs.
    ''' </summary>
    Public Sub TryExecuteCustomFunction(aName As String, arguments As IFunctionArgs)
        Dim lfunctionName As String
        ' Strips the marker, so "sin_MainFunction" becomes "sin" and a top-level built-in still
        ' matches its case.
        If aName.EndsWith(OuterMostFunctionMarker) Then
            lfunctionName = aName.Substring(0, aName.Length - OuterMostFunctionMarker.Length)
        Else
            lfunctionName = aName
        End If

        Dim baseArgs As Global.NCalc.FunctionArgs = Nothing
        If (arguments.BaseObject IsNot Nothing) Then baseArgs = arguments.BaseObject

        ' Names match without regard to case. Each argument is evaluated, turned into text and
        ' parsed back using the current culture, so text that does not parse as the target type
        ' throws.
        Select Case lfunctionName.ToLower()
            Case "j0"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.J0(Double.Parse(parameters.ToString()))
            Case "j1"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.J1(Double.Parse(parameters.ToString()))
            Case "y0"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Y0(Double.Parse(parameters.ToString()))
            Case "y1"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Y1(Double.Parse(parameters.ToString()))
            ' The order is parsed as an Integer, so jn(2, 1.5) works but a fractional order such
            ' as 2.5 fails to parse.
            Case "jn"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = SpecialFunctions.Jn(Integer.Parse(parameters.ToString()), Double.Parse(parameters2.ToString()))
            Case "yn"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = SpecialFunctions.Yn(Integer.Parse(parameters.ToString()), Double.Parse(parameters2.ToString()))
            Case "sinh"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Sinh(Double.Parse(parameters.ToString()))
            Case "cosh"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Cosh(Double.Parse(parameters.ToString()))
            Case "tanh"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Tanh(Double.Parse(parameters.ToString()))
            ' sin, cos and tan take degrees. For sin(30), 30 becomes 0.5236 radians and the result
            ' is 0.5.
            Case "sin"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Sin(FromDegreesToRadians(Double.Parse(parameters.ToString())))
            Case "cos"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Cos(FromDegreesToRadians(Double.Parse(parameters.ToString())))
            Case "tan"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Tan(FromDegreesToRadians(Double.Parse(parameters.ToString())))
            ' The inverse functions get no degree conversion, so their results come back exactly
            ' as SpecialFunctions returns them.
            Case "atan"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Atan(Double.Parse(parameters.ToString()))
            Case "asin"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Asin(Double.Parse(parameters.ToString()))
            Case "acos"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Acos(Double.Parse(parameters.ToString()))
            ' log is base 10 and ln is natural, so log(100) gives 2.
            Case "log"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Log10(Double.Parse(parameters.ToString()))
            Case "ln"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Ln(Double.Parse(parameters.ToString()))
            ' x2 doubles its argument, so x2(3) gives 6.
            Case "x2"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = 2 * Double.Parse(parameters.ToString())
            Case "ceil"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = System.Math.Ceiling(Double.Parse(parameters.ToString()))
            ' Both operands are parsed as Integer, so fmod(7, 3) gives 1 and a fractional operand
            ' fails to parse.
            Case "fmod"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = Integer.Parse(parameters.ToString()) Mod Integer.Parse(parameters2.ToString())
            Case "fabs"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = System.Math.Abs(Double.Parse(parameters.ToString()))
            Case "exp"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                baseArgs.Result = SpecialFunctions.Exp(Double.Parse(parameters.ToString()))
            Case "max"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = Math.Max(Double.Parse(parameters.ToString()), Double.Parse(parameters2.ToString()))
            Case "min"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = Math.Min(Double.Parse(parameters.ToString()), Double.Parse(parameters2.ToString()))
            ' A function named "." returns the smaller of its two arguments, the same as min.
            Case "."
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = System.Math.Min(Double.Parse(parameters.ToString()), Double.Parse(parameters2.ToString()))
            Case "pow"
                Dim parameters As Object = baseArgs.Parameters(0).Evaluate()
                Dim parameters2 As Object = baseArgs.Parameters(1).Evaluate()
                baseArgs.Result = System.Math.Pow(Double.Parse(parameters.ToString()), Double.Parse(parameters2.ToString()))
            ' Anything not built in goes to the host under its stripped name. Only the outermost
            ' call gets ValueSetHandler; nested calls get the dummy handler.
            Case Else
                If (aName.EndsWith(OuterMostFunctionMarker) ) Then
                    RaiseEvent EvaluateFunction(lfunctionName, arguments, ValueSetHandler, ExpressionContext)
                Else
                    RaiseEvent EvaluateFunction(lfunctionName, arguments, FakeValueSetHandler, ExpressionContext)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Converts degrees to radians, so 90 gives 90 / 180 * PI = 1.5708.
    ''' </summary>
    Private Function FromDegreesToRadians(angle As Double) As Double
        Return angle / 180 * PI
    End Function

    ''' <summary>
    ''' Reverses the conversion above, so PI gives 180.
    ''' </summary>
    Private Function FromRadianToDegree(angle As Double) As Double
        Return angle * 180 / PI
    End Function

    ''' <summary>
    ''' Private, but reachable through IExpression. Reads and writes go straight to the NCalc
    ''' expression's dictionary.
    ''' </summary>
    Private Property Parameters As Dictionary(Of String, Object) Implements IExpression.Parameters
        Get
            Return mNCalcExpression.Parameters
        End Get
        Set(value As Dictionary(Of String, Object))
            mNCalcExpression.Parameters = value
        End Set
    End Property

    Private Property Options As INCalcOptions Implements IExpression.Options
        Get
            Return mNCalcExpression.Options
        End Get
        Set(value As INCalcOptions)
            mNCalcExpression.Options = value
        End Set
    End Property

    ''' <summary>
    ''' Method cell handed to the host with every EvaluateFunction. The text constructor sets it,
    ''' while the argument wrapper leaves it as Nothing.
    ''' </summary>
    Public Property ExpressionContext As RnD.Model.IMethodCell Implements IExpression.ExpressionContext
End Class
