Namespace Model
    ''' <summary>
    ''' Type tests a custom function uses to tell which kind of object it was called for.
    ''' </summary>
    Public Interface IBaseCustomCalculation
        Function IsOf(aRefType As Type, aType As Type) As Boolean
        Function IsLike(Of T)(aType As Type) As Boolean
    End Interface
End Namespace
