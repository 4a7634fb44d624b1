Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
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
             {GetType(RndvMt).Name, ObjectType.AttributeType},
             {GetType(RndvPr).Name, ObjectType.Project},
             {GetType(RndvPp).Name, ObjectType.ProcessPath},
             {GetType(SampleTypeRecord).Name, ObjectType.ScaleType},
             {GetType(RequestTemplateRecord).Name, ObjectType.Role},
             {GetType(RndvIe).Name, ObjectType.WorkspaceFolder},
             {GetType(RndvIp).Name, ObjectType.InfoProduct},
             {GetType(RndvWt).Name, ObjectType.WorkspaceType},
             {GetType(RndvLy).Name, ObjectType.Layers},
             {GetType(RndvTk).Name, ObjectType.TaskType},
             {GetType(RndvCy).Name, ObjectType.Currency},
             {GetType(RndvLoType).Name, ObjectType.LookupType},
             {GetType(RndvLo).Name, ObjectType.Lookup},
             {GetType(RndvSs).Name, ObjectType.SectionSet},
             {GetType(RndvAl).Name, ObjectType.AccessLevel},
             {GetType(RndvFn).Name, ObjectType.Function},
             {GetType(RndvGr).Name, ObjectType.DataEntryGroup},
             {GetType(RndvReg).Name, ObjectType.RegionalSetting},
             {GetType(RndvSyn).Name, ObjectType.Synonym},
             {GetType(RndvComp).Name, ObjectType.Company},
             {GetType(RndvEt).Name, ObjectType.ENGTypeTemplate},
             {GetType(RndvScht).Name, ObjectType.ELBNTemplate},
             {GetType(RndvLcType).Name, ObjectType.LayoutType},
             {GetType(RndvStype).Name, ObjectType.SchemaType},
             {GetType(RndvFr).Name, ObjectType.FrameNumberFormat},
             {GetType(RndvEqTp).Name, ObjectType.EquationType},
            {GetType(RndvEq).Name, ObjectType.StoredEquation},
            {GetType(RndvCm).Name, ObjectType.StoredNote},
            {GetType(RndvLc).Name, ObjectType.ColumnStyleLibrary}
        }

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private ReadOnly Shared Log As ILog = LogManager.GetLogger("RnD.Glossary.Sync")

        ''' <summary>
        ''' Per instance, so every lookup must go through the same object that translated the
        ''' request; requests sharing one instance share this map.
        ''' </summary>
        Private mUniqueIdToShortDescMapper As New Dictionary(Of String, Decimal)

        Public Function CheckSynchronisationStatus(aSyncObjectDTOFromWorkspace As List(Of SyncObjectFromWorkspaceDTO), aSourceDbConnection As String, aTargetDbConnection As String,
                                                   aExecutingUsername As String) As List(Of SyncObjectFromWorkspaceResponseDTO) Implements IGlossarySynchronizerForWorkspace.CheckSynchronisationStatus
            Dim lSynObjDtoList = GetSyncObjectDTOList(aSyncObjectDTOFromWorkspace)
            Dim lResponses As New List(Of SyncObjectFromWorkspaceResponseDTO)
            ' A null or empty translation skips the synchronizer entirely and returns an empty
            ' list.
            If lSynObjDtoList IsNot Nothing AndAlso lSynObjDtoList.Any Then
                Dim lSynchronizedStatusResponses = New Factory.ObjectFactory().GlossarySynchronizer.CheckSynchronisationStatus(
                    lSynObjDtoList, aSourceDbConnection, aTargetDbConnection, aExecutingUsername, Session.TimeZoneId)
                For Each lSynchronizedStatusResponse In lSynchronizedStatusResponses
                    Dim lResponse = New SyncObjectFromWorkspaceResponseDTO With {
                        .Type = mTypeMapper.First(Function(x) x.Value = lSynchronizedStatusResponse.Type).Key,
                        .Status = lSynchronizedStatusResponse.Status.GetDescription(),
                        .UniqueId = mUniqueIdToShortDescMapper(CreateKey(lSynchronizedStatusResponse)),
                        .Message = lSynchronizedStatusResponse.Message
                    }
                    ' Every response is logged, whatever its status.
                    Log.InfoFormat("Response added with uniqueId: {0}, type: {1} ,status: {2} and message: {3}", lResponse.UniqueId, lResponse.Type, lResponse.Status, lResponse.Message)
                    lResponses.Add(lResponse)
                Next
            End If

            Return lResponses
        End Function
        Public Sub SynchronizeWorkspaceObjects(aSyncObjectDTOFromWorkspace As List(Of SyncObjectFromWorkspaceDTO), aWorkspaceId As Decimal,
                                               aSourceDbConnection As String, aTargetDbConnection As String, aTargetUserName As String,
                                               Optional aSourcerUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing) Implements IGlossarySynchronizerForWorkspace.SynchronizeWorkspaceObjects
            Dim lSynObjDtoList = GetSyncObjectDTOList(aSyncObjectDTOFromWorkspace)

            ' With nothing to synchronise, no call is made and nothing is reported back.
            If lSynObjDtoList IsNot Nothing AndAlso lSynObjDtoList.Any Then
                ' The feedback provider receives this instance, so any conversion it makes uses
                ' the keys stored here for this request.
                Call New Factory.ObjectFactory().GlossarySynchronizer.SynchronizeOnline(lSynObjDtoList, aSourceDbConnection, aTargetDbConnection, aTargetUserName, Session.TimeZoneId, aSourcerUserName, aBrowserGuid, DirectCast(New SynchronizationProviderForWorkspace(Me), ISynchronizationFeedbackProvider))

            End If
        End Sub

        ''' <summary>
        ''' Throws for an unmapped type or a key not present in mUniqueIdToShortDescMapper.
        ''' </summary>
        Public Function ConvertToWorkspaceDTO(aSyncDTO As SyncObjectDTO) As SyncObjectFromWorkspaceDTO Implements IGlossarySynchronizerForWorkspace.ConvertToWorkspaceDTO
            Return New SyncObjectFromWorkspaceDTO With {
                    .Type = mTypeMapper.First(Function(x) x.Value = aSyncDTO.Type).Key,
                    .UniqueId = mUniqueIdToShortDescMapper(CreateKey(aSyncDTO))}
        End Function

        ''' <summary>
        ''' The same fields, in the same order, must be used wherever a key is stored and looked up;
        ''' changing any one of them changes the key.
        ''' </summary>
        Private Function CreateKey(aSyncObject As SyncObjectDTO) As String
            Return $"{aSyncObject.Type}{aSyncObject.ShortDescription}{aSyncObject.Version}{aSyncObject.Context}{aSyncObject.ContextKey1}{aSyncObject.ContextKey2}{aSyncObject.ContextKey3}{aSyncObject.ContextKey4}{aSyncObject.ContextKey5}{aSyncObject.TaskType}{aSyncObject.LayoutType.GetDescription()}"

        End Function

    End Class
End Namespace
