' Custom validation that checks one parameter's value and returns a ParameterValidationResult.
Imports RnD.Model

Namespace CustomFunctionTypes

  Public Interface ICustomParameterValueValidation
    Inherits RnD.Common.CustomFunctions.IBaseCustomFunction

    Function ValidateParameterValue(ByVal aParameter As IParameter) As Validation.ParameterValidationResult

  End Interface

End Namespace
