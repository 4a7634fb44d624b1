' Holds a numeric or string value plus status flags for host functions. An Expression hands out a
' dummy instance, with IsDummy set, for nested calls.
Imports RnD.Calculation

Public Class ValueSetHandler    
    Implements IValueSetHandler

    ''' <summary>
    ''' IsEvaluated starts as True, and IsDummy can only be set here.
    ''' </summary>
    Sub New(Optional aIsDummy As Boolean=False)

        IsEvaluated = True
        _IsDummy = aIsDummy
    End Sub

    Public Property RawValue As Double?            Implements IValueSetHandler.RawValue
    Public Property StringValue As String Implements IValueSetHandler.StringValue
    Public Property FunctionFound As Boolean Implements IValueSetHandler.FunctionFound
    Public Property IsEvaluated As Boolean Implements IValueSetHandler.IsEvaluated
    Public ReadOnly Property IsDummy As Boolean Implements IValueSetHandler.IsDummy
End Class
