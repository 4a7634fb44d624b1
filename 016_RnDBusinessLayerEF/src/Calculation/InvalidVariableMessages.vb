' Holds the message texts used when a calculation variable cannot be resolved. IndexNotFound and
' NoSpecificProperty carry a {0} placeholder for the missing index or property name.
Namespace Calculation
    Public Module InvalidVariableMessages
        Public NoIndexOperator As String = "Object has no index operator"
        Public IndexNotFound As String = "Index [{0}] was not found"
        Public NoPropertyOperator As String = "Object has no property operator"
        Public NoStringPropertyOperator As String = "Object has no string property operator"
        Public NoSpecificProperty As String = "Object has no property [{0}]"
        Public NotTerminalValue As String = "Object cannot be used as value"
        Public InvalidVariableValueType As String = "Invalid variable value type"
    End Module
End Namespace
