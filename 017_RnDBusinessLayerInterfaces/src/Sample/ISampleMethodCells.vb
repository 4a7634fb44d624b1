' Declares the method cell services of a sample: creating and checking the cells of a method,
' reading them, fetching a cell's value list, validating, updating, evaluating calculation cells,
' and saving cell documents. A cell is addressed by a chain of ids and node numbers through
' sample, parameter group, parameter, method and cell, so most calls carry that whole path.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Model

Namespace Sample

  Public Interface ISampleMethodCells

    Function CreateMethodCells(ByVal aMethod As MethodHeaderDTO) As IEnumerable(Of MethodCellHeaderDTO)

    Function CheckIfMethodCellsAreCreated(ByVal aMethod As MethodHeaderDTO) As Boolean

    ''' <summary>
    ''' Every path argument is nullable here, while TrySetSpreadSheet takes each of them as a plain
    ''' Decimal.
    ''' </summary>
    Function GetAll(ByVal aSampleId As Decimal?, ByVal aParameterGroupId As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameterId As Decimal?, ByVal aParameterNode As Decimal?, ByVal aMethodId As Decimal?, ByVal aMethodNode As Decimal?) As IEnumerable(Of MethodCellHeaderDTO)

    Function GetMethodCell(ByVal aSampleId As Decimal?, ByVal aParameterGroupId As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameterId As Decimal?, ByVal aParameterNode As Decimal?, ByVal aMethodId As Decimal?, ByVal aMethodNode As Decimal?, ByVal aCellId As Decimal?) As MethodCellHeaderDTO

    ''' <summary>
    ''' Keyed by method, cell and cell version, not by the sample path.
    ''' </summary>
    Function GetValueListForMethodCell(ByVal aMethodId As Decimal?, ByVal aCellId As Decimal?, ByVal aCellVersion As Decimal?) As Model.ValueList(Of ValueListBaseDTO)

    ''' <summary>
    ''' Takes the path only down to the parameter node.
    ''' </summary>
    Sub ManageInputCells(ByVal aSampleId As Decimal?, ByVal aParameterGroupId As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameterId As Decimal?, ByVal aParameterNode As Decimal?)

    Function Validate(ByVal aMethodCellId As Decimal?, ByVal aTargetCf As String, ByVal aMethodFullDTO As MethodFullDTO) As IValidationResultDTO(Of MethodFullDTO)

    Sub Update(ByVal aMethodCell As MethodCellHeaderDTO, ByVal aIsCompleted As Boolean)

    Function EvaluateCalculationCell(ByVal aMethod As MethodFullDTO, ByVal aCalculationCellId As Decimal) As CellCalculationResult

    Sub TrySetSpreadSheet(ByVal aMethodCell As MethodCellHeaderDTO, ByVal aSampleId As Decimal, ByVal aParameterGroupId As Decimal, ByVal aParameterGroupNode As Decimal, ByVal aParameterId As Decimal, ByVal aParameterNode As Decimal, ByVal aMethodId As Decimal, ByVal aMethodNode As Decimal, ByVal aCellId As Decimal)

    Sub UpdateMethodCellDocuments(ByVal aNewMethodCell As MethodCellHeaderDTO, ByVal aOldMethodCell As MethodCellHeaderDTO)

  End Interface

End Namespace
