' String name/value pair that implements IButtonResultArgument. One constructor takes an
' AFTPArgument and stores its ToString text as Name, one takes a raw string name, and the
' parameterless one leaves both properties Nothing.
Namespace Model
    Public Class AFTPConfigurationArgument
        Implements IButtonResultArgument

        Public Sub New(aName As AFTPArgument, aValue As String)
            Name = aName.ToString
            Value = aValue
        End Sub

        Public Sub New(aName As String, aValue As String)
            Name = aName
            Value = aValue
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property Name As String Implements IButtonResultArgument.Name

        Public Property Value As String Implements IButtonResultArgument.Value

    End Class
End Namespace
