' Carries the data of one event: its source, the object it concerns with that object's life cycle
' and status, the user, a list of key/value details, the event type and its time. Object IDs are
' supplied as a dictionary through SetObjectIds and exposed as ObjectIdsArray.
Imports System
Imports System.Collections.Generic
Imports RnD.Common.Utilities
Imports RnD.Common

Namespace Model
    Public Interface IEventData
        Property ClientId As String
        Property Application As String
        Property DbApiName As String
        Property EventManagerName As String

        Property ObjectType As Enums.ObjectType
        Property ObjectId As Nullable(Of Decimal)
        Property ObjectLifeCycle As Nullable(Of Decimal)
        Property ObjectLifeCycleVersion As Nullable(Of Decimal)
        Property ObjectStatus As Nullable(Of Decimal)

        ''' <summary>
        ''' UserName is a nullable Decimal, not a string.
        ''' </summary>
        Property UserName As Nullable(Of Decimal)

        Property EventDetails As List(Of CustomKeyValuePair(Of String, Object))
        Property EventType As Enums.EventType

        Property CreatedOn As Nullable(Of DateTimeOffset)


        ReadOnly Property ObjectIdsArray As Object()

        Sub SetObjectIds(ByVal aIds As Dictionary(Of String, Object))

    End Interface
End Namespace
