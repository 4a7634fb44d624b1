' Gives an object a settable, typed reference to its parent.
Namespace Model
    Public Interface IHasParent(Of T)
        Property Parent() As T
    End Interface
End Namespace
