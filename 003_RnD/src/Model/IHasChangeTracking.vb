' A synchronizable object whose change tracking can be switched on or off; it holds a change set
' keyed by string and records changes through ValueChange.
Namespace Model
    Namespace BaseTypes
        Public Interface IHasChangeTracking
            Inherits ISynchronizable

            Property ChangeTrackingEnabled As Boolean
            Property ChangeSet As Dictionary(Of String, Object)
            Sub ValueChange(ByVal aPropName As String, ByVal aValue As Object)

        End Interface
    End Namespace
End Namespace
