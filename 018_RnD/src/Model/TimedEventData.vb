' Settable description of a timed event behind ITimedEventData. It records when the event was
' created, when it should execute, what kind of event it is, and which object, user and client it
' concerns.
Imports RnD.Common.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Namespace Model
Public Class TimedEventData
    Implements ITimedEventData


    Public Property ClientId As String Implements ITimedEventData.ClientId

    ''' <summary>
    ''' CreatedOn and ExecuteAt are not nullable, so an unset value reads as the default Date rather
    ''' than Nothing.
    ''' </summary>
    Public Property CreatedOn As Date Implements ITimedEventData.CreatedOn

    Public Property EventDetails As List(Of CustomKeyValuePair(Of String, Object)) Implements ITimedEventData.EventDetails

    Public Property EventType As EventType Implements ITimedEventData.EventType

    Public Property ExecuteAt As Date Implements ITimedEventData.ExecuteAt

    Public Property ObjectId As Decimal? Implements ITimedEventData.ObjectId

    ''' <summary>
    ''' Kept alongside the single ObjectId. The list starts as Nothing.
    ''' </summary>
    Public Property ObjectIds As List(Of PrimaryKey) Implements ITimedEventData.ObjectIds

    Public Property ObjectLifeCycle As Decimal? Implements ITimedEventData.ObjectLifeCycle

    Public Property ObjectLifeCycleVersion As Decimal? Implements ITimedEventData.ObjectLifeCycleVersion

    Public Property ObjectStatus As String Implements ITimedEventData.ObjectStatus

    Public Property ObjectType As ObjectType Implements ITimedEventData.ObjectType

    Public Property UserId As Decimal? Implements ITimedEventData.UserId
End Class
End Namespace
