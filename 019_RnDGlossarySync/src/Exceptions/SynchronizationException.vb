Imports RnD.Common.Exceptions

Namespace Exceptions
Public Class SynchronizationException
    Inherits BusinessException

    ''' <summary>
    ''' aMessage is a format string whose placeholders are filled from aMessageArguments by
    ''' String.Format. Without arguments it is an already formatted message and is kept as it is.
    ''' </summary>
    Sub New(ByVal aMessage As String, ByVal ParamArray aMessageArguments As String())
        MyBase.New(If(aMessageArguments.Length = 0, aMessage, String.Format(aMessage, aMessageArguments)))
    End Sub
End Class
End Namespace
