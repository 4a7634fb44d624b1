' Payloads for synchronising objects and scheduling timed events. SyncObjectDTO describes an
' object by type, version, a numeric context and five string context keys. SyncObjectResponseDTO
' copies such an object and adds a typed status and a message. The workspace pair carries a string
' type, an id and a string status. TimedEventData is a separate bag of event fields with no
' behaviour.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Model

Namespace Model
Public Class SyncObjectDTO

    ''' <summary>
    ''' Context starts at 0 and the five keys start as empty strings rather than Nothing, so string
    ''' operations on a fresh instance meet no null. Type, ShortDescription, TaskType, Version and
    ''' LayoutType keep their type defaults.
    ''' </summary>
    Public Sub New()
        Me.Context = 0
        Me.ContextKey1 = ""
        Me.ContextKey2 = ""
        Me.ContextKey3 = ""
        Me.ContextKey4 = ""
        Me.ContextKey5 = ""
    End Sub

    Public Property Type As ObjectType

    Public Property ShortDescription As String

    Public Property TaskType As String

    Public Property Version As Decimal

    Public Property Context As Decimal

    Public Property ContextKey1 As String

    Public Property ContextKey2 As String

    Public Property ContextKey3 As String

    Public Property ContextKey4 As String

    Public Property ContextKey5 As String

    Public Property LayoutType As LayoutType


End Class

Public Class SyncObjectFromWorkspaceDTO

    ''' <summary>
    ''' Type is a String here, unlike the ObjectType enum on SyncObjectDTO.
    ''' </summary>
    Public Property Type As String
    Public Property UniqueId As Decimal

End Class

Public Class SyncObjectFromWorkspaceResponseDTO
    Inherits SyncObjectFromWorkspaceDTO
    Public Property Status As String
    Public Property Message As String

End Class

Public Class SyncObjectResponseDTO
    Inherits SyncObjectDTO
    ''' <summary>
    ''' The implicit base constructor runs first and sets the defaults, then all eleven properties
    ''' are copied over. A property added to SyncObjectDTO must be added here too, or responses keep
    ''' its default. Passing Nothing throws NullReferenceException on the first read.
    ''' </summary>
    Public Sub New(aSyncObjectDTO As SyncObjectDTO)
        Me.Type = aSyncObjectDTO.Type
        Me.ShortDescription = aSyncObjectDTO.ShortDescription
        Me.Version = aSyncObjectDTO.Version
        Me.Context = aSyncObjectDTO.Context
        Me.ContextKey1 = aSyncObjectDTO.ContextKey1
        Me.ContextKey2 = aSyncObjectDTO.ContextKey2
        Me.ContextKey3 = aSyncObjectDTO.ContextKey3
        Me.ContextKey4 = aSyncObjectDTO.ContextKey4
        Me.ContextKey5 = aSyncObjectDTO.ContextKey5
        Me.TaskType = aSyncObjectDTO.TaskType
        Me.LayoutType = aSyncObjectDTO.LayoutType
    End Sub

    Public Property Status As SynchronisationStatus

    Public Property Message As String

End Class

Public Class TimedEventData
    Public Property EvSeq As Decimal?
    ''' <summary>
    ''' ExecuteAt and CreatedOn are not nullable, so an unset value reads DateTimeOffset.MinValue.
    ''' EventDetails and ObjectIds start as Nothing because the class has no constructor.
    ''' </summary>
    Public Property ExecuteAt As DateTimeOffset
    Public Property EventType As EventType
    Public Property EventDetails As List(Of CustomKeyValuePair(Of String, Object))
    Public Property ObjectType As ObjectType
    Public Property ObjectId As Decimal?
    Public Property ObjectIds As List(Of PrimaryKey)

    Public Property ObjectLifeCycle As Decimal?
    Public Property ObjectLifeCycleVersion As Decimal?
    Public Property ObjectStatus As Decimal?

    Public Property CreatedOn As DateTimeOffset

    Public Property ClientId As String
    Public Property UserId As Decimal?

End Class
End Namespace
