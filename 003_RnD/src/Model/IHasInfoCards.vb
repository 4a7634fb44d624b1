' Objects that expose their info cards as a read-only collection.
Namespace Model
    Namespace BaseTypes
        Public Interface IHasInfoCards
            ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard)
        End Interface
    End Namespace
End Namespace
