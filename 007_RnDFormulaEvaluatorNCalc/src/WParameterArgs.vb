''' <summary>
''' Carries a parameter's flag and value between NCalc and the host.
''' </summary>
Public Class WParameterArgs
    Implements IParameterArgs
    Public Property HasResult As Boolean Implements IParameterArgs.HasResult
    Public Property Result As Object Implements IParameterArgs.Result
End Class
