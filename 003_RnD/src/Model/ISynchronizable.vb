' Objects with a switch that turns synchronization with the data layer on or off.
Namespace Model
    Namespace BaseTypes
        Public Interface ISynchronizable

            Property DataLayerSyncronizationEnabled As Boolean

        End Interface
    End Namespace
End Namespace
