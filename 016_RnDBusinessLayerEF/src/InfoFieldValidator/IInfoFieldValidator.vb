' A validator that takes no arguments and returns a ValidationResult.
Namespace InfoFieldValidator
Public Interface IInfoFieldValidator
    Function Validate() As ValidationResult
End Interface
End Namespace
