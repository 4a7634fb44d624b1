Public Interface IValueListProvider
    ''' <summary>
    ''' The value list of a task key. Its Values are untyped Object, so callers have to cast each
    ''' value themselves.
    ''' </summary>
    Function GetValueList() As Model.TaskKeyValueListDTO
End Interface
