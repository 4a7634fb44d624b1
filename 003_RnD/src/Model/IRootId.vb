' Objects identified by an optional decimal ID that cannot be set through this interface.
Namespace Model
    Namespace BaseTypes
        Public Interface IRootId
            ReadOnly Property ID As Nullable(Of Decimal)
        End Interface
    End Namespace
End Namespace
