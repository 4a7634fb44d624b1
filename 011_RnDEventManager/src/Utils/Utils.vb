' Holds shared helpers for the event manager's domain objects, plus a JSON shape for sets of
' processed entities. The audit helpers act only on entities that implement IAuditable and
' silently do nothing for others. UpdateEventData copies an entity's lifecycle, lifecycle version
' and status into an event and logs each old and new value. SendMessage pushes a typed
' notification to one browser. ProcessedEntities groups entities by object type id, and
' CVPConverter, attached through the JsonConverter attribute, writes that grouping as one JSON
' object and is not used for reading.
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Messages.Interfaces.Data
Imports RnD.Model.EF
Imports RnD.Security
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Model
Imports LorriVio.Logger
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Interfaces


Namespace Utils

    Friend Module Utils

#Region "Fields"

        ''' <summary>
        ''' The logger for this class.
        ''' </summary>
        Private ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(Utils))

#End Region

#Region "Public"
        ''' <summary>
        ''' The domain objects' OnStatusChanged handlers call this before building their event; a
        ''' non-auditable entity is returned from without any change.
        ''' </summary>
        Public Sub SetWhatProperty(aEntity As IEntity, aWhat As String)
            Dim lAuditable = TryCast(aEntity, IAuditable)
            If (lAuditable Is Nothing) Then Return
            lAuditable.WHAT = aWhat
        End Sub


        ''' <summary>
        ''' Turns off history recording for auditable entities only; other entities pass through
        ''' untouched.
        ''' </summary>
        Public Sub DisableHistory(aEntity As IEntity)
            Dim lAuditable = TryCast(aEntity, IAuditable)
            If (lAuditable Is Nothing) Then Return
            lAuditable.EnableHistory = False
        End Sub

        ''' <summary>
        ''' Updates the event data.
        ''' </summary>
        ''' <param name="aEvent">The event data.</param>
        ''' <param name="aEntity">The entity to copy the data from.</param>
        Public Sub UpdateEventData(ByVal aEvent As RnD.BusinessLayer.EF.EventManager.EventData, aEntity As IEntityWithLifecycle)
            sLogger.Info("Updating event data...")

            'Starting the validation procedure.
            If aEvent Is Nothing Then Throw New ArgumentNullException("aEvent")
            ' Both arguments are checked before any field is touched, so a failed call leaves the
            ' event unchanged.
            If aEntity Is Nothing Then Throw New ArgumentNullException("aEntity")

            sLogger.InfoFormat("Updating lifecycle data:")
            ' Each value is logged before it is assigned so the log keeps the previous one, e.g.
            ' "Changing LC from 'A' to 'B'."
            sLogger.InfoFormat("Changing LC from '{0}' to '{1}'.", aEvent.ObjectLifeCycle, aEntity.LC)
            aEvent.ObjectLifeCycle = aEntity.LC
            sLogger.InfoFormat("Changing LC_VERSION from '{0}' to '{1}'.", aEvent.ObjectLifeCycleVersion, aEntity.LC_VERSION)
            aEvent.ObjectLifeCycleVersion = aEntity.LC_VERSION
            sLogger.InfoFormat("Changing SS from '{0}' to '{1}'.", aEvent.ObjectStatus, aEntity.SS)
            aEvent.ObjectStatus = aEntity.SS

            sLogger.Info("Event data updated.")
        End Sub

        Public Sub SendMessage(aConnectionName As String, aBrowserGuid As Guid, notyType As NotificationType, aMessage As Object)
            Dim client As New Messages.Client.NotificationClient
            ' The message object travels as the notification's Data and is addressed by connection
            ' name and browser GUID.
            client.SendTo(New Notification() With {
                            .Data = aMessage,
                            .NotificationType = notyType
                        }, aConnectionName, "", aBrowserGuid)
        End Sub

#End Region

    End Module

    Public Class NotificationMessage
        Public Property Message As String

        Public Property Arguments As New List(Of String)
    End Class


    ''' <summary>
    ''' The attribute makes Json.NET use CVPConverter for this type even though its CanConvert
    ''' returns False.
    ''' </summary>
    <Newtonsoft.Json.JsonConverter(GetType(CVPConverter))>
    Public Class ProcessedEntities
        Public Shared Function [Get](aEntities As List(Of IEntity)) As ProcessedEntities
            Dim l As New ProcessedEntities
            ' Keys are object type ids, and each value is a JArray of one entity's primary key
            ' values converted to Int32, so a non-numeric key makes Convert.ToInt32 throw.
            ' Example: two entities of type 5 with keys 10 and 11 give key 5 mapped to [10] and
            ' [11].
            l.Values = aEntities.ToLookup(Function(x) x.GetObjectType().Id, Function(x) New Newtonsoft.Json.Linq.JArray(x.GetPrimaryKey().Select(Function(y) Convert.ToInt32(y.Value)).ToList()))
            Return l
        End Function

        ''' <summary>
        ''' Lookup from object type id to the key arrays of that type's entities, as built by Get.
        ''' </summary>
        Public Values As ILookup(Of Integer, Newtonsoft.Json.Linq.JArray)
    End Class

    Public Class CVPConverter : Inherits Newtonsoft.Json.JsonConverter

        Public Overrides Sub WriteJson(ByVal writer As Newtonsoft.Json.JsonWriter, ByVal value As Object, ByVal serializer As Newtonsoft.Json.JsonSerializer)
            Dim o As ProcessedEntities = DirectCast(value, ProcessedEntities)
            Dim result As New Newtonsoft.Json.Linq.JObject
            For Each i In o.Values
                ' Each group becomes one property named by its type id whose value is the array of
                ' key arrays, so the example above is written as {"5":[[10],[11]]}.
                result.Add(New Newtonsoft.Json.Linq.JProperty(i.Key.ToString(), i.ToArray()))
            Next

            result.WriteTo(writer)
        End Sub

        Public Overrides Function ReadJson(ByVal reader As Newtonsoft.Json.JsonReader, ByVal objectType As System.Type, ByVal existingValue As Object, ByVal serializer As Newtonsoft.Json.JsonSerializer) As Object
            Return Nothing
        End Function

        Public Overrides Function CanConvert(ByVal objectType As System.Type) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Because CanRead is False, Json.NET does not call ReadJson when deserializing.
        ''' </summary>
        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return False
            End Get
        End Property

    End Class


End Namespace
