Namespace Calculation

    ''' <summary>
    ''' All of these derive from InvalidVariableException, so one catch handles any bad variable
    ''' reference.
    ''' </summary>
    Public Class NoIndexOperatorException
        Inherits InvalidVariableException

        ''' <summary>
        ''' The constructor takes no arguments, so the message is always the fixed NoIndexOperator
        ''' text, with no detail about the variable.
        ''' </summary>
        Public Sub New()
            MyBase.New(InvalidVariableMessages.NoIndexOperator)
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the parameterless exceptions here, this one puts the offending index into its
    ''' message.
    ''' </summary>
    Public Class IndexNotFoundException
        Inherits InvalidVariableException

        ''' <summary>
        ''' aIndex is turned to text with ToString, which follows the current culture, before it is
        ''' placed in the message.
        ''' </summary>
        Public Sub New(aIndex As Integer)
            ' For example, index 3 gives "Index [3] was not found".
            MyBase.New(String.Format(InvalidVariableMessages.IndexNotFound, aIndex.ToString))
        End Sub
    End Class

    Public Class InvalidVariableValueTypeException
        Inherits InvalidVariableException

        Public Sub New()
            MyBase.New(InvalidVariableMessages.InvalidVariableValueType)
        End Sub
    End Class

    Public Class NoPropertyOperatorException
        Inherits InvalidVariableException

        Public Sub New()
            MyBase.New(InvalidVariableMessages.NoPropertyOperator)
        End Sub
    End Class

    ''' <summary>
    ''' Kept separate from NoPropertyOperatorException so a handler can tell the two apart by type,
    ''' yet still catch both as InvalidVariableException.
    ''' </summary>
    Public Class NoStringPropertyOperatorException
        Inherits InvalidVariableException

        Public Sub New()
            MyBase.New(InvalidVariableMessages.NoStringPropertyOperator)
        End Sub
    End Class

    Public Class NoSpecificPropertyException
        Inherits InvalidVariableException

        ''' <summary>
        ''' aProperty is inserted as given, and Nothing formats as an empty string, so it gives
        ''' "Object has no property []".
        ''' </summary>
        Public Sub New(aProperty As String)
            ' For example, "Foo" gives "Object has no property [Foo]".
            MyBase.New(String.Format(InvalidVariableMessages.NoSpecificProperty, aProperty))
        End Sub
    End Class

    Public Class NoTerminalValueException
        Inherits InvalidVariableException

        Public Sub New()
            MyBase.New(InvalidVariableMessages.NotTerminalValue)
        End Sub
    End Class

End Namespace
