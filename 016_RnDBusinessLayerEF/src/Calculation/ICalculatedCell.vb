Imports RnD.Calculation
Imports RnD.Common.Interfaces

Namespace Calculation
    ''' <summary>
    ''' A variable of a sheet: found by its Id, of one CalculationObject kind, walked by the
    ''' variable resolver (IVariableEvaluator) and handing out the DTO behind it.
    ''' </summary>
    Public Interface IVariableCell
        Inherits IVariableEvaluator, IVariableEvaluatorBase, IHasDTO
    End Interface

    ''' <summary>
    ''' What every variable and cell of a sheet has: the Id formulas name it by (003's ICellBase)
    ''' and its kind.
    ''' </summary>
    Public Interface IVariableEvaluatorBase
        Inherits ICellBase
        ReadOnly Property ObjectType As CalculationObject
    End Interface

    Public Interface IHasFormula
        ReadOnly Property Formula As String
    End Interface

    ''' <summary>
    ''' A cell with a formula (the sheet hands it on as an ICellBase with its formula).
    ''' </summary>
    Public Interface IBaseCell
        Inherits ICellBase, IHasFormula
    End Interface

    ''' <summary>
    ''' A calculated cell of a sheet: the sheet evaluates its Formula and hands the result to
    ''' SetResult or reports CalculationFailed; the values are read back afterwards.
    ''' </summary>
    Public Interface ICalculatedCell
        Inherits ICanBeCalculated, IBaseCell, IHasDTO, IHasNumericValue, IHasStringValue, IHasNumericAndStringValue
    End Interface

    ''' <summary>
    ''' A cell whose calculated value is read back as a number and as text.
    ''' </summary>
    Public Interface IHasNumericAndStringValue
        Inherits IHasNumericValue, IHasStringValue
    End Interface

    Public Interface IHasNumericRawAndStringValue
        Inherits IHasNumericValue, IHasStringValue
    End Interface

    Public Interface IHasFormat
        ReadOnly Property Format As String
    End Interface

    ''' <summary>
    ''' A cell whose value an info field post-change action reads and sets.
    ''' </summary>
    Public Interface IObjectWithValue
        ReadOnly Property Format As String
        ReadOnly Property ValueS As String
        ReadOnly Property ValueF As Double?
        Sub SetValue(aValueF As Decimal?, aValueS As String)
    End Interface
End Namespace
