' EventData holds one event in memory and converts it to and from two database entities, RndvEv
' and RndvEvTimed, through narrowing CType operators. Enum fields are stored as description text
' and read back by matching each enum member's DescriptionAttribute through reflection. ObjectIds
' and EventDetails go to and from their string columns through ObjectIdsSerializer and
' EventDetailsSerializer. The copy constructor clones any IEventData and can replace its primary
' keys. The timed conversion takes its execution time from an "EXECUTE_AT" entry in EventDetails.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Model
Imports RnD.Model.EF

Namespace EventManager
Public Class EventData
    Implements IEventData

    Public Sub New()

    End Sub
    ''' <summary>
    ''' If aObjectIds is given, it replaces the source's keys. If it is Nothing and the source is an
    ''' EventData, the keys are copied into a new list. For any other IEventData with no aObjectIds,
    ''' ObjectIds stays empty.
    ''' </summary>
    Public Sub New(aEventData As IEventData, aObjectIds As Dictionary(Of String, Object))
        Me.ClientId = aEventData.ClientId
        Me.Application = aEventData.Application
        Me.DbApiName = aEventData.DbApiName
        Me.EventManagerName = aEventData.EventManagerName
        Me.ObjectType = aEventData.ObjectType
        Me.ObjectId = aEventData.ObjectId
        ' SetObjectIds fills the list created by the property initializer, so it works here before
        ' any other assignment to ObjectIds.
        If aObjectIds IsNot Nothing Then Me.SetObjectIds(aObjectIds)
        Me.ObjectLifeCycle = aEventData.ObjectLifeCycle
        Me.ObjectLifeCycleVersion = aEventData.ObjectLifeCycleVersion
        Me.ObjectStatus = aEventData.ObjectStatus
        Me.UserName = aEventData.UserName
        Me.EventType = aEventData.EventType
        Me.CreatedOn = aEventData.CreatedOn
        If aEventData.EventDetails IsNot Nothing Then
            ' The detail pairs are rebuilt one by one, so the new list and its pair objects are
            ' not shared with the source. The Value objects themselves are shared.
            Me.EventDetails = aEventData.EventDetails.Select(Function(x) New CustomKeyValuePair(Of String, Object) With {.Key = x.Key, .Value = x.Value}).ToList()
        End If

        ' This only runs when aObjectIds was Nothing, so it never overrides the keys set above.
        If aObjectIds Is Nothing AndAlso TypeOf aEventData Is EventData Then Me.ObjectIds = New List(Of PrimaryKey)(DirectCast(aEventData, EventData).ObjectIds)
    End Sub

    Public Property ClientId As String Implements IEventData.ClientId
    Public Property Application As String Implements IEventData.Application
    Public Property DbApiName As String Implements IEventData.DbApiName
    Public Property EventManagerName As String Implements IEventData.EventManagerName
    Public Property ObjectType As ObjectType Implements IEventData.ObjectType
    Public Property ObjectId As Decimal? Implements IEventData.ObjectId
    ''' <summary>
    ''' The initializer keeps SetObjectIds and ObjectIdsArray from seeing Nothing on a new instance.
    ''' The entity operators replace this list with whatever the deserializer returns.
    ''' </summary>
    Public Property ObjectIds As List(Of PrimaryKey) = New List(Of PrimaryKey)
    Public Property ObjectLifeCycle As Decimal? Implements IEventData.ObjectLifeCycle
    Public Property ObjectLifeCycleVersion As Decimal? Implements IEventData.ObjectLifeCycleVersion
    Public Property ObjectStatus As Decimal? Implements IEventData.ObjectStatus
    Public Property UserName As Decimal? Implements IEventData.UserName
    Public Property EventDetails As List(Of CustomKeyValuePair(Of String, Object)) Implements IEventData.EventDetails
    Public Property EventType As EventType Implements IEventData.EventType
    Public Property CreatedOn As DateTimeOffset? Implements IEventData.CreatedOn
    Public Property ExecuteAt As DateTime?
    Public ReadOnly Property ObjectIdsArray As Object() Implements IEventData.ObjectIdsArray
        Get
            ' Returns only the key values, in list order, and drops the key names.
            Return (From aId As PrimaryKey In ObjectIds Select aId.Value).ToArray()
        End Get
    End Property

    Public Sub SetObjectIds(aIds As Dictionary(Of String, Object)) Implements IEventData.SetObjectIds
        ' Clearing first means repeated calls replace the keys rather than append to them. The new
        ' order follows the dictionary's enumeration order.
        ObjectIds.Clear()
        For Each vPair As KeyValuePair(Of String, Object) In aIds
            ObjectIds.Add(New PrimaryKey(vPair.Key, vPair.Value))
        Next
    End Sub


    ''' <summary>
    ''' OBJECT_ID is text: null or empty becomes Nothing, and anything else goes through
    ''' Decimal.Parse, which throws on non-numeric text. Unknown type strings become the enum's zero
    ''' value (see GetObjectType).
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(aEvent As RndvEv) As EventData
        Return New EventData With {
                .CreatedOn = aEvent.CREATED_ON,
                .ClientId = aEvent.CLIENT_ID,
                .Application = aEvent.APPLIC,
                .DbApiName = aEvent.DBAPI_NAME,
                .EventManagerName = aEvent.EVMGR_NAME,
                .ObjectType = GetObjectType(aEvent.OBJECT_TP),
                .ObjectId = If(String.IsNullOrEmpty(aEvent.OBJECT_ID), CType(Nothing, Decimal?), Decimal.Parse(aEvent.OBJECT_ID)),
                .ObjectIds = ObjectIdsSerializer.Deserialize(aEvent.OBJECT_IDS),
                .ObjectLifeCycle = aEvent.OBJECT_LC,
                .ObjectLifeCycleVersion = aEvent.OBJECT_LC_VERSION,
                .ObjectStatus = aEvent.OBJECT_SS,
                .EventType = GetEventType(aEvent.EV_TP),
                .UserName = aEvent.USERNAME,
                .EventDetails = EventDetailsSerializer.Deserialize(aEvent.EV_DETAILS)
        }
    End Operator

    ''' <summary>
    ''' Same mapping as the RndvEv operator, except the user comes from USERID instead of USERNAME.
    ''' EXECUTE_AT is not read back into ExecuteAt.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(aEvent As RndvEvTimed) As EventData
        Return New EventData With {
                .CreatedOn = aEvent.CREATED_ON,
                .ClientId = aEvent.CLIENT_ID,
                .Application = aEvent.APPLIC,
                .DbApiName = aEvent.DBAPI_NAME,
                .EventManagerName = aEvent.EVMGR_NAME,
                .ObjectType = GetObjectType(aEvent.OBJECT_TP),
                .ObjectId = If(String.IsNullOrEmpty(aEvent.OBJECT_ID), CType(Nothing, Decimal?), Decimal.Parse(aEvent.OBJECT_ID)),
                .ObjectIds = ObjectIdsSerializer.Deserialize(aEvent.OBJECT_IDS),
                .ObjectLifeCycle = aEvent.OBJECT_LC,
                .ObjectLifeCycleVersion = aEvent.OBJECT_LC_VERSION,
                .ObjectStatus = aEvent.OBJECT_SS,
                .EventType = GetEventType(aEvent.EV_TP),
                .UserName = aEvent.USERID,
                .EventDetails = EventDetailsSerializer.Deserialize(aEvent.EV_DETAILS)
        }
    End Operator

    ''' <summary>
    ''' A Nothing ObjectId becomes "" through Nullable.ToString. The reverse operator turns "" back
    ''' into Nothing, so an empty id survives the round trip. Enum values are written as their
    ''' GetDescription text, which the reverse operator must find among the DescriptionAttribute
    ''' values.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(aEventData As EventData) As RndvEv
        Return New RndvEv With {
                    .CLIENT_ID = aEventData.ClientId,
                    .USERNAME = aEventData.UserName,
                    .CREATED_ON = aEventData.CreatedOn,
                    .APPLIC = aEventData.Application,
                    .DBAPI_NAME = aEventData.DbApiName,
                    .EVMGR_NAME = aEventData.EventManagerName,
                    .EV_TP = aEventData.EventType.GetDescription(),
                    .EV_DETAILS = EventDetailsSerializer.Serialize(aEventData.EventDetails),
                    .OBJECT_TP = aEventData.ObjectType.GetDescription(),
                    .OBJECT_IDS = ObjectIdsSerializer.Serialize(aEventData.ObjectIds),
                    .OBJECT_LC = aEventData.ObjectLifeCycle,
                    .OBJECT_LC_VERSION = aEventData.ObjectLifeCycleVersion,
                    .OBJECT_SS = aEventData.ObjectStatus,
                    .OBJECT_ID = aEventData.ObjectId.ToString()
                }

    End Operator
    Public Overloads Shared Narrowing Operator CType(aEventData As EventData) As RndvEvTimed
        ' This is the default when no "EXECUTE_AT" detail exists. For example, at 10:00 UTC the
        ' event is scheduled for 10:05 UTC.
        Dim wExecuteAt As DateTimeOffset = DateTimeOffset.UtcNow.AddMinutes(5)

        If aEventData IsNot Nothing AndAlso aEventData.EventDetails IsNot Nothing Then
            ' The key match is exact, and only the first matching pair is used.
            Dim wDetail = aEventData.EventDetails.FirstOrDefault(Function(ix) ix.Key = "EXECUTE_AT")
            If wDetail IsNot Nothing Then
                ' CDate throws if the value cannot be converted to a date. The resulting Date is
                ' then widened to DateTimeOffset, which uses the Date's Kind; a Local or
                ' Unspecified value gets the machine's local offset.
                wExecuteAt = CDate(wDetail.Value)
            End If
        End If


        Return New RndvEvTimed With {
                    .USERID = aEventData.UserName,
                    .CLIENT_ID = aEventData.ClientId,
                    .CREATED_ON = If(aEventData.CreatedOn Is Nothing, DateTimeOffset.UtcNow, aEventData.CreatedOn.Value),
                    .APPLIC = aEventData.Application,
                    .DBAPI_NAME = aEventData.DbApiName,
                    .EVMGR_NAME = aEventData.EventManagerName,
                    .EV_TP = aEventData.EventType.GetDescription(),
                    .EV_DETAILS = EventDetailsSerializer.Serialize(aEventData.EventDetails),
                    .OBJECT_TP = aEventData.ObjectType.GetDescription(),
                    .OBJECT_IDS = ObjectIdsSerializer.Serialize(aEventData.ObjectIds),
                    .OBJECT_LC = aEventData.ObjectLifeCycle,
                    .OBJECT_LC_VERSION = aEventData.ObjectLifeCycleVersion,
                    .OBJECT_SS = aEventData.ObjectStatus,
                    .OBJECT_ID = aEventData.ObjectId.ToString(),
                    .EXECUTE_AT = wExecuteAt
                }

    End Operator

    ''' <summary>
    ''' Gets the instance of <see cref="ObjectType"/> that has the respective <paramref name="aObjectType"/> .Description
    ''' </summary>
    Private Shared Function GetObjectType(aObjectType As String) As ObjectType
        ' Each enum member's field is checked for a DescriptionAttribute whose text equals
        ' aObjectType, and the first member that matches is returned.
        For Each vEnumStatus As ObjectType In [Enum].GetValues(GetType(ObjectType))
            ' GetMember looks up the field by the member's name. Only attributes declared directly
            ' on that field are read.
            Dim vAttributes As IEnumerable(Of DescriptionAttribute) = GetType(ObjectType).GetMember(vEnumStatus.ToString()).SingleOrDefault().GetCustomAttributes(GetType(DescriptionAttribute), False).Cast(Of DescriptionAttribute)()
            If vAttributes.SingleOrDefault(Function(aDescriptionAttribute) aDescriptionAttribute.Description = aObjectType) IsNot Nothing Then
                Return vEnumStatus
            End If
        Next

        ' With no match, Nothing for an enum is its zero value, whether or not a member is defined
        ' as 0. An unrecognised string therefore cannot be told apart from that member.
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the instance of <see cref="EventType"/> that has the respective <paramref name="aEventType"/> .Description
    ''' </summary>
    Private Shared Function GetEventType(aEventType As String) As EventType
        ' Same lookup as GetObjectType, applied to EventType.
        For Each vEnumStatus As EventType In [Enum].GetValues(GetType(EventType))
            Dim vAttributes As IEnumerable(Of DescriptionAttribute) = GetType(EventType).GetMember(vEnumStatus.ToString()).SingleOrDefault().GetCustomAttributes(GetType(DescriptionAttribute), False).Cast(Of DescriptionAttribute)()
            If vAttributes.SingleOrDefault(Function(aDescriptionAttribute) aDescriptionAttribute.Description = aEventType) IsNot Nothing Then
                Return vEnumStatus
            End If
        Next

        ' An unmatched string falls back to EventType's zero value, exactly as in GetObjectType.
        Return Nothing
    End Function

End Class
End Namespace
