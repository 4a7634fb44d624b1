' Manages scheduler records: it creates a scheduler from the active version of a scheduler type,
' loads one with its attributes and access rights, and applies edits. It also lists event
' templates, task keys and scheduler groups. Helper objects are built on first use and share this
' object's session. Creation runs Create, GetValidatedSchedulerType, CreateInternal,
' GetSchedulerRecord and then SetSchedulerDefaultValues before the entity is added to the context.
' Updates check authorization first, compare the new and old DTOs, and write the record only when
' they differ; attribute and access-right updates follow in that order.
Imports RnD.BusinessLayer.EF.Scheduler
Imports RnD.BusinessLayer.EF.Task
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Scheduler
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Session
Imports RnD.Common.Utilities
Imports RnD.Security
Imports RnD.BusinessLayer.EF.Header
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.Info
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Authorization
Imports KellermanSoftware.CompareNetObjects
Imports System.Transactions
Imports System.Globalization
Imports Ninject
Imports AutoMapper
Imports RnD.Common.DataAccess
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.SubstitutionSyntax

Namespace Scheduler
    Partial Public Class Scheduler
        Inherits BusinessObject
        Implements IScheduler


        ''' <summary>
        ''' One logger shared by every instance of this type.
        ''' </summary>
        Protected Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Scheduler))

        ''' <summary>
        ''' The session handed to the base is the one every lazily built helper below is constructed
        ''' with, so they all read and write through the same context.
        ''' </summary>
        Public Sub New(ByVal aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private mSchAssembler As SchedulerAssembler
        ''' <summary>
        ''' Built on first read and then reused for the life of this object.
        ''' </summary>
        Protected ReadOnly Property Assembler() As SchedulerAssembler
            Get
                If (mSchAssembler Is Nothing) Then
                    mSchAssembler = New SchedulerAssembler()
                End If
                Return mSchAssembler
            End Get
        End Property

        Private mSchedulerEventInfoCards As SchedulerEventInfoCards
        Protected ReadOnly Property EventInfoCards() As SchedulerEventInfoCards
            Get
                If Me.mSchedulerEventInfoCards Is Nothing Then
                    Me.mSchedulerEventInfoCards = New SchedulerEventInfoCards(Me.Session)
                End If
                Return Me.mSchedulerEventInfoCards
            End Get
        End Property

        ''' <summary>
        ''' Finds the scheduler's type, but only if that type is active, then the event-template
        ''' links for that exact type version, and returns only templates that are themselves
        ''' active. When the type is missing or inactive, the link list stays empty and an empty
        ''' result is returned.
        ''' </summary>
        Public Function GetAssignedEventTemplateHeaders(ByVal aSchedulerId As Decimal) As IEnumerable(Of EventTemplateHeaderDTO) Implements IScheduler.GetAssignedEventTemplateHeaders
            Dim result = New List(Of EventTemplateHeaderDTO)()
            Dim schedulerHeader = Session.Context.RndvSch.FirstOrDefault(Function(x) x.SCH = aSchedulerId)
            Dim schedulerType = Session.Context.RndvScht.FirstOrDefault(Function(x) x.SCHT = schedulerHeader.SCHT AndAlso x.ACTIVE = NullableBool.True)
            Dim stets = New List(Of RndvSchtEt)()
            If schedulerType IsNot Nothing Then
                ' Filtering on VERSION keeps links from other versions of the same type out of the
                ' result.
                stets = Session.Context.RndvSchtEt.Where(Function(x) x.SCHT = schedulerType.SCHT AndAlso x.VERSION = schedulerType.VERSION).ToList()

            End If

            For Each stet In stets
                ' One query per link; links whose template is missing or inactive are dropped
                ' silently rather than reported.
                Dim et = Session.Context.RndvEt.FirstOrDefault(Function(x) x.ET = stet.ET AndAlso x.ACTIVE = NullableBool.True)
                If et IsNot Nothing Then
                    result.Add(New EventTemplateHeaderDTO() With {.ID = et.ET, .ShortDescription = et.SHORT_DESC, .Description = et.DESCRIPTION})
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Resolves the scheduler type version through VersionValidator, reads that type row,
        ''' resolves the version of the task type it names in SCH_TK, and copies each task key for
        ''' that task type and version into a TaskKeyDTO.
        ''' </summary>
        Public Function GetSchedulerEventTaskKeys(ID As Decimal) As IEnumerable(Of TaskKeyDTO) Implements IScheduler.GetSchedulerEventTaskKeys
            Dim aResult = New List(Of TaskKeyDTO)()
            Dim schedulerHeader = Session.Context.RndvSch.FirstOrDefault(Function(x) x.SCH = ID)
            Dim activeSchedulerTypeVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvScht)(schedulerHeader.SCHT, Decimal.MinusOne, True).Version
            Dim schedulerType = Session.Context.RndvScht.FirstOrDefault(Function(x) x.SCHT = schedulerHeader.SCHT AndAlso x.VERSION = activeSchedulerTypeVersion)
            Dim taskType = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvTk)(schedulerType.SCH_TK, Decimal.MinusOne, True)
            Dim taskKeys = Me.TaskKeys.GetAllForConfigurational(schedulerType.SCH_TK, taskType.Version)
            For Each tsk In taskKeys
                aResult.Add(New TaskKeyDTO() With {.Task = tsk.Task, .ColumnID = tsk.ColumnID, .ColumnType = tsk.ColumnType, .DisplayTitle = tsk.DisplayTitle, .Version = tsk.Version, .Sequence = tsk.Sequence, .DisplayType = tsk.DisplayType, .Operator = tsk.Operator})
            Next

            Return aResult
        End Function
        Private mTimeZone As EF.Timezone.TimeZone
        Private ReadOnly Property TimeZone As EF.Timezone.TimeZone
            Get
                If Me.mTimeZone Is Nothing Then
                    Me.mTimeZone = New EF.Timezone.TimeZone(Me.Session)
                End If
                Return Me.mTimeZone
            End Get
        End Property

        Private mSchedulerAccessRights As SchedulerAccessRights
        Private ReadOnly Property AccessRights() As SchedulerAccessRights
            Get
                If Me.mSchedulerAccessRights Is Nothing Then
                    Me.mSchedulerAccessRights = New SchedulerAccessRights(Me.Session)
                End If
                Return Me.mSchedulerAccessRights
            End Get
        End Property

        Private mTaskKeys As EF.Task.TaskKeys
        Private ReadOnly Property TaskKeys As EF.Task.TaskKeys
            Get
                If mTaskKeys Is Nothing Then
                    mTaskKeys = New EF.Task.TaskKeys(Me.Session)
                End If
                Return mTaskKeys
            End Get
        End Property
        Private mSchedulerAttributes As SchedulerAttributes
        Private ReadOnly Property Attributes As SchedulerAttributes
            Get
                If mSchedulerAttributes Is Nothing Then
                    mSchedulerAttributes = New SchedulerAttributes(Me.Session)
                End If

                Return mSchedulerAttributes
            End Get
        End Property
        Public Function GetSchedulerGroups() As IEnumerable(Of SchedulerGroupDTO) Implements IScheduler.GetSchedulerGroups
            ' The projection runs inside the query, so only the group id and short description are
            ' read; ToList below materializes the ordered result.
            Dim lQueryable = Session.Context.RndvSchGroup.[Select](Function(x) New SchedulerGroupDTO With {.SchedulerGroup = x.SCH_GROUP, .ShortDescription = x.SHORT_DESC})
            Return lQueryable.OrderBy(Function(x) x.ShortDescription).ToList()
        End Function

        ''' <summary>
        ''' Authorization runs before the comparison, so an unauthorized caller gets a
        ''' BusinessException and nothing is written. The record is touched only when the comparer
        ''' reports at least one difference.
        ''' </summary>
        Public Sub UpdateSchedulerStandardProperties(ByVal aNewScheduler As SchedulerFullDTO, ByVal aOldScheduler As SchedulerFullDTO) Implements IScheduler.UpdateSchedulerStandardProperties
            Me.ValidateScheduler(aNewScheduler, aOldScheduler)

            Dim lComparisonResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(SchedulerFullDTO)).Compare(aNewScheduler, aOldScheduler)

            If lComparisonResult.Differences.Any Then
                Me.UpdateSchedulerRecord(aNewScheduler, lComparisonResult)
            End If
        End Sub

        ''' <summary>
        ''' GetHeader throws when the id is unknown, so a missing scheduler surfaces as a
        ''' BusinessException, not as Nothing. Attributes and access rights are read separately and
        ''' attached to the mapped DTO.
        ''' </summary>
        Public Function GetSchedulerLazy(ByVal aSchedulerId As Decimal) As SchedulerFullDTO Implements IScheduler.GetSchedulerLazy
            Dim lSchedulerDTO As SchedulerFullDTO = Mapper.Map(Of SchedulerHeaderDTO, SchedulerFullDTO)(Me.GetHeader(aSchedulerId))

            If lSchedulerDTO IsNot Nothing Then
                lSchedulerDTO.Attributes = Me.Attributes.GetHeaders(aSchedulerId)
                lSchedulerDTO.AccessRights = Me.AccessRights.GetHeaders(aSchedulerId)
            End If

            Return lSchedulerDTO
        End Function

        ''' <summary>
        ''' Only the presence of aSchedulerTypeVersion is checked; the record is built on the type's
        ''' active version. For example, asking for version 2 while version 3 is active yields a
        ''' scheduler on version 3. The new id comes from the sequence generator, not from the
        ''' caller.
        ''' </summary>
        Friend Function Create(ByVal aSchedulerTypeId As Decimal?, ByVal aSchedulerTypeVersion As Decimal?) As SchedulerFullDTO Implements IScheduler.Create
            Dim lSchedulerType As RndvScht = Me.GetValidatedSchedulerType(aSchedulerTypeId, aSchedulerTypeVersion)
            Log.InfoFormat("Creating scheduler with schedulerTypeId: {0}", aSchedulerTypeId)
            Dim lParams As New Stubs.InitializerStub With {.SchedulerId = SequenceGenerator.GetSequence(Of RndvSch), .Template = aSchedulerTypeId, .TemplateVersion = lSchedulerType.VERSION}

            Return Me.CreateInternal(lParams)
        End Function

        ''' <summary>
        ''' Raises a translated "SchedulerNotFound" BusinessException for an unknown id. Otherwise
        ''' it maps the entity, adds group details and finally loads user names into the DTO.
        ''' </summary>
        Friend Function GetHeader(ByVal aSchedulerId As Decimal?) As SchedulerHeaderDTO Implements IScheduler.GetHeader
            Dim lSchedulerHeader As RndvSch = Me.Session.Context.RndvSch.FindFast(Me.Session.Context, aSchedulerId)

            If lSchedulerHeader Is Nothing Then
                Throw New BusinessException(Me.GetTranslatedException("SchedulerNotFound"))
            End If

            Dim lHeader As New SchedulerHeaderDTO()
            CustomMapper.Map(lSchedulerHeader, lHeader)
            Dim lSchedulerGroup As Decimal? = lSchedulerHeader.SCH_GROUP

            ' Group id and description are copied only when the key has a value and the related
            ' group row is loaded; otherwise they stay as CustomMapper left them.
            If lSchedulerGroup.HasValue AndAlso lSchedulerHeader.RndvSchGroup IsNot Nothing Then
                lHeader.SchedulerGroup = lSchedulerHeader.SCH_GROUP
                lHeader.SchedulerGroupDescription = lSchedulerHeader.RndvSchGroup.SHORT_DESC
            End If

            Dim lUserNameLoader As New UserNameLoader(Me.Session)

            lUserNameLoader.Load(lHeader)

            Return lHeader
        End Function

        ''' <summary>
        ''' Standard properties go first because that step holds the authorization check; if it
        ''' throws, attributes and access rights are never updated.
        ''' </summary>
        Public Sub UpdateScheduler(ByVal aNewScheduler As SchedulerFullDTO, ByVal aOldScheduler As SchedulerFullDTO) Implements IScheduler.UpdateScheduler
            Me.UpdateSchedulerStandardProperties(aNewScheduler, aOldScheduler)
            Me.Attributes.UpdateAttributes(aNewScheduler, aOldScheduler)
            Me.AccessRights.UpdateAccessRights(aNewScheduler, aOldScheduler)
        End Sub


        ''' <summary>
        ''' Refuses an id that already exists, then builds the entity and links it to its type. The
        ''' WHAT marker is set and the entity is added to the context. The returned DTO is mapped
        ''' from that entity. The creator is given Write access, default access rights are attached,
        ''' and attributes come from the scheduler type.
        ''' </summary>
        Private Function CreateInternal(ByVal aParams As Stubs.InitializerStub) As SchedulerFullDTO
            Dim lNewScheduler As New SchedulerFullDTO()
            Dim lSchedulerType As RndvScht = Me.Session.Context.RndvScht.FindFast(Me.Session.Context, aParams.Template, aParams.TemplateVersion)
            Dim lExistScheduler As RndvSch = Me.Session.Context.RndvSch.FindFast(Me.Session.Context, aParams.SchedulerId)

            If lExistScheduler IsNot Nothing Then
                ' The log line carries the raw id, while the thrown message uses the translated
                ' "SchedulerExists" text.
                Dim lErrorMessage As String = String.Format("Scheduler with ID '{0}' already exists in the database!", aParams.SchedulerId)
                Log.ErrorFormat(lErrorMessage)
                Throw New BusinessException(String.Format(Me.GetTranslatedException("SchedulerExists"), aParams.ShortDescription))
            End If

            lExistScheduler = Me.GetSchedulerRecord(aParams, lSchedulerType)
            ' The type navigation is set before InsertEvent and AddFast so both see the linked
            ' type.
            lExistScheduler.RndvScht = lSchedulerType
            ' The scheduler type version travels with the creation event as the SCHT_VERSION key.
            Me.InsertEvent(lExistScheduler, EventType.SchedulerCreated, New CustomKeyValuePair(Of String, Object)("SCHT_VERSION", lExistScheduler.SCHT_VERSION))
            lExistScheduler.WHAT = What.SchedulerCreated.GetDescription()
            Me.Session.Context.RndvSch.AddFast(Me.Session.Context, lExistScheduler)
            CustomMapper.Map(lExistScheduler, lNewScheduler)
            lNewScheduler.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
            lNewScheduler.AccessRights = AccessRights.GetDefaultAccessRights().ToList()
            lNewScheduler.Attributes = Me.Attributes.AddAttributes(lExistScheduler, lSchedulerType)
            Return lNewScheduler
        End Function


        ''' <summary>
        ''' Copies descriptions, type, type version and life cycle from the scheduler type, stamps
        ''' creator and creation time (client time zone), and attaches the life-cycle row only when
        ''' an active one exists. Defaults are applied last.
        ''' </summary>
        Private Function GetSchedulerRecord(ByVal aParams As Stubs.InitializerStub, ByVal aSchedulerType As RndvScht) As RndvSch
            Dim lScheduler As New RndvSch()
            Dim lCurrentTime As DateTimeOffset = TimeZone.ClientTimeZoneNow
            lScheduler.SCH = aParams.SchedulerId
            lScheduler.SHORT_DESC = aSchedulerType.SHORT_DESC
            lScheduler.SCHT = aSchedulerType.SCHT
            lScheduler.SCHT_VERSION = aSchedulerType.VERSION
            lScheduler.DESCRIPTION = aSchedulerType.DESCRIPTION
            lScheduler.LC = aSchedulerType.SCH_LC
            lScheduler.CREATED_BY = New Decimal?(Me.Session.User.UserId)
            lScheduler.CREATION_DATE = New DateTimeOffset?(lCurrentTime)
            ' SingleOrDefault throws if more than one active life-cycle row has this LC.
            Dim lLc As RndvLc = Me.Session.Context.RndvLc.Where(Function(lLc1 As RndvLc) lLc1.LC = aSchedulerType.SCH_LC AndAlso lLc1.ACTIVE = NullableBool.True).SingleOrDefault()

            If lLc IsNot Nothing Then
                lScheduler.RndvLc = lLc
            End If

            Me.SetSchedulerDefaultValues(lScheduler)
            Return lScheduler
        End Function

        ''' <summary>
        ''' Fills values from the cached scheduler object settings. LC falls back to DEF_LC only
        ''' when the type gave none, while LOG_HS is always overwritten. New schedulers start
        ''' inactive and modifiable.
        ''' </summary>
        Private Sub SetSchedulerDefaultValues(ByVal aScheduler As RndvSch)
            Dim lSchedulerSettings As RndvObjects = Me.Session.Cache.GetRndvObjects(ObjectType.Scheduler, Me.Session.Context)
            Dim lLc = aScheduler.LC

            If Not lLc.HasValue Then
                aScheduler.LC = lSchedulerSettings.DEF_LC
            End If
            aScheduler.LOG_HS = lSchedulerSettings.LOG_HS
            ' This must follow the LC fallback, because the version is looked up for the final LC
            ' value.
            Dim lLcVersion = Me.Session.Cache.GetCurrentLifeCycleVersion(aScheduler.LC, Me.Session.Context)

            aScheduler.LC_VERSION = lLcVersion
            aScheduler.ACTIVE = NullableBool.False
            aScheduler.SS = New Decimal?(New Decimal(1000000))
            aScheduler.ALLOW_MODIFY = AllowModify.Yes
        End Sub

        ''' <summary>
        ''' Both id and version must be present or a translated BusinessException is thrown. The
        ''' version's value is then ignored in favour of the active version from VersionValidator.
        ''' </summary>
        Private Function GetValidatedSchedulerType(ByVal aSchedulerTypeId As Decimal?, ByVal aSchedulerTypeVersion As Decimal?) As RndvScht
            If Not aSchedulerTypeId.HasValue OrElse Not aSchedulerTypeVersion.HasValue Then
                Throw New BusinessException(Me.GetTranslatedException("SchedulerTypeRequiredInfo"))
            End If
            Dim lSchedulerTypeActiveVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvScht)(aSchedulerTypeId.Value, Decimal.MinusOne)
            Return Me.Session.Context.RndvScht.FindFast(Me.Session.Context, aSchedulerTypeId, lSchedulerTypeActiveVersion)
        End Function

        ''' <summary>
        ''' Copies the fields the authorizer needs from the new DTO into a stub; a failed check
        ''' throws a BusinessException carrying the authorizer's own message.
        ''' </summary>
        Private Sub ValidateScheduler(ByVal aNewScheduler As SchedulerFullDTO, ByVal aOldScheduler As SchedulerFullDTO)
            Dim lScheduler = New Stubs.SchedulerStub() With {
                    .ID = aNewScheduler.ID,
                    .SchedulerTemplate = aNewScheduler.SchedulerTemplate,
                    .SchedulerTemplateVersion = aNewScheduler.SchedulerTemplateVersion,
                    .AllowModify = aNewScheduler.AllowModify,
                    .LifeCycle = aNewScheduler.LifeCycle,
                    .LifeCycleVersion = aNewScheduler.LifeCycleVersion,
                    .Status = aNewScheduler.Status
                }


            Dim lResult As ObjectAuthorization = Me.Session.Authorizer.GetSchedulerAuthorization(lScheduler)

            If Not lResult.IsAuthorized Then
                Throw New BusinessException(lResult.AuthorizationResultMessage)
            End If
        End Sub

        ''' <summary>
        ''' Reads the current entity, maps it to a fresh header DTO, and overlays only the
        ''' properties the comparison found changed. It then resolves or creates the group and maps
        ''' everything back onto the entity. Finally it records the update event and pushes the
        ''' values into the context entry. ID.Value throws InvalidOperationException if the DTO has
        ''' no id.
        ''' </summary>
        Private Sub UpdateSchedulerRecord(ByVal aSchedulerHeaderDTO As SchedulerHeaderDTO, ByVal aComparisonResult As ComparisonResult)
            Dim lScheduler As RndvSch = Me.Session.Context.RndvSch.FindFast(Me.Session.Context, aSchedulerHeaderDTO.ID.Value)

            If lScheduler Is Nothing Then
                Throw New ArgumentException(String.Format(Me.GetTranslatedException("SchedulerDescNotFound"), aSchedulerHeaderDTO.ShortDescription))
            End If

            Dim lScheduerEntityClone As SchedulerHeaderDTO = New SchedulerHeaderDTO()
            CustomMapper.Map(lScheduler, lScheduerEntityClone)
            ' Applying only the differences means fields the caller left unchanged keep the
            ' database value, even if the old DTO was stale.
            aComparisonResult.SetObjectDifferenceOnly(lScheduerEntityClone)
            ' A group typed as new text without an id is turned into a real group id here, before
            ' mapping back to the entity.
            lScheduerEntityClone.SchedulerGroup = Me.UpdateSchedulerGroup(lScheduerEntityClone.SchedulerGroup, lScheduerEntityClone.SchedulerGroupDescription)
            CustomMapper.Map(lScheduerEntityClone, lScheduler)
            lScheduler.WHAT = What.SchedulerAttributeUpdated.GetDescription()
            Me.InsertEvent(lScheduler, EventType.SchedulerUpdated, New CustomKeyValuePair(Of String, Object)("SHORT_DESC", lScheduler.SHORT_DESC))
            ' Setting current values from the entity itself marks its changed properties on the
            ' tracked entry.
            Me.Session.Context.Entry(lScheduler).CurrentValues.SetValues(lScheduler)
        End Sub

        ''' <summary>
        ''' Returns aId unchanged when it has a value, ignoring the description, and returns Nothing
        ''' when both are empty.
        ''' </summary>
        Private Function UpdateSchedulerGroup(ByVal aId As Decimal?, ByVal aDescription As String) As Decimal?
            Dim lShortDescription As String = aDescription
            Dim lSchedulerGroup As Decimal? = aId

            ' A new group is created only when there is no id but there is a description.
            ' Uniqueness is case-insensitive: with "NIGHT" stored, a description of "Night"
            ' throws.
            If Not aId.HasValue And Not String.IsNullOrEmpty(lShortDescription) Then
                Dim lExistsDescription As RndvSchGroup = Me.Session.Context.RndvSchGroup.FirstOrDefault(Function(x) x.SHORT_DESC.ToUpper().Equals(lShortDescription.ToUpper()))

                If lExistsDescription IsNot Nothing Then
                    Throw New BusinessException("Scheduler Group description must be unique")
                End If

                ' The next id comes from the RndprGetSeqNextValue procedure, keyed by the entity
                ' type name, through an output parameter.
                Dim lSequence As New Data.Entity.Core.Objects.ObjectParameter("anSeq", GetType(Decimal))
                Dim lCurrentItemName As String = GetType(RndvSchGroup).Name
                Me.Session.Context.RndprGetSeqNextValue(lCurrentItemName, lSequence)
                lSchedulerGroup = Convert.ToDecimal(lSequence.Value, CultureInfo.InvariantCulture)
                Me.Session.Context.RndvSchGroup.AddFast(Me.Session.Context, New RndvSchGroup() With {.SCH_GROUP = lSchedulerGroup.Value, .SHORT_DESC = lShortDescription})
            End If

            Return lSchedulerGroup
        End Function


    End Class

End Namespace
