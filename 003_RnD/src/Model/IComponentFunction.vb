Namespace Model
    ''' <summary>
    ''' A function node of a component tree. A function is also a group, so callers that tell the two
    ''' apart test for the function first.
    ''' </summary>
    Public Interface IComponentFunction
        Inherits IComponentGroup
    End Interface
End Namespace
