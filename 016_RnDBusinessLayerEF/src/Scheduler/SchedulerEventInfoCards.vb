' Manages the info cards attached to scheduler events, filling in the hooks that InfoCardBase
' calls when it initializes, adds, updates and reads cards. For initialization, InitializeDetails
' goes through InitSchedulerEventInfoDetails, which finds the event template and its active info
' profile. GetInfoCardStubs then turns that profile into one stub, and the inherited
' InitInfoDetails expands it. For saving, AddEntity and UpdateEntity write RndvSchEvIc rows into
' the session context and record events, while GetNewlyAddedInstances picks out rows still pending
' insertion. The access rights, assembler, time zone and info field helpers are each created once
' on first use and share this instance's Session.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.[Scheduler]
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.UseCases.Messages

Namespace Scheduler
    Partial Public Class SchedulerEventInfoCards
        Inherits InfoCardBase
        Implements ISchedulerEventInfoCards

        ''' <summary>
        ''' The session goes to the base class, and every lazily created helper below is built from
        ''' that same Session.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private _mSchEvIcAccessRights As SchedulerEventInfoCardAccessRights
        Protected ReadOnly Property AccessRights As SchedulerEventInfoCardAccessRights
            Get
                ' Created on first read and reused afterwards, so every access-rights lookup in
                ' this instance shares one object.
                If _mSchEvIcAccessRights Is Nothing Then _mSchEvIcAccessRights = New SchedulerEventInfoCardAccessRights(Session)
                Return _mSchEvIcAccessRights
            End Get
        End Property

        Private _mInfoCardAssembler As SchedulerEventInfoCardAssembler
        Public ReadOnly Property InfoCardAssembler As SchedulerEventInfoCardAssembler
            Get
                ' The assembler takes no session, so one instance serves both mapping to DTOs and
                ' the query projections.
                If _mInfoCardAssembler Is Nothing Then _mInfoCardAssembler = New SchedulerEventInfoCardAssembler()
                Return _mInfoCardAssembler
            End Get
        End Property


        Private _mTimeZone As Global.RnD.BusinessLayer.EF.Timezone.TimeZone
        Private ReadOnly Property TimeZone As Global.RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                ' Used only to supply the client's current time when an initializer carries no
                ' reference date.
                If _mTimeZone Is Nothing Then _mTimeZone = New Global.RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                Return _mTimeZone
            End Get
        End Property

        Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
            Get
                ' The base class reads the info fields through this property, which hands back the
                ' lazily created scheduler event info field object.
                Return EventInfoField
            End Get
        End Property

        Private _mEventInfoField As SchedulerEventInfoField
        Private ReadOnly Property EventInfoField As SchedulerEventInfoField
            Get
                If (_mEventInfoField Is Nothing) Then
                    _mEventInfoField = New SchedulerEventInfoField(Session)
                End If
                Return _mEventInfoField
            End Get
        End Property

        Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As InfoCardStub) As IEnumerable(Of Decimal)
            ' No node number screens yet
            Return New List(Of Decimal)()
        End Function

        ''' <summary>
        ''' Left empty, so assigning a new node number changes nothing else.
        ''' </summary>
        Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber, lNewNodeNr As Decimal)
        End Sub

        Protected Overrides Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO)
            ' Only the WorkingCalender display type triggers the lookup, and then all four
            ' nullable keys must have values, because reading .Value on an empty one throws.
            If aInfoField.DisplayType = Global.RnD.Common.Enums.DisplayType.WorkingCalender Then
                Session.Context.RndvSchEvIi.FindFast(Session.Context, aInfoField.ParentId.Value, aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value, aInfoField.InfoFieldNodeNumber.Value)
            End If
        End Sub

        ''' <summary>
        ''' Returns a pair for each stub whose row is pending insertion. A stub with node number 0
        ''' gets a fresh entity. Any other stub is looked up by parent, ID and node and kept only if
        ''' the context tracks it as Added. For example, a stub with node 2 that AddEntity added in
        ''' this session is returned, while one whose row is already stored (Unchanged) is skipped.
        ''' </summary>
        Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of InfoCardStub)) As List(Of SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))
            Dim lResult As New List(Of SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))
            For Each lStub In aStubs
                ' only take newly added objects, so take the existing stubs with nodenumber=0
                If lStub.NodeNumber = 0D Then
                    lResult.Add(New SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber) With {
                        .Stub = lStub,
                        .Entity = New RndvWsIc()
                    })
                Else
                    ' DbSet.Find checks entities the context already tracks before querying the
                    ' database, so rows added but not yet saved are found.
                    Dim lExistingEntity As RndvSchEvIc = Session.Context.RndvSchEvIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)
                    If lExistingEntity IsNot Nothing AndAlso Session.Context.Entry(lExistingEntity).State = EntityState.Added Then
                        lResult.Add(New SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber) With {
                            .Stub = lStub,
                            .Entity = lExistingEntity
                        })
                    End If
                End If
            Next
            Return lResult
        End Function


        Protected Overrides Function GetAuthorization(aStubToAuthorize As InfoCardStub, Optional aGetFromParent As Boolean = False) As ObjectAuthorization
            ' Both arguments are passed unchanged to the session authorizer.
            Return Session.Authorizer.GetSchedulerEventInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
        End Function

        ''' <summary>
        ''' The row is matched on event, info card and node number. Only the display-related fields
        ''' are copied from the stub, so keys, lifecycle and IP_VERSION keep their stored values.
        ''' ALLOW_MODIFY is forced to Yes whatever the stub says.
        ''' </summary>
        Protected Overrides Function UpdateEntity(aStubToUpdate As InfoCardStub) As InfoCardFullDTO
            Dim lFoundEntity = Session.Context.RndvSchEvIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID, aStubToUpdate.NodeNumber) 'als in unit dan ook hier de NODENR meegeven

            If lFoundEntity Is Nothing Then
                ' Thrown when no row matches the key, so the caller gets a refresh error instead
                ' of a null dereference.
                Throw New BusinessException(BusinessError.Refresh)
            End If

            lFoundEntity.DESCRIPTION = aStubToUpdate.Description
            lFoundEntity.DSP_TITLE = aStubToUpdate.DisplayTitle
            lFoundEntity.WINSIZE_X = aStubToUpdate.WinSizeX
            lFoundEntity.WINSIZE_Y = aStubToUpdate.WinSizeY
            lFoundEntity.IS_PROTECTED = aStubToUpdate.IsProtected
            lFoundEntity.LOG_HS = aStubToUpdate.LogHistory
            lFoundEntity.IMG_LINK = aStubToUpdate.ImageLink
            lFoundEntity.ALLOW_MODIFY = Global.RnD.Common.Enums.AllowModify.Yes
            lFoundEntity.WHAT = What.AdapterChanged.GetDescription

            ' The mapping comes after the field copy, so the returned DTO shows the new values.
            Dim lResult = InfoCardAssembler.MapToFull(lFoundEntity)

            ' Access rights are read for the row's own EV, IC and ICNODE key.
            lResult.AccessRights = AccessRights.GetHeaders(lFoundEntity.EV, lFoundEntity.IC, lFoundEntity.ICNODE)
            ' The update event carries the row's IP_VERSION as an extra key-value pair.
            InsertEvent(lFoundEntity, EventType.InfoCardUpdated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lFoundEntity.IP_VERSION))
            Return lResult
        End Function

        ''' <summary>
        ''' Builds a new row keyed by SCH from ParentParentId, EV from ParentId, IC from ID and
        ''' ICNODE from NodeNumber. The row is only added to the context here and is not saved.
        ''' </summary>
        Protected Overrides Function AddEntity(aStubToAdd As InfoCardStub) As InfoCardFullDTO
            Dim lEntity = New RndvSchEvIc()

            lEntity.SCH = aStubToAdd.ParentParentId
            lEntity.IC_SHORT_DESC = aStubToAdd.ShortDescription
            lEntity.EV = aStubToAdd.ParentId
            lEntity.IC = aStubToAdd.ID
            lEntity.ICNODE = aStubToAdd.NodeNumber
            lEntity.IP_VERSION = aStubToAdd.InfoProfileVersion
            lEntity.DESCRIPTION = aStubToAdd.Description
            lEntity.IC_SHORT_DESC = aStubToAdd.ShortDescription
            lEntity.WINSIZE_X = aStubToAdd.WinSizeX
            lEntity.WINSIZE_Y = aStubToAdd.WinSizeY
            lEntity.IS_PROTECTED = aStubToAdd.IsProtected
            lEntity.LOG_HS = aStubToAdd.LogHistory
            lEntity.SS = 1000000
            lEntity.ALLOW_MODIFY = 3
            lEntity.ACTIVE = 0
            lEntity.LC = aStubToAdd.Lifecycle
            lEntity.LC_VERSION = aStubToAdd.LifeCycleVersion
            lEntity.IMG_LINK = aStubToAdd.ImageLink
            lEntity.WHAT = What.AutoCreIc828.GetDescription
            lEntity.DSP_TITLE = aStubToAdd.DisplayTitle
            lEntity.FREQ_TP = aStubToAdd.FrequencyType

            ' Adding puts the entity in the Added state, which is what GetNewlyAddedInstances
            ' looks for when a stub has a nonzero node number.
            Session.Context.RndvSchEvIc.Add(lEntity)
            InsertEvent(lEntity, EventType.SchedulerEventInfoCardCreated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lEntity.IP_VERSION))

            Dim lInfoCard = New InfoCardFullDTO()
            lInfoCard = InfoCardAssembler.MapToFull(lEntity)
            ' A new card gets Write access and default access rights instead of headers read from
            ' storage as in UpdateEntity.
            lInfoCard.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
            lInfoCard.AccessRights = AccessRights.GetDefaultAccessRights()
            Return lInfoCard
        End Function

        <UseCase(GetType(MInitializeEditTemplate), GetType(MInitializeNewEventTemplate), GetType(MInitializeEditEvent), Description:="Cfr. Sort Flow Diagram: add all Info Profiles assigned to EventType")>
        Friend Overrides Function InitializeDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of InfoCardStub)
            ' Passes no info profile list and always turns the frequency filter on.
            Return InitSchedulerEventInfoDetails(aInitializer, aModifyFlag, Nothing, True)
        End Function


        Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As InfoCardStub) As IEnumerable(Of AttributeDTO)
            ' A new empty list is returned every time, so no attributes are created for these
            ' cards.
            Return New List(Of AttributeDTO)
        End Function

        ''' <summary>
        ''' Records a single DeleteInfoCard event on the spec that lists each card's IC and ICNODE
        ''' under numbered keys. Two cards give IC-0, ICNODE-0, IC-1 and ICNODE-1. An empty list
        ''' records nothing. No rows are removed here.
        ''' </summary>
        Public Sub DeleteInfoCards(aSpec As RndvSp, aInfoCards As List(Of RndvSpIc))
            If aInfoCards.Any() Then
                Dim lCntr As Integer = 0
                Dim lNextNodeKey = "ICNODE-"
                Dim lNextIcKey As String = "IC-"
                Dim lEventInfo As New List(Of CustomKeyValuePair(Of String, Object))
                For Each lSpecIc In aInfoCards
                    lEventInfo.Add(New CustomKeyValuePair(Of String, Object)(lNextIcKey & lCntr.ToString, lSpecIc.IC))
                    lEventInfo.Add(New CustomKeyValuePair(Of String, Object)(lNextNodeKey & lCntr.ToString, lSpecIc.ICNODE))
                    lCntr += 1
                Next
                InsertEvent(aSpec, EventType.DeleteInfoCard, lEventInfo.ToArray)
            End If
        End Sub

        Public Overrides Function GetExistingInfoCards(aParams As RnD.BusinessLayer.EF.Stubs.InitializerStub) As System.Linq.IQueryable(Of RnD.BusinessLayer.Interfaces.Model.InfoCardFullDTO)
            ' Remains a deferred query that is filtered by event and projected through the
            ' assembler's expression, so it runs against the database only when enumerated.
            Return Session.Context.RndvSchEvIc.Where(Function(lIC) lIC.EV = aParams.EventId).Select(SchedulerEventInfoCardAssembler.RndvSchEvIc_FullDTO)
        End Function


        ''' <summary>
        ''' Uses the initializer's reference date when one is set and otherwise the client's current
        ''' time. The event template is found by id and version, then the template's active info
        ''' profile gives the single stub. InitInfoDetails expands that stub, filtering by frequency
        ''' when aFilterFrequency is True.
        ''' </summary>
        Friend Function InitSchedulerEventInfoDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aInfoProfiles As List(Of RndvFrIp), aFilterFrequency As Boolean) As List(Of InfoCardStub)
            'Implementing the visual basic initialize, mind the differences
            Dim lActualDate As DateTimeOffset = If(aInitializer.ReferenceDate.HasValue, aInitializer.ReferenceDate.Value, TimeZone.ClientTimeZoneNow)

            ' Both template id and version must match, so a different version of the same template
            ' is not picked up.
            Dim lEventTemplate = Session.Context.RndvEt.FirstOrDefault(Function(x) x.ET = aInitializer.EventTemplateId _
                AndAlso x.VERSION = aInitializer.EventTemplateVersion)

            ' Only an info profile marked active is considered for the template's EV_IP.
            Dim lInfoProfileEntity = Session.Context.RndvIp.FirstOrDefault(Function(X) X.IP = lEventTemplate.EV_IP AndAlso X.ACTIVE = NullableBool.True)

            Dim lInfoCardStubs As List(Of KeyValuePair(Of InfoCardStub, IEntity)) = GetInfoCardStubs(aInitializer, lInfoProfileEntity)

            ' ToList runs the expansion immediately, so the caller receives a finished list.
            Dim lInfoCardList As List(Of InfoCardStub) = InitInfoDetails(lInfoCardStubs,
                aFilterFrequency,
                lActualDate,
                ObjectType.SchedulerEventInfoField,
                aInitializer.EventId,
                aModifyFlag).ToList

            Return lInfoCardList
        End Function


        ''' <summary>
        ''' Always produces exactly one stub for the given profile, with frequency Once, value 0 and
        ''' sequence 1, and with the profile itself as the parent template. The stub is paired with
        ''' a new ObjectInfoProfileMockObject as its entity half.
        ''' </summary>
        Public Function GetInfoCardStubs(aInitializer As InitializerStub, aInfoProfile As RndvIp) As List(Of KeyValuePair(Of InfoCardStub, IEntity))
            Dim lResult = New List(Of KeyValuePair(Of InfoCardStub, IEntity))

            Dim lInfoCard = New InfoCardStub
            lInfoCard.ParentParentId = aInitializer.SchedulerId
            lInfoCard.ParentId = aInitializer.EventId
            lInfoCard.ID = aInfoProfile.IP
            lInfoCard.InfoProfileVersion = aInfoProfile.VERSION
            lInfoCard.FrequencyType = FrequencyType.Once
            lInfoCard.FrequencyUnit = Nothing
            lInfoCard.FrequencyValue = 0
            lInfoCard.Sequence = 1
            lInfoCard.ParentTemplate = aInfoProfile.IP
            lInfoCard.ParentTemplateVersion = aInfoProfile.VERSION
            lInfoCard.DisplayTitle = aInfoProfile.DSP_TITLE
            lInfoCard.IsProtected = aInfoProfile.IS_PROTECTED
            lInfoCard.ImageLink = aInfoProfile.IMG_LINK
            lResult.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lInfoCard, New ObjectInfoProfileMockObject()))

            Return lResult
        End Function

        Public Function GetAll(aEventId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements ISchedulerEventInfoCards.GetAll
            ' ToList runs the query here. Reading aEventId.Value throws when no event id is given.
            Dim lResult As List(Of InfoCardFullDTO) = Session.Context.RndvSchEvIc.Where(Function(lIC) lIC.EV = aEventId.Value).Select(SchedulerEventInfoCardAssembler.RndvSchEvIc_FullDTO).ToList

            ' Populate properties which are not mapped
            PopulateAdditionalProperties(lResult)

            ' Retrieve all infofields and for each 
            Dim lInfoField As New List(Of InfoFieldFullDTO)
            ' A single pass gathers every card's fields and gives cards without a class the
            ' default "EV".
            For Each lCard In lResult
                lInfoField.AddRange(lCard.InfoFields.ToList)
                If lCard.InfoCardClass Is Nothing Then
                    lCard.InfoCardClass = "EV"
                End If
            Next
            ' Value lists are filled in one call covering the fields of all cards.
            FillValueList(lInfoField)

            ' AsQueryable wraps the in-memory list, so further query operators run in memory and
            ' do not reach the database.
            Return lResult.AsQueryable
        End Function

    End Class
End Namespace
