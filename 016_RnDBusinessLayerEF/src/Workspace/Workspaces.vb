' Manages workspaces stored as RndvWp entities and their content rows (RndvWpContent), each
' pointing at another assignable entity by its Entity Framework type name and UNIQUE_ID. Public
' methods create, list, load, update, deactivate and reactivate workspaces and assign or remove
' objects. String overloads deserialize to DTOs and delegate to typed overloads, which end in one
' assign and one remove routine that check ACTIVE and AR, write audit WHAT fields and insert a
' WorkspaceContentChanged event. Helpers for access rights, attributes and status changes are
' built lazily from the shared Session and reused by later calls. Loading content maps stored type
' names to DTO type names and adds type-specific fields.
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports System.Globalization
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.AntlrFormulaParser
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.GlossarySync
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ServiceLocator
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workspace
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.FunctionalRights
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Workspace
Public Class Workspaces
    Inherits BusinessObject
    Implements IWorkspaces

    ''' <summary>
    ''' Shared by all instances; error entries are written here just before the matching
    ''' BusinessException is thrown, so the log keeps the raw ids that the translated message may
    ''' not show.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(Workspaces))

    ''' <summary>
    ''' Entity class names, compared against RndvWpContent.OBJECT_TYPE strings, whose content
    ''' entries get their ShortDescription from DESCRIPTION instead of SHORT_DESC in
    ''' GetWorkspaceContent. It holds only RndvLoType's name; another type needs its exact Entity
    ''' Framework class name added here.
    ''' </summary>
    Private ReadOnly mEntitiesWithoutShortDescription As New List(Of String) From
                                                          {
                                                              GetType(RndvLoType).Name
                                                          }

    ''' <summary>
    ''' Property for accessing user access rights entries for selected workspace
    ''' </summary>
    Private ReadOnly Property AccessRights As WorkspaceAccessRights
        Get
            ' Built on first read with the current Session and cached in the backing field, so
            ' every later access-rights call on this instance goes through the same helper object.
            If mWorkspaceAccessRights Is Nothing Then
                mWorkspaceAccessRights = New WorkspaceAccessRights(Session)
            End If

            Return mWorkspaceAccessRights
        End Get
    End Property

    Private ReadOnly Property Attributes As WorkspaceAttributes
        Get
            ' Same lazy pattern as AccessRights: created once per instance on first use, then
            ' reused by CreateWorkspace, GetFull and UpdateWorkspaces.
            If mWorkspaceAttributes Is Nothing Then
                mWorkspaceAttributes = New WorkspaceAttributes(Session)
            End If

            Return mWorkspaceAttributes
        End Get
    End Property

    Private ReadOnly Property GlossarySynchronizer As IGlossarySynchronizer
        Get
            If mGlossarySynchronizer Is Nothing Then
                ' Resolved from the service locator singleton on first read instead of being built
                ' from the Session like the other helpers; the result is cached in the backing
                ' field.
                mGlossarySynchronizer = ServiceLocator.ServiceLocator.Instance().GetGlossarySynchronizer()
            End If

            Return mGlossarySynchronizer
        End Get
    End Property

    Private ReadOnly Property StatusModifier As StatusModifier
        Get
            ' Created on first use by DeactivateWorkspace or ReactivateWorkspace, which hand it
            ' the workspace entity and the target status chosen from the lifecycle transitions.
            If mStatusModifier Is Nothing Then
                mStatusModifier = New StatusModifier(Session)
            End If

            Return mStatusModifier
        End Get
    End Property

    ''' <summary>
    ''' Backing fields for the lazy properties above; each stays Nothing until its property is first
    ''' read and is only read through that property.
    ''' </summary>
    Private mWorkspaceAccessRights As WorkspaceAccessRights
    Private mWorkspaceAttributes As WorkspaceAttributes
    Private mGlossarySynchronizer As IGlossarySynchronizer
    Private mStatusModifier As StatusModifier

    ''' <summary>
    ''' Only forwards the session to BusinessObject; no helper is created here, so constructing the
    ''' object runs no database work.
    ''' </summary>
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Returns the active headers, narrowed to workspaces whose content holds an object with
    ''' aDescription inside its DESCRIPTION or SHORT_DESC. A null, empty or whitespace-only filter
    ''' returns the unexecuted query from the parameterless GetHeaders. For a real filter each
    ''' workspace costs one content query plus one lookup per content row, so the cost grows with
    ''' workspaces times content size.
    ''' </summary>
    Public Function GetHeaders(aDescription As String) As IQueryable(Of WorkspaceHeaderDTO) Implements IWorkspaces.GetHeaders
        Dim lWps As IQueryable(Of WorkspaceHeaderDTO) = GetHeaders()

        If String.IsNullOrWhiteSpace(aDescription) Then
            Return lWps
        Else
            Dim lFilteredWorkspaceHeaders As List(Of WorkspaceHeaderDTO) = New List(Of WorkspaceHeaderDTO)()

            ' Enumerating the query here runs it against the database; each header is then checked
            ' on its own.
            For Each lWorkspaceHeader In lWps
                ' Relies on the mapped header carrying an ID; a header whose ID is Nothing would
                ' fail at Value.
                If IsObjectInWorkspaceContent(aDescription, lWorkspaceHeader.ID.Value) Then
                    lFilteredWorkspaceHeaders.Add(lWorkspaceHeader)
                End If
            Next

            ' The filtered result is an in-memory list wrapped as IQueryable, so any further
            ' operators the caller applies run in memory and not as SQL, unlike the unfiltered
            ' branch.
            Return lFilteredWorkspaceHeaders.AsQueryable()
        End If
    End Function

    ''' <summary>
    ''' Creates new workspace from the given DTO.
    ''' </summary>
    ''' <param name="aWorkspace">Workspace to create; receives the new Id.</param>
    Public Sub CreateWorkspace(ByRef aWorkspace As WorkspaceFullDTO) Implements IWorkspaces.CreateWorkspace
        ' Maps the DTO onto a new entity, draws a new key from the sequence generator and writes
        ' it back into aWorkspace.ID so the access-rights and attribute updates below can address
        ' the workspace. Status flags come from the status row with SS 1000003 rather than from
        ' the DTO. A sequence value is drawn before the duplicate short-description check, so a
        ' rejected workspace still consumes one.
        Dim lRndvWp As New RndvWp

        CustomMapper.Map(aWorkspace, lRndvWp)

        lRndvWp.WP = SequenceGenerator.GetSequence(Of RndvWp)()
        aWorkspace.ID = lRndvWp.WP

        ' Single throws when no status row or more than one row has this SS, so exactly one such
        ' row must be configured.
        Dim lStatus As RndvSs = (From lSs In Session.Context.RndvSs Where lSs.SS = 1000003D Select lSs).Single()

        ' ALLOW_MODIFY and ACTIVE are copied from the status row, overriding whatever the DTO
        ' mapping set on the entity.
        lRndvWp.ALLOW_MODIFY = lStatus.ALLOW_MODIFY
        lRndvWp.ACTIVE = lStatus.ACTIVE
        ' Keeps a lifecycle version supplied through the DTO and falls back to 1 only when none
        ' was mapped; for example a mapped LC_VERSION of 3 stays 3.
        lRndvWp.LC_VERSION = If(lRndvWp.LC_VERSION.HasValue, lRndvWp.LC_VERSION, 1D)
        lRndvWp.SS = 1000003D
        lRndvWp.CREATED_BY = Session.User.UserId

        ' The duplicate check runs through a separate session created from the current one and is
        ' case-insensitive because both sides are lower-cased: an existing "Lab A" rejects a new
        ' "lab a".
        Using lSession = SessionFactoryLocator.Factory.Create(Session)
            If lSession.Context.RndvWp.FirstOrDefault(Function(x) x.SHORT_DESC.ToLower() = lRndvWp.SHORT_DESC.ToLower()) IsNot Nothing Then
                Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End If
        End Using

        ' The entity is added to the current context only after the duplicate check passes, so a
        ' rejected workspace leaves nothing pending there.
        Session.Context.RndvWp.AddFast(Session.Context, lRndvWp)

        ' The old list is empty, so every supplied access right is treated as new; a DTO without
        ' access rights passes an empty list instead of Nothing.
        AccessRights.Update(If(aWorkspace.AccessRights IsNot Nothing, aWorkspace.AccessRights, New List(Of AccessRightDTO)), New List(Of AccessRightDTO), aWorkspace.ID)

        ' Looks up the workspace by the new key so that Attributes.Update receives the entity
        ' rather than only its id.
        Dim lWorkspace As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aWorkspace.ID)

        ' aWorkspace.Attributes must not be Nothing because ToList is called on it directly;
        ' GetEmpty sets it to an empty list, so DTOs built through the short-description overload
        ' meet this.
        Attributes.Update(aWorkspace.Attributes.ToList(), New List(Of AttributeDTO), lWorkspace)

        ' WHAT is set last, after the helper updates, marking the entity for the create kind of
        ' audit entry.
        lRndvWp.WHAT = What.INCREMENTAL_VERSION_CREATE.ToString
    End Sub

    ''' <summary>
    ''' Creates new workspace with the given short description and optional lifecycle.
    ''' </summary>
    ''' <param name="aShortDescription">Short description (also used as description).</param>
    ''' <param name="aLifeCycleId">Lifecycle Id.</param>
    ''' <param name="aLifecycleVersion">Lifecycle version.</param>
    Public Sub CreateWorkspace(aShortDescription As String, Optional aLifeCycleId As Decimal? = Nothing, Optional aLifecycleVersion As Decimal? = Nothing) Implements IWorkspaces.CreateWorkspace
        ' A lifecycle id is validated only when given. Without a version any row with that LC
        ' matches; with one both must match, so LC 5 with version Nothing accepts a row of any
        ' version, while LC 5 with version 2 needs exactly that row.
        If aLifeCycleId.HasValue Then
            If Session.Context.RndvLc.FirstOrDefault(Function(lc) lc.LC = aLifeCycleId.Value AndAlso (aLifecycleVersion Is Nothing OrElse lc.VERSION = aLifecycleVersion.Value)) Is Nothing Then
                Log.ErrorFormat("Lifecycle with ID {0} and Version {1} not found.", aLifeCycleId, aLifecycleVersion)

                Throw New BusinessException(GetTranslatedException("LifeCycleNotFound"))
            End If
        End If

        ' Starts from the defaults so status, lifecycle, access right and creator are filled
        ' before the caller's values override some of them.
        Dim lWorkspace As WorkspaceFullDTO = GetEmpty()

        lWorkspace.ShortDescription = aShortDescription
        lWorkspace.Description = aShortDescription
        ' The caller's lifecycle and version replace the defaults only when they have a value;
        ' otherwise the definition's default lifecycle and the version found by GetEmpty stay.
        lWorkspace.LifeCycle = If(aLifeCycleId.HasValue, aLifeCycleId, lWorkspace.LifeCycle)
        lWorkspace.LifecycleVersion = If(aLifecycleVersion.HasValue, aLifecycleVersion, lWorkspace.LifecycleVersion)

        ' Delegates to the DTO overload, which draws the id, checks duplicates, stores the entity
        ' and writes empty access-right and attribute lists.
        CreateWorkspace(lWorkspace)
    End Sub

    ''' <summary>
    ''' Gets empty workspace filled with default values.
    ''' </summary>
    ''' <returns>New workspace.</returns>
    Public Function GetEmpty() As WorkspaceFullDTO Implements IWorkspaces.GetEmpty
        ' Derives the defaults from configuration. The definition row for ObjectType.Workspace
        ' supplies DEF_LC and LOG_HS; the first transition of that lifecycle leaving status
        ' 1000002 supplies the initial status, whose row gives the ACTIVE and ALLOW_MODIFY flags;
        ' an active lifecycle row with the same LC supplies the version. All four lookups use
        ' FirstOrDefault without an ordering, so when several rows match, the one the database
        ' returns first wins.
        Dim lWorkspace As New WorkspaceFullDTO

        Dim lDefinition As RndvObjects = (From lDef In Session.Context.RndvObjects Where lDef.OBJECT = ObjectType.Workspace Select lDef).FirstOrDefault()
        ' The transition is chosen only by LC and SS_FROM, not by lifecycle version, so
        ' transitions of every version of that lifecycle are candidates.
        Dim lTransition As RndvLcTr = (From lSs In Session.Context.RndvLcTr Where lSs.LC = lDefinition.DEF_LC AndAlso lSs.SS_FROM = 1000002D Select lSs).FirstOrDefault()
        Dim lStatus As RndvSs = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lTransition.SS_TO Select lFlags).FirstOrDefault()
        ' Only a lifecycle row flagged ACTIVE True is considered, so the default version follows
        ' the active lifecycle entry.
        Dim lLc As RndvLc = (From lLifeCycle In Session.Context.RndvLc Where lLifeCycle.LC = lDefinition.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True Select lLifeCycle).FirstOrDefault()

        ' ID 0 marks an unsaved workspace; UpdateWorkspaces treats 0 or Nothing as a new workspace
        ' and draws a real id.
        lWorkspace.ID = 0D
        lWorkspace.Active = lStatus.ACTIVE
        ' A new workspace defaults to the Write access right, the same value the assign, remove,
        ' deactivate and reactivate checks demand on the stored AR.
        lWorkspace.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
        lWorkspace.StatusAllowModify = lStatus.ALLOW_MODIFY
        lWorkspace.LogHistory = lDefinition.LOG_HS
        lWorkspace.LifeCycle = lDefinition.DEF_LC
        lWorkspace.LifecycleVersion = lLc.VERSION
        lWorkspace.Status = lTransition.SS_TO
        lWorkspace.CreatedBy = Session.User.UserId

        Dim lUserNameLoader As UserNameLoader = New UserNameLoader(Session)

        ' UserNameLoader runs after CreatedBy is set from the session user.
        lUserNameLoader.Load(lWorkspace)

        ' Empty lists rather than Nothing, so callers such as CreateWorkspace can call ToList on
        ' Attributes without a null check.
        lWorkspace.AccessRights = New List(Of AccessRightDTO)
        lWorkspace.Attributes = New List(Of AttributeDTO)

        Return lWorkspace
    End Function

    ''' <summary>
    ''' Gets headers of all active workspaces.
    ''' </summary>
    Public Function GetHeaders() As IQueryable(Of WorkspaceHeaderDTO) Implements IWorkspaces.GetHeaders
        ' Returns an unexecuted query over workspaces whose ACTIVE is True; rows with any other
        ' ACTIVE value are left out. The projection is the RndvWp_Dto expression, so the caller
        ' can still add filters that run in the database.
        Return Session.Context.RndvWp.Where(Function(lWp) lWp.ACTIVE = NullableBool.True).Select(CustomMapper.RndvWp_Dto)
    End Function

    ''' <summary>
    ''' Gets headers of all workspaces.
    ''' </summary>
    Public Function GetAllHeaders() As IQueryable(Of WorkspaceHeaderDTO) Implements IWorkspaces.GetAllHeaders
        ' Same projection as GetHeaders but with no ACTIVE filter, so inactive workspaces are
        ' included.
        Return (From lWp In Session.Context.RndvWp Select lWp).Select(CustomMapper.RndvWp_Dto)
    End Function

    ''' <summary>
    ''' Get header (just main info for workspace by workspace Id.)
    ''' </summary>
    ''' <param name="aWorkspaceId">Workspace Id.</param>
    ''' <returns>Workspace header.</returns>
    Public Function GetHeader(aWorkspaceId As Decimal) As WorkspaceHeaderDTO Implements IWorkspaces.GetHeader
        Dim lHeader As New WorkspaceHeaderDTO()

        ' TryGetWorkspace throws for an unknown id, so a missing workspace raises a
        ' BusinessException instead of yielding an empty header.
        CustomMapper.Map(TryGetWorkspace(aWorkspaceId), lHeader)

        Return lHeader
    End Function

    ''' <summary>
    ''' Method for getting full information for selected workspace
    ''' Includes workspace header, workspace objects, attributes and access rights
    ''' </summary>
    ''' <param name="aWorkspaceId">Workspace that should be fully loaded</param>
    ''' <returns>Complete information for selected workspace</returns>
    Public Function GetFull(aWorkspaceId As Decimal) As WorkspaceFullDTO Implements IWorkspaces.GetFull
        ' Builds the full DTO in layers: the header (which already throws for an unknown id) is
        ' mapped to the full type with AutoMapper, then content, attributes and access rights are
        ' loaded, and user names are resolved last once all parts are present.
        Dim lWorkspaceFull As WorkspaceFullDTO = Mapper.Map(Of WorkspaceHeaderDTO, WorkspaceFullDTO)(GetHeader(aWorkspaceId))

        lWorkspaceFull.Objects = GetWorkspaceContent(aWorkspaceId)

        lWorkspaceFull.Attributes = Attributes.GetHeaders(aWorkspaceId)
        lWorkspaceFull.AccessRights = AccessRights.GetHeaders(aWorkspaceId)

        Dim lUserNameLoader As UserNameLoader = New UserNameLoader(Session)

        lUserNameLoader.Load(lWorkspaceFull)

        Return lWorkspaceFull
    End Function

    ''' <summary>
    ''' Assigns serialized objects to selected workspace
    ''' </summary>
    ''' <param name="aWorkspaceId">Workspace Id you want to assign objects.</param>
    ''' <param name="aDtOs">Serialized DTOs.</param>
    Public Function AssignToWorkspace(aWorkspaceId As Decimal, aDtOs As List(Of String)) As AssignObjectsResultDTO Implements IWorkspaces.AssignToWorkspace
        ' ToList deserializes every string before any assignment starts, so a malformed string
        ' fails the call before any content row is added.
        Return AssignToWorkspace(aWorkspaceId, GetDeserializedDtos(aDtOs).ToList())
    End Function

    Public Sub RemoveFromWorkspace(aWorkspaceId As Decimal, aDtOs As List(Of String)) Implements IWorkspaces.RemoveFromWorkspace
        ' As with assignment, every string is deserialized first; removal then stops at the first
        ' object that fails.
        RemoveFromWorkspace(aWorkspaceId, GetDeserializedDtos(aDtOs).ToList())
    End Sub

    ''' <summary>
    ''' Removes selected object from workspace
    ''' </summary>
    ''' <param name="aWorkspaceId">Workspace Id.</param>
    ''' <param name="aDTOInstances">Objects to delete.</param>
    Public Sub RemoveFromWorkspace(aWorkspaceId As Decimal, aDTOInstances As List(Of IAssignableToWorkspaceDTO)) Implements IWorkspaces.RemoveFromWorkspace
        ' Objects already given as WorkspaceObjectDTO carry their type name and UNIQUE_ID and are
        ' removed directly; other DTOs are first resolved to their entity. Unlike
        ' AssignToWorkspace, errors are not collected: the first failing item throws and removals
        ' made earlier in the loop stay in the context.
        Dim lWorkspace = TryGetWorkspace(aWorkspaceId)

        For Each lBaseDto In aDTOInstances
            If TypeOf lBaseDto Is WorkspaceObjectDTO Then
                RemoveFromWorkspace(lWorkspace, CType(lBaseDto, WorkspaceObjectDTO))
            Else
                Dim lEntity As IAssignableToWorkspace = lBaseDto.GetEntity(Of IAssignableToWorkspace)(Session)

                RemoveFromWorkspace(lWorkspace, lEntity)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every content entry whose entity implements ITransferableEntityWithVersioning and
    ''' leaves the others in the workspace. For content A (transferable), B (not transferable), C
    ''' (transferable), A and C are removed and B stays. A SyncObjectDTO with short description,
    ''' version, type, task or layout type and context keys is built per transferable entity, but
    ''' within this method only the count of that list is used.
    ''' </summary>
    Public Sub TransferEntities(aWorkspace As Decimal) Implements IWorkspaces.TransferEntities
        Dim lWorkspace As RndvWp = TryGetWorkspace(aWorkspace)

        If lWorkspace Is Nothing Then
            Log.ErrorFormat("Workspace with ID {0} not found.", aWorkspace)

            Throw New BusinessException(GetTranslatedException("NoWorkspace"))
        End If

        Dim lSyncObjects As New List(Of SyncObjectDTO)

        Dim lLstEntities As New List(Of IAssignableToWorkspace)

        ' A content row whose entity cannot be resolved stops the whole transfer with an exception
        ' before anything is removed.
        For Each lContent As RndvWpContent In lWorkspace.RndvWpContent
            Dim lEntity As IAssignableToWorkspace = Session.Context.GetWorkspaceAssignableItem(Of IAssignableToWorkspace)(lContent.OBJECT_TYPE, lContent.UNIQUE_ID)

            If lEntity Is Nothing Then
                Log.ErrorFormat("Item of type {0} with Unique ID {1} not found.", lContent.OBJECT_TYPE, lContent.UNIQUE_ID)

                Throw New BusinessException(GetTranslatedException("WorkspaceNotFound"))
            End If

            ' IsAssignableFrom on the runtime type also accepts Entity Framework proxy classes,
            ' because those derive from the entity types.
            If GetType(ITransferableEntityWithVersioning).IsAssignableFrom(lEntity.GetType()) Then
                Dim lTransferableEntity = CType(lEntity, ITransferableEntityWithVersioning)
                Dim lSyncObjectDTO As New SyncObjectDTO With
                                         {
                                             .ShortDescription = lTransferableEntity.SHORT_DESC,
                                             .Version = lTransferableEntity.VERSION,
                                             .Type = lTransferableEntity.GetObjectType().ObjectType
                                         }

                lSyncObjects.Add(lSyncObjectDTO)
                lLstEntities.Add(lEntity)

                ' Tasks and layouts additionally record their TK_TP or LY_TP; an entity matches at
                ' most one of the two branches.
                If GetType(RndvTk).IsAssignableFrom(lEntity.GetType()) Then
                    Dim t = CType(lEntity, RndvTk)

                    lSyncObjectDTO.TaskType = t.TK_TP
                ElseIf GetType(RndvLy).IsAssignableFrom(lEntity.GetType()) Then
                    Dim t = CType(lEntity, RndvLy)

                    lSyncObjectDTO.LayoutType = t.LY_TP
                End If

                ' Only entities with a context get the CONTEXT value and its five keys copied; for
                ' others these DTO fields stay unset.
                If GetType(IConfigurationalEntityWithContext).IsAssignableFrom(lEntity.GetType()) Then
                    Dim lContext As IConfigurationalEntityWithContext = CType(lEntity, IConfigurationalEntityWithContext)
                    lSyncObjectDTO.Context = lContext.CONTEXT
                    lSyncObjectDTO.ContextKey1 = lContext.CONTEXT_KEY1
                    lSyncObjectDTO.ContextKey2 = lContext.CONTEXT_KEY2
                    lSyncObjectDTO.ContextKey3 = lContext.CONTEXT_KEY3
                    lSyncObjectDTO.ContextKey4 = lContext.CONTEXT_KEY4
                    lSyncObjectDTO.ContextKey5 = lContext.CONTEXT_KEY5
                End If
            End If
        Next

        ' Removal starts only after every content row has been resolved, and each removal still
        ' goes through the ACTIVE and AR checks of the core RemoveFromWorkspace, so a read-only
        ' workspace throws on the first entity.
        If lSyncObjects.Count > 0 Then
            For Each lEntity In lLstEntities
                RemoveFromWorkspace(lWorkspace, lEntity)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Moves the workspace to an inactive status through its lifecycle. Only transitions leaving
    ''' the current SS in the workspace's LC and LC_VERSION are considered, in TR_NO order, and the
    ''' first whose target status has ACTIVE False is taken. For transitions TR_NO 1 to an active
    ''' status and TR_NO 2 and 3 to inactive ones, the TR_NO 2 target is chosen. The workspace's AR
    ''' must equal Write.
    ''' </summary>
    Public Sub DeactivateWorkspace(aWorkspace As Decimal) Implements IWorkspaces.DeactivateWorkspace
        Dim lWorkspace = TryGetWorkspace(aWorkspace)

        If lWorkspace.AR <> Global.RnD.Common.Enums.AccessRight.Write Then
            Throw New BusinessException(String.Format(GetTranslatedException("DeleteWorkspace"), lWorkspace.DESCRIPTION))
        End If

        ' The query is built lazily and runs when the ordered loop below enumerates it.
        Dim lTransitions = From lTr In Session.Context.RndvLcTr Where lTr.SS_FROM = lWorkspace.SS AndAlso lTr.LC = lWorkspace.LC AndAlso lTr.VERSION = lWorkspace.LC_VERSION
        Dim lOrderedTransitions = From lTr In lTransitions Order By lTr.TR_NO
        Dim lSSFinal As Decimal? = Nothing

        For Each lTrans In lOrderedTransitions
            ' The target status is looked up per transition, so the loop stops at the first
            ' inactive target and does not load statuses of later transitions.
            Dim lTRSS = Session.Context.RndvSs.FindFast(Session.Context, lTrans.SS_TO)

            If lTRSS.ACTIVE = NullableBool.False Then
                lSSFinal = lTRSS.SS
                Exit For
            End If
        Next

        ' No transition to an inactive status from the current one ends with a translated error
        ' naming the workspace description.
        If lSSFinal Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("WorkspaceTransition"), lWorkspace.DESCRIPTION))
        End If

        ' ModifyStatusWithAllTransitions takes a collection, so the single workspace is wrapped in
        ' a one-element list.
        Dim lEntities As List(Of IStatusChangingEntity) = New List(Of IStatusChangingEntity)
        lEntities.Add(lWorkspace)
        StatusModifier.ModifyStatusWithAllTransitions(lSSFinal, lEntities)
    End Sub

    ''' <summary>
    ''' Mirror of DeactivateWorkspace: the same AR check and the same transition search, but the
    ''' first target status with ACTIVE True is taken, and the same translated messages are used
    ''' when none is found.
    ''' </summary>
    Public Sub ReactivateWorkspace(aWorkspace As Decimal) Implements IWorkspaces.ReactivateWorkspace
        Dim lWorkspace = TryGetWorkspace(aWorkspace)

        If lWorkspace.AR <> Global.RnD.Common.Enums.AccessRight.Write Then
            Throw New BusinessException(String.Format(GetTranslatedException("DeleteWorkspace"), lWorkspace.DESCRIPTION))
        End If

        Dim lTransitions = From lTr In Session.Context.RndvLcTr Where lTr.SS_FROM = lWorkspace.SS AndAlso lTr.LC = lWorkspace.LC AndAlso lTr.VERSION = lWorkspace.LC_VERSION
        Dim lOrderedTransitions = From lTr In lTransitions Order By lTr.TR_NO
        Dim lSSFinal As Decimal? = Nothing

        For Each lTrans In lOrderedTransitions
            Dim lTRSS = Session.Context.RndvSs.FindFast(Session.Context, lTrans.SS_TO)

            ' Only the ACTIVE flag of the target decides; a transition whose target keeps the
            ' workspace active but is not the first in TR_NO order is skipped.
            If lTRSS.ACTIVE = NullableBool.True Then
                lSSFinal = lTRSS.SS
                Exit For
            End If
        Next

        If lSSFinal Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("WorkspaceTransition"), lWorkspace.DESCRIPTION))
        End If

        Dim lEntities As List(Of IStatusChangingEntity) = New List(Of IStatusChangingEntity)
        lEntities.Add(lWorkspace)
        StatusModifier.ModifyStatusWithAllTransitions(lSSFinal, lEntities)
    End Sub

    ''' <summary>
    ''' ObjectContext.GetObjectType maps an Entity Framework proxy type to its entity type, so the
    ''' name matches the OBJECT_TYPE written by AssignToWorkspace, which uses the same call.
    ''' </summary>
    Public Sub RemoveFromWorkspace(aRndvWp As RndvWp, aEntity As IAssignableToWorkspace)
        If aEntity Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NotNull"))
        End If

        Dim lEntityObjectType As String = ObjectContext.GetObjectType(aEntity.GetType()).Name

        RemoveFromWorkspace(aRndvWp, lEntityObjectType, aEntity.ToString(), aEntity.UNIQUE_ID)
    End Sub

    ''' <summary>
    ''' Core removal shared by both entity and DTO overloads. The workspace must not have ACTIVE
    ''' False and must have AR Write; the content row is found by WP, type name and UNIQUE_ID, and a
    ''' missing row raises an error naming the object and workspace. The row is deleted from the
    ''' context and a WorkspaceContentChanged event is inserted with the same three key values.
    ''' </summary>
    Public Sub RemoveFromWorkspace(aRndvWp As RndvWp, aEntityObjectType As String, aEntityDetails As String, aEntityUniqueId As Decimal)
        ' Only ACTIVE False is rejected here; any other ACTIVE value passes as long as AR is
        ' Write.
        If aRndvWp.ACTIVE = NullableBool.False OrElse aRndvWp.AR <> Global.RnD.Common.Enums.AccessRight.Write Then
            Throw New BusinessException(String.Format(GetTranslatedException("ReadOnlyWorkspace"), aRndvWp.SHORT_DESC))
        End If

        Dim lWorkspaceContent As RndvWpContent = Session.Context.RndvWpContent.FindFast(Session.Context, aRndvWp.WP, aEntityObjectType, aEntityUniqueId)

        If lWorkspaceContent Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("WorkspaceEntity"), aEntityDetails, aRndvWp.SHORT_DESC))
        End If

        ' The referenced entity is looked up again only to build the audit text; when it no longer
        ' resolves, the row is still removed but without the audit description.
        Dim lWorkspaceEntity As IAssignableToWorkspace =
                Session.Context.GetWorkspaceAssignableItem(Of IAssignableToWorkspace)(lWorkspaceContent.OBJECT_TYPE, lWorkspaceContent.UNIQUE_ID)

        If lWorkspaceEntity IsNot Nothing Then
            ' WHAT and WHAT_DESCRIPTION are set on the content row before it is handed to
            ' RemoveFast.
            AddAuditDescription(lWorkspaceEntity, lWorkspaceContent, AuditActions.Remove)
        End If

        Session.Context.RndvWpContent.RemoveFast(Session.Context, lWorkspaceContent)
        InsertEvent(aRndvWp, EventType.WorkspaceContentChanged,
                    New CustomKeyValuePair(Of String, Object)("WP", aRndvWp.WP),
                    New CustomKeyValuePair(Of String, Object)("OBJECT_TYPE", aEntityObjectType),
                    New CustomKeyValuePair(Of String, Object)("UNIQUE_ID", aEntityUniqueId))
    End Sub

    ''' <summary>
    ''' Uses the type name and UNIQUE_ID carried by the DTO, so no GetEntity resolution is needed;
    ''' aEntity.ToString() only feeds the error message.
    ''' </summary>
    Public Sub RemoveFromWorkspace(aRndvWp As RndvWp, aEntity As WorkspaceObjectDTO)
        If aEntity Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NotNull"))
        End If

        RemoveFromWorkspace(aRndvWp, aEntity.EntityObjectType, aEntity.ToString(), aEntity.UNIQUE_ID)
    End Sub

    ''' <summary>
    ''' Assigns objects to selected workspace
    ''' </summary>
    ''' <param name="aWorkspaceId">Workspace Id you want to assign objects.</param>
    ''' <param name="aDTOInstances">DTOs to assign.</param>
    Public Function AssignToWorkspace(aWorkSpaceId As Decimal, aDTOInstances As List(Of IAssignableToWorkspaceDTO)) As AssignObjectsResultDTO Implements IWorkspaces.AssignToWorkspace
        ' Resolves every DTO to its entity first; a failure there is not caught and ends the whole
        ' call. Each entity is then assigned in its own Try, collecting exception messages in the
        ' result, so for three objects where the second is already assigned, two content rows are
        ' added and one message is returned.
        Dim lResult As New AssignObjectsResultDTO

        Dim lEntities = aDTOInstances.Select(
                    Function(lBaseDTO As IAssignableToWorkspaceDTO) As IAssignableToWorkspace
                        Return lBaseDTO.GetEntity(Of IAssignableToWorkspace)(Session)
                    End Function
                ).ToList()

        ' FindFast is not checked here; ValidateInput rejects a Nothing workspace per entity, so
        ' an unknown id yields one NotNull message per object in the result.
        Dim lWorkspace As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aWorkSpaceId)

        For Each lEntity In lEntities
            Try
                AssignToWorkspace(lWorkspace, lEntity)
            Catch e As Exception
                lResult.Errors.Add(e.Message)
            End Try
        Next

        Return lResult
    End Function

    ''' <summary>
    ''' Core assignment: ValidateInput must pass before anything is built. The content row stores
    ''' the workspace key, the entity's Entity Framework type name, its UNIQUE_ID and the next
    ''' sequence number; the audit fields are set before the row is added, and a
    ''' WorkspaceContentChanged event records the same key values.
    ''' </summary>
    Public Sub AssignToWorkspace(aRndvWp As RndvWp, aEntity As IAssignableToWorkspace)
        ValidateInput(aRndvWp, aEntity)

        ' SEQ is computed per row from both pending and stored content, so several assignments in
        ' one call get increasing numbers.
        Dim lWorkspaceContent As New RndvWpContent With
            {
                .WP = aRndvWp.WP,
                .OBJECT_TYPE = ObjectContext.GetObjectType(aEntity.GetType()).Name,
                .UNIQUE_ID = aEntity.UNIQUE_ID,
                .SEQ = GetWorkspaceContentSequence(aRndvWp.WP)
            }

        AddAuditDescription(aEntity, lWorkspaceContent, AuditActions.Add)

        Session.Context.RndvWpContent.AddFast(Session.Context, lWorkspaceContent)
        InsertEvent(aRndvWp, EventType.WorkspaceContentChanged,
                    New CustomKeyValuePair(Of String, Object)("WP", aRndvWp.WP),
                    New CustomKeyValuePair(Of String, Object)("OBJECT_TYPE", ObjectContext.GetObjectType(aEntity.GetType()).Name),
                    New CustomKeyValuePair(Of String, Object)("UNIQUE_ID", aEntity.UNIQUE_ID))
    End Sub

    ''' <summary>
    ''' Saves a workspace edit or creation from a new and an old DTO. Attribute comments are checked
    ''' first, then a new workspace gets an id and is inserted, the WpSave functional right is
    ''' required, access rights and attributes are updated against the old lists, and finally the
    ''' DTOs are compared to decide whether the entity's own fields are remapped with an audit WHAT.
    ''' For a new workspace the old lists are replaced by empty ones, so every entry counts as
    ''' added.
    ''' </summary>
    Public Sub UpdateWorkspaces(aNewWorkspace As WorkspaceFullDTO, aOldWorkspace As WorkspaceFullDTO) Implements IWorkspaces.UpdateWorkspaces
        If aNewWorkspace.Attributes IsNot Nothing Then
            Dim lNewAttributesHelper As List(Of AttributeHelper) = aNewWorkspace.Attributes.Select(
              Function(lWsAu As AttributeDTO) As AttributeHelper
                  Dim lNewAttributeHelper As New AttributeHelper

                  ' ID and ObjectVersion must hold values for every attribute, since Value is read
                  ' without a check.
                  lNewAttributeHelper.AttributeId = lWsAu.ID.Value
                  lNewAttributeHelper.Comment = lWsAu.Comment
                  lNewAttributeHelper.Value = lWsAu.Value
                  lNewAttributeHelper.AttributeVersion = lWsAu.ObjectVersion.Value
                  ' PathIds holds id, sequence (0 when missing) and version; attribute 7 without a
                  ' sequence and with version 2 gives {7, 0, 2}.
                  lNewAttributeHelper.PathIds = New Decimal() {lWsAu.ID.Value, If(lWsAu.Sequence IsNot Nothing, lWsAu.Sequence.Value, 0D), lWsAu.ObjectVersion.Value}

                  Return lNewAttributeHelper
              End Function
            ).ToList()

            ' Runs before a new workspace gets its id, so at this point aNewWorkspace.ID can still
            ' be Nothing or 0.
            Attributes.CheckCommentRequired(Of RndvWpAu)(lNewAttributesHelper, aNewWorkspace.ID)
        End If

        ' The comparer is configured for WorkspaceFullDTO and is used after the helpers have run,
        ' on the DTOs as they are then.
        Dim lWorkspaceComparer = CompareObjectsUtils.GetObjectComparer(GetType(WorkspaceFullDTO))
        ' Nothing and 0 both mean new, matching the 0 that GetEmpty puts into the ID.
        Dim lIsNew As Boolean = aNewWorkspace.ID Is Nothing OrElse aNewWorkspace.ID.Value = 0D

        If lIsNew Then
            aNewWorkspace.ID = SequenceGenerator.GetSequence(Of RndvWp)()
            ' The old DTO gets the same id so the later comparison does not count the freshly
            ' assigned id as a difference.
            aOldWorkspace.ID = aNewWorkspace.ID
            InsertWorkspace(aNewWorkspace)
        End If

        ' Looks up the functional rights of the session user for the General/WpMgt area; the
        ' result maps right names to granted flags.
        Dim lFunctionalRights As Dictionary(Of String, Boolean) = Session.User.FAR.GetFAR("General", "WpMgt")
        Dim lSave As Boolean = False

        ' A missing WpSave entry and a WpSave of False raise the same translated exception.
        If Not lFunctionalRights.TryGetValue("WpSave", lSave) Then
            Throw New BusinessException(GetTranslatedException("FunctionalRightsWorkspace"))
        End If

        If Not lSave Then
            Throw New BusinessException(GetTranslatedException("FunctionalRightsWorkspace"))
        End If

        ' For a new workspace this finds the entity just added by InsertWorkspace.
        Dim lRndvWp As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aNewWorkspace.ID)

        ' The new list is passed as it comes; for a new workspace the old list is empty so every
        ' new entry is added.
        AccessRights.Update(aNewWorkspace.AccessRights, If(lIsNew, New List(Of AccessRightDTO), aOldWorkspace.AccessRights),
            aNewWorkspace.ID)
        ' Nothing on either side becomes an empty list, and a new workspace always compares
        ' against an empty old list.
        Attributes.Update(If(aNewWorkspace.Attributes IsNot Nothing, aNewWorkspace.Attributes.ToList(), New List(Of AttributeDTO)),
            If(aOldWorkspace.Attributes IsNot Nothing AndAlso Not lIsNew, aOldWorkspace.Attributes.ToList(), New List(Of AttributeDTO)), lRndvWp)

        ' Access rights and attributes have already been written; the comparison only decides
        ' whether the workspace entity itself is remapped from the DTO.
        Dim lDifferences = lWorkspaceComparer.Compare(aNewWorkspace, aOldWorkspace)

        If lDifferences.Differences.Any() Then
            UpdateWorkspaceAudit(aNewWorkspace, lIsNew)
        End If
    End Sub

    ''' <summary>
    ''' Gets workspace header object.
    ''' </summary>
    ''' <param name="aWorkspace">Workspace Id.</param>
    Private Function TryGetWorkspace(aWorkspace As Decimal) As RndvWp
        ' Despite its name, this throws a BusinessException when the id is unknown, so callers can
        ' use the result without a null check.
        Dim lWorkspace As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aWorkspace)

        If lWorkspace Is Nothing Then
            Throw New BusinessException(GetTranslatedException("WorkspaceDatabase"))
        End If

        Return lWorkspace
    End Function

    ''' <summary>
    ''' Adds audit description for specified type of audit event.
    ''' </summary>
    ''' <param name="aEntity">Entity.</param>
    ''' <param name="aContent">Workspace content entity.</param>
    ''' <param name="aType">Type of audit event.</param>
    Private Sub AddAuditDescription(aEntity As IAssignableToWorkspace, aContent As RndvWpContent, aType As AuditActions)
        ' Sets WHAT on the content row according to the action and builds WHAT_DESCRIPTION with
        ' the object's type and short description as extra values. Parameter profiles take their
        ' own path so their context can be added. An action other than Add or Remove leaves WHAT
        ' unchanged.
        Dim lObjectType As ObjectType = aEntity.GetObjectType().ObjectType

        Dim lAdditionalWhatProperties As New Dictionary(Of String, Object)
        lAdditionalWhatProperties.Add("OBJECT_TYPE", aEntity.GetObjectType().ObjectType.ToString())
        lAdditionalWhatProperties.Add("OBJECT_SHORT_DESC", aEntity.SHORT_DESC)

        ' The early return keeps the generic path from overwriting the WHAT and description set
        ' for parameter profiles.
        If lObjectType = ObjectType.ParameterProfile Then
            AddAuditDescriptionParameterProfile(aEntity, aContent, aType, lAdditionalWhatProperties)

            Return
        End If

        AddGenericWhat(aType, aContent)
        ' The WHAT just set is passed back in together with the extra properties to produce the
        ' description text.
        aContent.SetAuditWhatDescription(aContent.WHAT, Session, Nothing, lAdditionalWhatProperties)
    End Sub

    ''' <summary>
    ''' Adds audit description for 'parameter profile' type of audit event.
    ''' </summary>
    ''' <param name="aEntity">Entity.</param>
    ''' <param name="aContent">Workspace content entity.</param>
    ''' <param name="aType">Type of audit event.</param>
    ''' <param name="aAdditionalWhatProperties">Dictionary with additional AuditDetailWhat values.</param>
    Private Sub AddAuditDescriptionParameterProfile(aEntity As IAssignableToWorkspace, aContent As RndvWpContent, aType As AuditActions,
                                                    aAdditionalWhatProperties As Dictionary(Of String, Object))
        ' A parameter profile with a CONTEXT other than 0 gets the context's description as
        ' CONTEXT_SHORT_DESC and its own WHAT codes for add and remove; otherwise the generic WHAT
        ' codes are used. The description is then treated as a composite format string whose {0}
        ' receives the non-empty context keys; a description without {0} drops them.
        Dim lRndvPp As RndvPp = TryCast(aEntity, RndvPp)

        If lRndvPp Is Nothing OrElse lRndvPp.CONTEXT = 0 Then
            AddGenericWhat(aType, aContent)
        Else
            aAdditionalWhatProperties.Add("CONTEXT_SHORT_DESC", lRndvPp.RndvContext.DESCRIPTION)

            If aType = AuditActions.Add Then
                aContent.WHAT = What.ObjectWorkSpaceAType.ToString
            ElseIf aType = AuditActions.Remove Then
                aContent.WHAT = What.ObjectWorkSpaceRType.ToString
            End If
        End If

        aContent.SetAuditWhatDescription(aContent.WHAT, Session, Nothing, aAdditionalWhatProperties)

        ' Pieces are appended in key order 1 to 5 and each non-empty one starts with ", ". With
        ' key 1 "A" whose detail SEQ 1 is described "Site", key 2 empty and key 3 "C" with no
        ' detail for SEQ 3, the result is ", Site: A, C".
        Dim lNew As String = ""

        lNew += GetContextKeyWithDescription(lRndvPp, lRndvPp.CONTEXT_KEY1, 1)
        lNew += GetContextKeyWithDescription(lRndvPp, lRndvPp.CONTEXT_KEY2, 2)
        lNew += GetContextKeyWithDescription(lRndvPp, lRndvPp.CONTEXT_KEY3, 3)
        lNew += GetContextKeyWithDescription(lRndvPp, lRndvPp.CONTEXT_KEY4, 4)
        lNew += GetContextKeyWithDescription(lRndvPp, lRndvPp.CONTEXT_KEY5, 5)

        ' String.Format replaces the {0} placeholder of the description built above with the
        ' joined key text.
        aContent.WHAT_DESCRIPTION = String.Format(aContent.WHAT_DESCRIPTION, lNew)
    End Sub

    ''' <summary>
    ''' Maps Add and Remove to the generic workspace WHAT codes; other actions leave WHAT as it was.
    ''' </summary>
    Private Sub AddGenericWhat(aType As AuditActions, aContent As RndvWpContent)
        If aType = AuditActions.Add Then
            aContent.WHAT = What.ObjectWorkSpaceAdd.ToString
        ElseIf aType = AuditActions.Remove Then
            aContent.WHAT = What.ObjectWorkSpaceRem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string for a null or empty key. Otherwise the context detail whose SEQ
    ''' equals the key's position (1 to 5) supplies a label, giving ", label: key"; when no such
    ''' detail exists only ", key" is returned.
    ''' </summary>
    Private Function GetContextKeyWithDescription(aRndvPp As RndvPp, aContextKey As String, aSeq As Decimal) As String
        Dim lValue As String = String.Empty

        If Not String.IsNullOrEmpty(aContextKey) Then
            Dim lContextDetail As RndvContextDetails = aRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = aSeq)

            If lContextDetail IsNot Nothing Then
                lValue = ", " + lContextDetail.DESCRIPTION + ": " + aContextKey
            Else
                lValue += ", " + aContextKey
            End If
        End If
        Return lValue
    End Function

    ''' <summary>
    ''' When the workspace entity is found, WHAT is set to the create code for a new workspace or
    ''' the update code otherwise, and the DTO is mapped onto the entity; an unknown id changes
    ''' nothing.
    ''' </summary>
    Private Sub UpdateWorkspaceAudit(aNewWorkspaceDto As WorkspaceFullDTO, aIsAdded As Boolean)
        Dim lWorkspace As RndvWp = Session.Context.RndvWp.FindFast(Session.Context, aNewWorkspaceDto.ID)

        If lWorkspace IsNot Nothing Then
            lWorkspace.WHAT =
                If(Not aIsAdded, What.INCREMENTAL_VERSION_RUPDATE, What.INCREMENTAL_VERSION_CREATE).ToString

            CustomMapper.Map(aNewWorkspaceDto, lWorkspace)
        End If
    End Sub

    ''' <summary>
    ''' Inserts new workspace.
    ''' </summary>
    ''' <param name="aNewWorkspaceDto">New workspace.</param>
    Private Sub InsertWorkspace(aNewWorkspaceDto As WorkspaceFullDTO)
        ' The duplicate check is case-insensitive and goes through a separate session created from
        ' the current one; matching rows are loaded with ToList before Any is tested. The entity
        ' takes all fields, including the id already assigned by UpdateWorkspaces, from the DTO
        ' mapping; unlike CreateWorkspace no status, creator or version defaults are set here.
        Using lSession = SessionFactoryLocator.Factory.Create(Session)
            If (From lWp In lSession.Context.RndvWp Where aNewWorkspaceDto.ShortDescription.ToLower() = lWp.SHORT_DESC.ToLower() Select lWp).ToList().Any() Then
                Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc"), aNewWorkspaceDto.ShortDescription))
            End If
        End Using

        Dim lRndvWp As New RndvWp

        CustomMapper.Map(aNewWorkspaceDto, lRndvWp)
        Session.Context.RndvWp.AddFast(Session.Context, lRndvWp)
    End Sub

    ''' <summary>
    ''' Validates asign/remove input.
    ''' </summary>
    ''' <param name="aRndvWp">Workspace.</param>
    ''' <param name="aEntity">Entity.</param>
    Private Sub ValidateInput(aRndvWp As RndvWp, aEntity As IAssignableToWorkspace)
        ' Checks run in a fixed order: entity, workspace, then ACTIVE and AR (ACTIVE False or AR
        ' other than Write is read-only), and last the duplicate assignment; the first failure
        ' throws a BusinessException with a translated message.
        If aEntity Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NotNull"))
        End If

        If aRndvWp Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NotNull"))
        End If

        If aRndvWp.ACTIVE = NullableBool.False OrElse aRndvWp.AR <> Global.RnD.Common.Enums.AccessRight.Write Then
            Throw New BusinessException(String.Format(GetTranslatedException("ReadOnlyWorkspace"), aRndvWp.SHORT_DESC))
        End If

        If CheckIfItemAlreadyExists(aRndvWp, aEntity) Then
            Throw New BusinessException(String.Format(GetTranslatedException("WorkspaceEntityAssociated"), aEntity.ToString(), aRndvWp.SHORT_DESC))
        End If
    End Sub

    Private Function CheckIfItemAlreadyExists(aRndvWp As RndvWp, aEntity As IAssignableToWorkspace) As Boolean
        ' Uses the same type-name derivation as AssignToWorkspace, so an entity loaded as a proxy
        ' is matched against its stored entity type name.
        Dim lObjectType As String = ObjectContext.GetObjectType(aEntity.GetType()).Name

        Return Session.Context.RndvWpContent.Any(
                    Function(x) x.WP = aRndvWp.WP AndAlso x.UNIQUE_ID = aEntity.UNIQUE_ID AndAlso x.OBJECT_TYPE = lObjectType
                )
    End Function

    Private Function GetWorkspaceContentSequence(aWorkspaceId As Decimal) As Decimal
        ' DbSet.Local holds entities tracked by the context, including added ones not yet stored,
        ' while the second query reads the database. The next SEQ is the larger maximum plus one,
        ' 1 when both are empty: stored maximum 4 and a pending row with 5 give 6. Max over
        ' nullable values returns Nothing for an empty set, which the If below turns into 0.
        Dim lLocalMax As Decimal? = Session.Context.RndvWpContent.Local.Where(Function(x) x.WP = aWorkspaceId).Select(Function(y) y.SEQ).Max()
        Dim lStoredMax As Decimal? = Session.Context.RndvWpContent.Where(Function(x) x.WP = aWorkspaceId).Select(Function(y) y.SEQ).Max()

        Dim lLocalMaxValue As Decimal = If(lLocalMax.HasValue, lLocalMax.Value, 0D)
        Dim lStoredMaxValue As Decimal = If(lStoredMax.HasValue, lStoredMax.Value, 0D)

        If lLocalMaxValue > lStoredMaxValue Then
            Return lLocalMaxValue + 1
        Else
            Return lStoredMaxValue + 1
        End If
    End Function

    Private Shared Function GetDeserializedDtos(aDtOs As IEnumerable(Of String)) As IEnumerable(Of IAssignableToWorkspaceDTO)
        ' The projection is lazy; each string is deserialized only when the sequence is
        ' enumerated, which the callers force with ToList.
        Return aDtOs.Select(Function(x) Deserialize(Of IAssignableToWorkspaceDTO)(String.Format("{0}", x)))
    End Function

    ''' <summary>
    ''' Checks if object is contained in the workspace content.
    ''' </summary>
    Private Function IsObjectInWorkspaceContent(aDescription As String, aWorkspaceId As Decimal) As Boolean
        ' Loads every content row of the workspace, resolves each referenced entity and returns
        ' True at the first whose DESCRIPTION or SHORT_DESC contains the text, ignoring case. Rows
        ' whose entity cannot be resolved are skipped instead of failing the search.
        Dim lWorkspaceContents = (From lContent In Session.Context.RndvWpContent Where lContent.WP = aWorkspaceId).ToList()

        For Each lWpContent As RndvWpContent In lWorkspaceContents
            Dim lObj As IAssignableToWorkspace = Session.Context.GetWorkspaceAssignableItem(Of IAssignableToWorkspace)(lWpContent.OBJECT_TYPE, lWpContent.UNIQUE_ID)

            If lObj Is Nothing Then
                Continue For
            End If

            ' Or evaluates both checks even when the first already matched; the result is the same
            ' as with OrElse.
            If (IsSubstring(lObj.DESCRIPTION, aDescription) Or IsSubstring(lObj.SHORT_DESC, aDescription)) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Ordinal, case-insensitive containment; a null or empty string to check gives False. For
    ''' example "blend" is found in "Test Blend 2". The search text must not be Nothing, which
    ''' GetHeaders ensures by checking it for whitespace first.
    ''' </summary>
    Private Function IsSubstring(stringToCheck As String, substring As String) As Boolean
        If Not String.IsNullOrEmpty(stringToCheck) Then
            Return stringToCheck.IndexOf(substring, StringComparison.OrdinalIgnoreCase) >= 0
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gets workspace content.
    ''' </summary>
    ''' <param name="aWorkspaceId">Worksapce id.</param>
    Private Function GetWorkspaceContent(aWorkspaceId As Decimal) As IEnumerable(Of WorkspaceObjectDTO)
        ' Builds one DTO per content row whose entity still resolves; unresolved rows are left out
        ' silently. Rows are taken in the order the query returns them, not sorted by SEQ, which
        ' is copied into Sequence for callers. Type-specific branches below add request class,
        ' fake display type, version, context keys and lifecycle status.
        Dim lWpCs = (From lContent In Session.Context.RndvWpContent Where lContent.WP = aWorkspaceId).ToList()

        Dim lResults As New List(Of WorkspaceObjectDTO)

        For Each lWpContent In lWpCs
            Dim lRes As New WorkspaceObjectDTO
            Dim lEntity As IAssignableToWorkspace = Session.Context.GetWorkspaceAssignableItem(Of IAssignableToWorkspace)(lWpContent.OBJECT_TYPE,
                                                                                                              lWpContent.UNIQUE_ID)

            If lEntity IsNot Nothing Then
                ' GetObjectType throws NotSupportedException for a type name it does not map, so
                ' one unsupported content row fails the whole load.
                lRes.ObjectType = GetObjectType(lWpContent.OBJECT_TYPE)
                lRes.Description = lEntity.DESCRIPTION

                ' Types listed in mEntitiesWithoutShortDescription show their DESCRIPTION in both
                ' description fields.
                If Not mEntitiesWithoutShortDescription.Contains(lWpContent.OBJECT_TYPE) Then
                    lRes.ShortDescription = lEntity.SHORT_DESC
                Else
                    lRes.ShortDescription = lEntity.DESCRIPTION
                End If

                lRes.Sequence = lWpContent.SEQ
                lRes.UNIQUE_ID = lWpContent.UNIQUE_ID
                lRes.EntityObjectType = lWpContent.OBJECT_TYPE
                lRes.Workspace = lWpContent.WP
                lRes.PrimaryKeys = lEntity.GetPrimaryKey()
                lRes.CanBeOpened = GetCanBeOpenedProperty(lWpContent.OBJECT_TYPE)

                ' Request and request template entries expose RT_CL, as RequestClass and as
                ' ConfigurableType respectively.
                If lWpContent.OBJECT_TYPE = GetType(RequestRecord).Name Then
                    Dim t = CType(lEntity, RequestRecord)
                    lRes.RequestClass = t.RT_CL
                End If

                If lWpContent.OBJECT_TYPE = GetType(RequestTemplateRecord).Name Then
                    Dim t = CType(lEntity, RequestTemplateRecord)

                    lRes.ConfigurableType = t.RT_CL
                End If

                ' An info profile is marked with the title-cased description of ObjectType.Fake
                ' when any of its info-field links uses the Fake or FakeWithoutHeader display
                ' type.
                If lWpContent.OBJECT_TYPE = GetType(RndvIp).Name Then
                    Dim lInfoIp As RndvIp = CType(lEntity, RndvIp)

                    ' "fake" fields for info ip
                    If lInfoIp.RndvIpIe.Any(Function(x) x.DSP_TP = DisplayType.Fake OrElse x.DSP_TP = DisplayType.FakeWithoutHeader) Then
                        lRes.ConfigurableType = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(ObjectType.Fake.GetDescription())
                    End If
                End If

                If lWpContent.OBJECT_TYPE = GetType(RndvIe).Name Then
                    Dim t = CType(lEntity, RndvIe)

                    ' For a single info field Fake_Label also counts, which the info-profile check
                    ' above does not include.
                    If t.DSP_TP = DisplayType.Fake OrElse t.DSP_TP = DisplayType.FakeWithoutHeader OrElse t.DSP_TP = DisplayType.Fake_Label Then
                        lRes.ConfigurableType = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(ObjectType.Fake.GetDescription())
                    End If
                End If

                ' Version is set from VERSION for versioned entities first; the specification and
                ' frame branches below replace it with SP_VERSION or FR_VERSION.
                If TypeOf lEntity Is IConfigurationalEntityWithVersioning Then
                    Dim t = CType(lEntity, IConfigurationalEntityWithVersioning)

                    lRes.Version = t.VERSION
                End If

                If lWpContent.OBJECT_TYPE = GetType(RndvSp).Name Then
                    Dim lSpRoot = CType(lEntity, RndvSp)

                    lRes.Version = lSpRoot.SP_VERSION

                    SetSpPpKeys(lRes, lSpRoot)
                End If

                If lWpContent.OBJECT_TYPE = GetType(RndvFr).Name Then
                    Dim lFrRoot = CType(lEntity, RndvFr)

                    lRes.Version = lFrRoot.FR_VERSION

                    SetSpPpKeys(lRes, lFrRoot)
                End If

                If lWpContent.OBJECT_TYPE = GetType(RndvPp).Name Then
                    SetPpKeys(lEntity, lRes)
                End If

                ' Entities with a lifecycle get the description and SS_STYLE1 of their current
                ' status; when the status row is not found both stay unset.
                Dim lLifecycleInstance = TryCast(lEntity, IEntityWithLifecycle)

                If lLifecycleInstance IsNot Nothing Then
                    Dim lStatus As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lLifecycleInstance.SS)

                    If lStatus IsNot Nothing Then
                        lRes.StatusDescription = lStatus.DESCRIPTION
                        lRes.StatusColor = lStatus.SS_STYLE1
                    End If
                End If

                lResults.Add(lRes)
            End If
        Next

        Return lResults
    End Function

    ''' <summary>
    ''' Copies the five context keys and the context description. Each key description is Nothing
    ''' when the profile has no context, a single space when the context has no detail with that
    ''' key's SEQ, and the detail's DESCRIPTION otherwise; a context with details for SEQ 1 and 2
    ''' only gives two real labels and three single spaces.
    ''' </summary>
    Private Sub SetPpKeys(lInstance As IAssignableToWorkspace, lWorkspaceObject As WorkspaceObjectDTO)
        Dim lRndvPp = CType(lInstance, RndvPp)

        lWorkspaceObject.ContextKey1 = lRndvPp.CONTEXT_KEY1
        lWorkspaceObject.ContextKey2 = lRndvPp.CONTEXT_KEY2
        lWorkspaceObject.ContextKey3 = lRndvPp.CONTEXT_KEY3
        lWorkspaceObject.ContextKey4 = lRndvPp.CONTEXT_KEY4
        lWorkspaceObject.ContextKey5 = lRndvPp.CONTEXT_KEY5

        lWorkspaceObject.ContextDescription = lRndvPp.RndvContext?.DESCRIPTION
        lWorkspaceObject.ContextKey1Description = If(lRndvPp.RndvContext Is Nothing, Nothing,
                                                     If(lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 1) Is Nothing, " ",
                                                        lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 1).DESCRIPTION))
        lWorkspaceObject.ContextKey2Description = If(lRndvPp.RndvContext Is Nothing, Nothing,
                                                     If(lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 2) Is Nothing, " ",
                                                        lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 2).DESCRIPTION))
        lWorkspaceObject.ContextKey3Description = If(lRndvPp.RndvContext Is Nothing, Nothing,
                                                     If(lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 3) Is Nothing, " ",
                                                        lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 3).DESCRIPTION))
        lWorkspaceObject.ContextKey4Description = If(lRndvPp.RndvContext Is Nothing, Nothing,
                                                     If(lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 4) Is Nothing, " ",
                                                        lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 4).DESCRIPTION))
        lWorkspaceObject.ContextKey5Description = If(lRndvPp.RndvContext Is Nothing, Nothing,
                                                     If(lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 5) Is Nothing, " ",
                                                        lRndvPp.RndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 5).DESCRIPTION))
    End Sub

    Private Sub SetSpPpKeys(lWorkspaceObject As WorkspaceObjectDTO, aRndvSp As RndvSp)
        ' Context data is filled only when the specification has a context record with a CONTEXT
        ' other than 0; otherwise all key fields of the DTO stay unset.
        Dim lRndvSpContext As RndvSpContext = aRndvSp.RndvSpContext

        If lRndvSpContext IsNot Nothing AndAlso lRndvSpContext.CONTEXT <> 0 Then
            ' The context entity is looked up by the CONTEXT value of the specification's context
            ' record, while the keys themselves come from SP_KEY1 to SP_KEY5.
            Dim lRndvContext As RndvContext = Session.Context.RndvContext.FindFast(Session.Context, lRndvSpContext.CONTEXT)

            lWorkspaceObject.ContextKey1 = lRndvSpContext.SP_KEY1
            lWorkspaceObject.ContextKey2 = lRndvSpContext.SP_KEY2
            lWorkspaceObject.ContextKey3 = lRndvSpContext.SP_KEY3
            lWorkspaceObject.ContextKey4 = lRndvSpContext.SP_KEY4
            lWorkspaceObject.ContextKey5 = lRndvSpContext.SP_KEY5

            lWorkspaceObject.ContextDescription = lRndvContext?.DESCRIPTION
            ' Same rule as for parameter profiles: Nothing when the details collection is Nothing,
            ' a single space when no detail has the key's SEQ, the detail's DESCRIPTION otherwise.
            lWorkspaceObject.ContextKey1Description = If(lRndvContext.RndvContextDetails Is Nothing, Nothing,
                                                         If(lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 1) Is Nothing, " ",
                                                            lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 1).DESCRIPTION))
            lWorkspaceObject.ContextKey2Description = If(lRndvContext.RndvContextDetails Is Nothing, Nothing,
                                                         If(lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 2) Is Nothing, " ",
                                                            lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 2).DESCRIPTION))
            lWorkspaceObject.ContextKey3Description = If(lRndvContext.RndvContextDetails Is Nothing, Nothing,
                                                         If(lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 3) Is Nothing, " ",
                                                            lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 3).DESCRIPTION))
            lWorkspaceObject.ContextKey4Description = If(lRndvContext.RndvContextDetails Is Nothing, Nothing,
                                                         If(lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 4) Is Nothing, " ",
                                                            lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 4).DESCRIPTION))
            lWorkspaceObject.ContextKey5Description = If(lRndvContext.RndvContextDetails Is Nothing, Nothing,
                                                         If(lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 5) Is Nothing, " ",
                                                            lRndvContext.RndvContextDetails.FirstOrDefault(Function(x) x.SEQ = 5).DESCRIPTION))
        End If
    End Sub

    Private Sub SetSpPpKeys(lWorkspaceObject As WorkspaceObjectDTO, aRndvFr As RndvFr)
        ' Frames expose only their context description; the key fields of the DTO are not filled
        ' for them.
        lWorkspaceObject.ContextDescription = aRndvFr.RndvContext?.DESCRIPTION
    End Sub

    ''' <summary>
    ''' Worksheets, layouts and tasks are reported as not openable; every other type name, including
    ''' unknown ones, gives True.
    ''' </summary>
    Private Shared Function GetCanBeOpenedProperty(aObjectType As String) As NullableBool
        If aObjectType = GetType(RndvWs).Name Then
            Return NullableBool.False
        ElseIf aObjectType = GetType(RndvLy).Name Then
            Return NullableBool.False
        ElseIf aObjectType = GetType(RndvTk).Name Then
            Return NullableBool.False
        End If

        Return NullableBool.True
    End Function

    ''' <summary>
    ''' Maps the stored Entity Framework type name of a content row to the DTO type name reported as
    ''' ObjectType. Comparison is exact and case-sensitive on the class name. A new assignable
    ''' entity type needs its own branch here, otherwise loading any workspace containing it throws
    ''' NotSupportedException.
    ''' </summary>
    Private Shared Function GetObjectType(aObjectType As String) As String
        If aObjectType = GetType(SampleSequenceRecord).Name Then
            Return GetType(SampleHeaderDTO).Name
        End If

        If aObjectType = GetType(RequestRecord).Name Then
            Return GetType(RequestHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvWs).Name Then
            Return GetType(WorksheetHeaderDTO).Name
        End If

        If aObjectType = GetType(SampleTypeRecord).Name Then
            Return GetType(SampleTypeFullDTO).Name
        End If

        If aObjectType = GetType(RequestTemplateRecord).Name Then
            Return GetType(RequestTemplateFullDTO).Name
        End If

        If aObjectType = GetType(RndvPp).Name Then
            Return GetType(ParameterProfileFullDTO).Name
        End If

        If aObjectType = GetType(RndvPr).Name Then
            Return GetType(ParameterDefinitionFullDTO).Name
        End If

        If aObjectType = GetType(RndvMt).Name Then
            Return GetType(MethodDefinitionFullDTO).Name
        End If

        If aObjectType = GetType(RndvAu).Name Then
            Return GetType(AttributeDTO).Name
        End If

        If aObjectType = GetType(RndvIp).Name Then
            Return GetType(InfoProfileFullDTO).Name
        End If

        If aObjectType = GetType(RndvLy).Name Then
            Return GetType(LayoutDetailDTO).Name
        End If

        If aObjectType = GetType(RndvTk).Name Then
            Return GetType(TaskDefinitionHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvIe).Name Then
            Return GetType(InfoFieldFullDTO).Name
        End If

        If aObjectType = GetType(RndvCy).Name Then
            Return GetType(ChartTypeFullDTO).Name
        End If

        If aObjectType = GetType(RndvEt).Name Then
            Return GetType(EventTemplateFullDTO).Name
        End If

        If aObjectType = GetType(RndvSp).Name Then
            Return GetType(SpecificationHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvSpIc).Name Then
            Return GetType(SpecificationInfoCardHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvScIc).Name Then
            Return GetType(SampleInfoCardHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvRqIc).Name Then
            Return GetType(RequestInfoCardHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvFr).Name Then
            Return GetType(FrameFullDTO).Name
        End If

        If aObjectType = GetType(RndvWt).Name Then
            Return GetType(WorksheetTypeFullDTO).Name
        End If

        If aObjectType = GetType(RndvPlt).Name Then
            Return GetType(PlateTypeFullDTO).Name
        End If

        If aObjectType = GetType(RndvLoType).Name Then
            Return GetType(LocationTypeDTO).Name
        End If

        If aObjectType = GetType(RndvLo).Name Then
            Return GetType(LocationHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvSs).Name Then
            Return GetType(StatusDTO).Name
        End If

        If aObjectType = GetType(RndvAl).Name Then
            Return GetType(AllergenDTO).Name
        End If

        If aObjectType = GetType(RndvFn).Name Then
            Return GetType(ComponentFunctionDTO).Name
        End If

        If aObjectType = GetType(RndvGr).Name Then
            Return GetType(ComponentGroupDTO).Name
        End If

        If aObjectType = GetType(RndvReg).Name Then
            Return GetType(RegulationDTO).Name
        End If

        If aObjectType = GetType(RndvSyn).Name Then
            Return GetType(SynonymHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvComp).Name Then
            Return GetType(ComponentHeaderDTO).Name
        End If

        If aObjectType = GetType(RndvScht).Name Then
            Return GetType(SchedulerTemplateFullDTO).Name
        End If

        If aObjectType = GetType(RndvLcType).Name Then
            Return GetType(LifeCycleTypeDTO).Name
        End If

        If aObjectType = GetType(RndvStype).Name Then
            Return GetType(SpecificationTypeDTO).Name
        End If

        If aObjectType = GetType(RndvEqTp).Name Then
            Return GetType(EquipmentTypeFullDTO).Name
        End If

        If aObjectType = GetType(RndvEq).Name Then
            Return GetType(EquipmentFullDTO).Name
        End If

        If aObjectType = GetType(RndvCm).Name Then
            Return GetType(CompetenceFullDTO).Name
        End If

        If aObjectType = GetType(RndvLc).Name Then
            Return GetType(LifeCycleDTO).Name
        End If

        ' Reached only when no branch above matched; the message carries the unmapped type name.
        Throw New NotSupportedException(String.Format("Type '{0}' is not supported!", aObjectType))
    End Function

#Region "Custom filtering functionality for workspaces"

    ''' <summary>
    ''' Delegates to the custom function registered under the description of
    ''' CustomFunctionType.WorkspacesForFiltering, resolved as IWorkspaceFiltering, and returns the
    ''' list it provides.
    ''' </summary>
    Public Function GetAvailableWorkspaceDropdownElements() As List(Of WorkspaceDropdownObjectDTO) Implements IWorkspaces.GetAvailableWorkspaceDropdownElements
        ' The enum's description text is the key by which the custom function is looked up.
        Dim lCustomTypeName As String = CustomFunctionType.WorkspacesForFiltering.GetDescription()

        Return CustomFunctionResolver.GetCustomFunction(Of IWorkspaceFiltering)(lCustomTypeName).GetAvailableWorkspaces()
    End Function

#End Region
End Class
End Namespace
