' Connects workspace items, which give their type as a model class name plus a UNIQUE_ID, to the
' glossary synchronizer, which works with ObjectType, short description, version and context.
' GetSyncObjectDTOList loads each item, builds the synchronizer's DTO and records which UNIQUE_ID
' it came from under a composite key made by CreateKey. CheckSynchronisationStatus and
' ConvertToWorkspaceDTO later rebuild that key from the synchronizer's objects to get the
' UNIQUE_ID back, and turn the ObjectType back into the class name. The key map is per-instance
' state, so a lookup succeeds only after GetSyncObjectDTOList has registered the matching item on
' the same instance.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports LorriVio.Aspects.Attributes
Imports RnD.Model.EF

Namespace GlossarySync

    Partial Public Class GlossarySynchronizerForWorkspace
        Inherits BusinessObject
        Implements IGlossarySynchronizerForWorkspace


        ''' <summary>
        ''' It maps model classes names with respective object type except RndvAtrb
        ''' </summary>
        Private Shared mTypeMapper As New Dictionary(Of String, ObjectType) From
            {{GetType(RndvAu).Name, ObjectType.User},
             {GetType(RndvMt).Name, ObjectType.MethodDefinition},
             {GetType(RndvPr).Name, ObjectType.ParameterDefinition},
             {GetType(RndvPp).Name, ObjectType.ParameterProfile},
             {GetType(SampleTypeRecord).Name, ObjectType.SampleType},
             {GetType(RequestTemplateRecord).Name, ObjectType.RequestTemplate},
             {GetType(RndvIe).Name, ObjectType.InfoFieldDefinition},
             {GetType(RndvIp).Name, ObjectType.InfoProfile},
             {GetType(RndvWt).Name, ObjectType.WorksheetType},
             {GetType(RndvLy).Name, ObjectType.Layout},
             {GetType(RndvTk).Name, ObjectType.Task},
             {GetType(RndvCy).Name, ObjectType.ChartType},
             {GetType(RndvLoType).Name, ObjectType.LocationType},
             {GetType(RndvLo).Name, ObjectType.Location},
             {GetType(RndvSs).Name, ObjectType.Status},
             {GetType(RndvAl).Name, ObjectType.Allergen},
             {GetType(RndvFn).Name, ObjectType.ComponentFunction},
             {GetType(RndvGr).Name, ObjectType.ComponentGroup},
             {GetType(RndvReg).Name, ObjectType.Regulation},
             {GetType(RndvSyn).Name, ObjectType.Synonym},
             {GetType(RndvComp).Name, ObjectType.Component},
             {GetType(RndvEt).Name, ObjectType.EventTemplate},
             {GetType(RndvScht).Name, ObjectType.SchedulerTemplate},
             {GetType(RndvLcType).Name, ObjectType.LifeCycleType},
             {GetType(RndvStype).Name, ObjectType.SpecificationType},
             {GetType(RndvFr).Name, ObjectType.Frame},
             {GetType(RndvEqTp).Name, ObjectType.EquipmentType},
            {GetType(RndvEq).Name, ObjectType.Equipment},
            {GetType(RndvCm).Name, ObjectType.Competence},
            {GetType(RndvLc).Name, ObjectType.LifeCycle}
        }

        ''' <summary>
        ''' The session passed to the base class supplies the Context used to load workspace items
        ''' and the TimeZoneId forwarded to the synchronizer.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private ReadOnly Shared Log As ILog = LogManager.GetLogger("RnD.Glossary.Sync")

        ''' <summary>
        ''' Maps the CreateKey string of each converted item to its workspace UNIQUE_ID. Entries are
        ''' added or overwritten, never removed, so they build up across calls on one instance. Two
        ''' items producing the same key keep only the last UNIQUE_ID.
        ''' </summary>
        Private mUniqueIdToShortDescMapper As New Dictionary(Of String, Decimal)

        Public Function CheckSynchronisationStatus(aSyncObjectDTOFromWorkspace As List(Of SyncObjectFromWorkspaceDTO), aSourceDbConnection As String, aTargetDbConnection As String,
                                                   aExecutingUsername As String) As List(Of SyncObjectFromWorkspaceResponseDTO) Implements IGlossarySynchronizerForWorkspace.CheckSynchronisationStatus
            ' Conversion must run first because it fills the key map that the response loop reads.
            Dim lSynObjDtoList = GetSyncObjectDTOList(aSyncObjectDTOFromWorkspace)
            Dim lResponses As New List(Of SyncObjectFromWorkspaceResponseDTO)
            ' If the input is empty, or no item was usable, the synchronizer is not called and an
            ' empty list is returned.
            If lSynObjDtoList IsNot Nothing AndAlso lSynObjDtoList.Any Then
                ' A new ObjectFactory is created for each call. Only the status check is delegated
                ' to the synchronizer; this class only translates in both directions.
                Dim lSynchronizedStatusResponses = New Factory.ObjectFactory().GlossarySynchronizer.CheckSynchronisationStatus(
                    lSynObjDtoList, aSourceDbConnection, aTargetDbConnection, aExecutingUsername, Session.TimeZoneId)
                For Each lSynchronizedStatusResponse In lSynchronizedStatusResponses
                    Dim lResponse = New SyncObjectFromWorkspaceResponseDTO With {
                        .Type = mTypeMapper.First(Function(x) x.Value = lSynchronizedStatusResponse.Type).Key,
                        .Status = lSynchronizedStatusResponse.Status.GetDescription(),
                        .UniqueId = mUniqueIdToShortDescMapper(CreateKey(lSynchronizedStatusResponse)),
                        .Message = lSynchronizedStatusResponse.Message
                    }
                    Log.InfoFormat("Response added with uniqueId: {0}, type: {1} ,status: {2} and message: {3}", lResponse.UniqueId, lResponse.Type, lResponse.Status, lResponse.Message)
                    lResponses.Add(lResponse)
                Next
            End If

            ' Items skipped during conversion get no response, so the result can be shorter than
            ' the input.
            Return lResponses
        End Function
        Public Sub SynchronizeWorkspaceObjects(aSyncObjectDTOFromWorkspace As List(Of SyncObjectFromWorkspaceDTO), aWorkspaceId As Decimal,
                                               aSourceDbConnection As String, aTargetDbConnection As String, aTargetUserName As String,
                                               Optional aSourcerUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing) Implements IGlossarySynchronizerForWorkspace.SynchronizeWorkspaceObjects
            ' Registers every usable item in the key map before synchronization starts.
            Dim lSynObjDtoList = GetSyncObjectDTOList(aSyncObjectDTOFromWorkspace)

            If lSynObjDtoList IsNot Nothing AndAlso lSynObjDtoList.Any Then
                ' The provider is given this instance, so lookups made through it, such as
                ' ConvertToWorkspaceDTO, find the keys registered in the step above.
                Call New Factory.ObjectFactory().GlossarySynchronizer.SynchronizeOnline(lSynObjDtoList, aSourceDbConnection, aTargetDbConnection, aTargetUserName, Session.TimeZoneId, aSourcerUserName, aBrowserGuid, New SynchronizationProviderForWorkspace(Me))

            End If
        End Sub

        ''' <summary>
        ''' Reverse mapping of a single synchronizer object. It fails in the same way as the
        ''' response loop if the type is not in the map or the key was never registered.
        ''' </summary>
        Public Function ConvertToWorkspaceDTO(aSyncDTO As SyncObjectDTO) As SyncObjectFromWorkspaceDTO
            Return New SyncObjectFromWorkspaceDTO With {
                    .Type = mTypeMapper.First(Function(x) x.Value = aSyncDTO.Type).Key,
                    .UniqueId = mUniqueIdToShortDescMapper(CreateKey(aSyncDTO))}
        End Function

        ''' <summary>
        ''' The synchronisation objects of the workspace items: each item (type name and UNIQUE_ID)
        ''' is read and described by short description, version, task or layout type and context;
        ''' its UNIQUE_ID is kept under the object's key for the responses. Items of a type not in
        ''' mTypeMapper, items not found and items without versioning are left out (logged).
        ''' </summary>
        Private Function GetSyncObjectDTOList(aSyncObjectDTOFromWorkspace As List(Of SyncObjectFromWorkspaceDTO)) As List(Of SyncObjectDTO)
            Dim lSyncObjects As New List(Of SyncObjectDTO)
            ' A null input gives an empty list rather than Nothing.
            If aSyncObjectDTOFromWorkspace Is Nothing Then Return lSyncObjects

            For Each lItem In aSyncObjectDTOFromWorkspace
                ' The lookup uses the dictionary's default ordinal comparer, so type names must
                ' match the model class names exactly, including case.
                If Not mTypeMapper.ContainsKey(lItem.Type) Then
                    Log.WarnFormat("Type {0} of the item with Unique ID {1} is not synchronised.", lItem.Type, lItem.UniqueId)
                    Continue For
                End If
                ' TryCast gives Nothing both when no item exists and when the item lacks
                ' versioning, so both cases reach the same "not found" branch.
                Dim lEntity = TryCast(Session.Context.GetWorkspaceAssignableItem(Of IAssignableToWorkspace)(lItem.Type, lItem.UniqueId), ITransferableEntityWithVersioning)
                If lEntity Is Nothing Then
                    Log.ErrorFormat("Item of type {0} with Unique ID {1} not found.", lItem.Type, lItem.UniqueId)
                    Continue For
                End If

                Dim lSyncObjectDTO As New SyncObjectDTO With {
                    .ShortDescription = lEntity.SHORT_DESC,
                    .Version = lEntity.VERSION,
                    .Type = mTypeMapper(lItem.Type)
                }
                ' Only tasks and layouts fill these fields. For every other type they keep their
                ' defaults, which still take part in the key.
                If TypeOf lEntity Is RndvTk Then
                    lSyncObjectDTO.TaskType = CType(lEntity, RndvTk).TK_TP
                ElseIf TypeOf lEntity Is RndvLy Then
                    lSyncObjectDTO.LayoutType = CType(lEntity, RndvLy).LY_TP
                End If
                ' For entities that carry a context, CONTEXT and the five context keys are copied.
                ' The rest leave them empty, and these fields separate otherwise equal short
                ' descriptions in the key.
                If TypeOf lEntity Is IConfigurationalEntityWithContext Then
                    Dim lContext = CType(lEntity, IConfigurationalEntityWithContext)
                    lSyncObjectDTO.Context = lContext.CONTEXT
                    lSyncObjectDTO.ContextKey1 = lContext.CONTEXT_KEY1
                    lSyncObjectDTO.ContextKey2 = lContext.CONTEXT_KEY2
                    lSyncObjectDTO.ContextKey3 = lContext.CONTEXT_KEY3
                    lSyncObjectDTO.ContextKey4 = lContext.CONTEXT_KEY4
                    lSyncObjectDTO.ContextKey5 = lContext.CONTEXT_KEY5
                End If

                ' The key is built only after every field is set, because CreateKey reads all of
                ' them.
                mUniqueIdToShortDescMapper(CreateKey(lSyncObjectDTO)) = lItem.UniqueId
                lSyncObjects.Add(lSyncObjectDTO)
            Next

            Return lSyncObjects
        End Function

        Private Function CreateKey(aSyncObject As SyncObjectDTO) As String
            ' Concatenates the fields with no separator, and Nothing values interpolate as empty
            ' text. For example, a Task with short description T1, version 3 and no context gives
            ' "TaskT13", followed by its task type and the layout type's description.
            Return $"{aSyncObject.Type}{aSyncObject.ShortDescription}{aSyncObject.Version}{aSyncObject.Context}{aSyncObject.ContextKey1}{aSyncObject.ContextKey2}{aSyncObject.ContextKey3}{aSyncObject.ContextKey4}{aSyncObject.ContextKey5}{aSyncObject.TaskType}{aSyncObject.LayoutType.GetDescription()}"

        End Function

    End Class
End Namespace
