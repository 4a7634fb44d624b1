' Declares running a code-mask custom function, named by a string, against a context object with
' an optional reference date.
Imports RnD.Model

Namespace API.Procedures
    Public Interface ICustomFunctionProcedures
        Function ExecuteCodeMaskCustomFunction(aCustomFunction As String, aContext As ICustomizationObject, aReferenceDate As DateTimeOffset?) As String
    End Interface
End Namespace
