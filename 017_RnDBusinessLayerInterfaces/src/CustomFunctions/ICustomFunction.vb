' Declares custom function lookups by object type string or by CustomFunctionType. It also covers
' post-back calculations on a method, which return a PostActionResult of MethodFullDTO, and the
' list of post-back function names.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Model

Namespace CustomFunctions
    Public Interface ICustomFunction
        Function GetCustomFunctions(aObjectType As String) As List(Of CustomFunctionDTO)
        ''' <summary>
        ''' Both blank-value flags default to False, so neither inserting nor skipping a blank entry
        ''' happens unless it is requested.
        ''' </summary>
        Function GetCustomFunctionsByType(aCustomFunctionType As CustomFunctionType, Optional aInsertBlankValue As Boolean = False, Optional aSkipBlankValue As Boolean = False) As List(Of CustomFunctionDTO)

        Function CalculationFunctionPostBack(cellId As Decimal?, aTargetCf As String, aMethod As MethodFullDTO, aPostActionType As PostActionType) As PostActionResult(Of MethodFullDTO)

        Function ExecuteSimpleNumericCalculation(aCalculationOptions As BasicCalculationDTO) As PostActionResult(Of MethodFullDTO)

        Function GetPostBackCustomFunctions() As List(Of String)
    End Interface
End Namespace
