Public Interface IValueListProvider
    ''' <summary>
    ''' Items are untyped Object, so callers have to cast each value themselves.
    ''' </summary>
    Function GetValueList() As List(Of Object)
End Interface
