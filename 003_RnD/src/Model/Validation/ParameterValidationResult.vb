' Extends MessageInformation with string-keyed validation types and a flag for overruling
' client-side validation.
Imports RnD.Common.Enums
Imports RnD.Common.Model

Namespace Model.Validation
Public Class ParameterValidationResult
    Inherits MessageInformation


    Public Property ValidationSpecs As Dictionary(Of String, ValidationType)
    Public Property OverruleClientValidation As Boolean
End Class
End Namespace
