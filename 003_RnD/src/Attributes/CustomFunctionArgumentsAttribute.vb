Namespace Attributes
    ''' <summary>
    ''' Names the arguments a custom function class takes, as the custom function lists show them.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class CustomFunctionArgumentsAttribute
        Inherits Attribute

        Public Sub New(ParamArray aArguments As String())
            Arguments = If(aArguments, New String() {})
        End Sub

        Public ReadOnly Property Arguments As IEnumerable(Of String)
    End Class
End Namespace
