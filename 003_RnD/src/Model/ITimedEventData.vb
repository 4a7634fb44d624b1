' Data for an event to run at a set time. It holds the event type and key-value details; the
' object concerned, by a single id or a list of primary keys; that object's life cycle, life cycle
' version and status; and the creation time, client id and user id.
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Model

Namespace Model
    Public Interface ITimedEventData
        Property ExecuteAt As DateTime
        Property EventType As EventType
        Property EventDetails As List(Of CustomKeyValuePair(Of String, Object))
        Property ObjectType As ObjectType
        Property ObjectId As Nullable(Of Decimal)
        Property ObjectIds As List(Of PrimaryKey)
        Property ObjectLifeCycle As Nullable(Of Decimal)
        Property ObjectLifeCycleVersion As Nullable(Of Decimal)
        Property ObjectStatus As String
        Property CreatedOn As Date
        Property ClientId As String
        Property UserId As Nullable(Of Decimal)
    End Interface
End Namespace
