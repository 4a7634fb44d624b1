' Handles info cards attached to a sample: RndvScIc rows in Session.Context, their RndvScIi info
' fields and their RndvScIcAu attributes. InfoCardBase drives the general flow, and the overrides
' here supply the sample-specific steps for finding, adding, updating, authorizing and deleting
' cards. New samples get their cards from the RndvStIp links of their ST version, and cards can be
' added by hand, copied to another sample, or read either in full (GetAll) or as headers that
' include unsaved additions (GetLazy). Helper objects for access rights, attributes, history, time
' zone and info fields are created on first use and reuse the one Session, so they all read and
' write the same context.
Option Explicit On
Option Strict On

Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    Public Class SampleInfoCards
        Inherits InfoCardBase
        Implements ISampleInfoCards

#Region "Private Variables"

        ''' <summary>
        ''' Each helper field stays Nothing until its property below first reads it; from then on
        ''' that one instance serves every call on this object.
        ''' </summary>
        Private mSampleInfoCardAccessRights As SampleInfoCardAccessRights
        Private mTimeZone As Timezone.TimeZone
        Private mSampleInfoCardAttributes As SampleInfoCardAttributes
        Private _mHistory As History.History
        Private mSampleInfoField As SampleInfoField
        Private mSampleSpreadSheetInfoField As SampleSpreadSheetInfoField
#End Region

#Region "Constructor"

        ''' <summary>
        ''' The session goes to the base class, and the lazy properties later pass it to every
        ''' helper they create.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            Call MyBase.New(aSession)
        End Sub

#End Region


#Region "Properties "

        Private ReadOnly Property AccessRights As SampleInfoCardAccessRights
            Get
                If mSampleInfoCardAccessRights Is Nothing Then
                    mSampleInfoCardAccessRights = New SampleInfoCardAccessRights(Session)
                End If
                Return mSampleInfoCardAccessRights
            End Get
        End Property

        Private ReadOnly Property TimeZone() As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        Private ReadOnly Property Attributes As SampleInfoCardAttributes
            Get
                If mSampleInfoCardAttributes Is Nothing Then
                    mSampleInfoCardAttributes = New SampleInfoCardAttributes(Session)
                End If
                Return mSampleInfoCardAttributes
            End Get
        End Property

        Private ReadOnly Property History() As History.History
            Get
                If _mHistory Is Nothing Then _mHistory = New History.History(Session)
                Return _mHistory
            End Get
        End Property

#End Region

#Region "Sample Info Card Functions"

        ''' <summary>
        ''' Intentionally empty: the base-class hook gets the stub and its new node number, but
        ''' sample info cards have nothing else to update here.
        ''' </summary>
        Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber, lNewNodeNr As Decimal)

        End Sub

        ''' <summary>
        ''' Picks the stubs whose card is new in this unit of work. Node number 0 means no row
        ''' exists yet, so the stub gets a fresh RndvScIc. Any other number is looked up by
        ''' (ParentId, ID, NodeNumber) and kept only if the context tracks it as Added. Example:
        ''' stubs with nodes 0, 2000000 (Added) and 3000000 (Unchanged) yield two pairs.
        ''' </summary>
        Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of InfoCardStub)) As List(Of StubEntityPair(Of IHasNodeNumber))
            Dim lResult As New List(Of StubEntityPair(Of IHasNodeNumber))

            For Each lStub In aStubs
                If lStub.NodeNumber = 0 Then
                    lResult.Add(
                    New StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = New RndvScIc()})
                Else
                    ' DbSet.Find checks entities already tracked by the context before it queries
                    ' the database, so rows added earlier in this unit of work are found.
                    Dim lMatch = Session.Context.RndvScIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)
                    If lMatch IsNot Nothing AndAlso Session.Context.Entry(lMatch).State = EntityState.Added Then
                        lResult.Add(
                        New StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = lMatch}
                    )
                    End If
                End If
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' Authorization is delegated entirely to the session's authorizer, and aGetFromParent is
        ''' passed through unchanged.
        ''' </summary>
        Protected Overrides Function GetAuthorization(aStubToAuthorize As InfoCardStub, Optional aGetFromParent As Boolean = False) As ObjectAuthorization
            Return Session.Authorizer.GetSampleInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
        End Function

        ''' <summary>
        ''' aContext is not used; sample cards are always seeded from the sample type through
        ''' InitSampleInfoDetails.
        ''' </summary>
        Friend Overrides Function InitializeDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of InfoCardStub)
            Return InitSampleInfoDetails(aInitializer, aModifyFlag)
        End Function

        ''' <summary>
        ''' The info cards of a new sample: one per info profile of its sample type (RndvStIp of
        ''' aInitializer.Template at TemplateVersion, in their sequence), each taken when the link's
        ''' assignment frequency says it is due at the reference date.
        ''' </summary>
        Private Function InitSampleInfoDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag) As ICollection(Of InfoCardStub)
            ' Both nullable values are read with .Value, so an initializer without Template or
            ' TemplateVersion throws InvalidOperationException here.
            Dim lTemplate = aInitializer.Template.Value, lTemplateVersion = aInitializer.TemplateVersion.Value
            ' Ordering by SEQ makes the Sequence numbers assigned below follow the sample type's
            ' configured order.
            Dim lTypeProfiles = Session.Context.RndvStIp.Where(Function(x) x.ST = lTemplate AndAlso x.VERSION = lTemplateVersion).OrderBy(Function(x) x.SEQ).ToList()
            Dim lStubs As New List(Of KeyValuePair(Of InfoCardStub, IEntity))
            For Each lTypeProfile In lTypeProfiles
                ' A link with no IP_VERSION becomes -1, which matches no stored version, so the
                ' fallback below picks the highest VERSION.
                Dim lIp = lTypeProfile.IP, lIpVersion = If(lTypeProfile.IP_VERSION, -1D)
                ' A link to no fixed version (or a negative one) follows the profile's active version.
                Dim lProfile = If(Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lIp AndAlso x.VERSION = lIpVersion),
                                  Session.Context.RndvIp.Where(Function(x) x.IP = lIp).OrderByDescending(Function(x) x.VERSION).FirstOrDefault())
                ' A profile with no rows at all is skipped. Because Sequence counts only the stubs
                ' already kept, the sequence numbers stay gapless.
                If lProfile Is Nothing Then Continue For
                ' A one-element profile list is passed, and Single makes sure exactly one stub
                ' comes back; any other count throws.
                Dim lStub = GetInfoProfileStubs(aInitializer.SampleId, Nothing, aInitializer.ShortDescription, aInitializer.Context, New List(Of RndvIp) From {lProfile}).Single().Key
                ' The stub keeps the link's version, which may be -1, and not the VERSION of the
                ' resolved lProfile row.
                lStub.InfoProfileVersion = lIpVersion
                ' Zero-based position among the kept stubs. Example: three links where the second
                ' profile is missing give Sequence 0 and 1.
                lStub.Sequence = lStubs.Count
                lStub.ParentTemplate = lTemplate
                lStub.ParentTemplateVersion = lTemplateVersion
                ' The RndvStIp link row travels with the stub as its entity, so InitInfoDetails
                ' works with the link's settings and not only with the profile.
                lStubs.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lStub, lTypeProfile))
            Next
            ' Without a reference date the client time zone's current time is used, and due dates
            ' are judged against that moment.
            Return InitInfoDetails(lStubs, True, If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow()), ObjectType.Sample, aInitializer.SampleId, aModifyFlag).ToList()
        End Function

        ''' <summary>
        ''' Overwrites the editable header fields of an existing card. Key, IP_VERSION, lifecycle
        ''' and status are left as stored. It then returns a DTO with the stored access-right
        ''' headers and records an update event.
        ''' </summary>
        Protected Overrides Function UpdateEntity(aStubToUpdate As InfoCardStub) As InfoCardFullDTO
            Dim lDbIc = Session.Context.RndvScIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID, aStubToUpdate.NodeNumber)

            ' A card that cannot be found is reported as NotAuthorised, not as a missing row.
            If lDbIc Is Nothing Then Throw New BusinessException(BusinessError.NotAuthorised)

            lDbIc.DESCRIPTION = aStubToUpdate.Description
            lDbIc.IC_SHORT_DESC = aStubToUpdate.ShortDescription
            lDbIc.DSP_TITLE = aStubToUpdate.DisplayTitle
            lDbIc.WINSIZE_X = aStubToUpdate.WinSizeX
            lDbIc.WINSIZE_Y = aStubToUpdate.WinSizeY
            lDbIc.IS_PROTECTED = aStubToUpdate.IsProtected
            lDbIc.HIDDEN = aStubToUpdate.IsHidden
            lDbIc.MANUALLY_ADDED = aStubToUpdate.IsManuallyAdded
            lDbIc.IC_CLASS = aStubToUpdate.InfoCardClass
            lDbIc.IMG_LINK = aStubToUpdate.ImageLink
            lDbIc.LOG_HS = aStubToUpdate.LogHistory
            ' Updated rows are tagged with the InfoCard description; AddEntity and CopyInfoCards
            ' tag with the Sample description instead.
            lDbIc.WHAT = What.InfoCard.GetDescription()

            Dim lDto = New InfoCardFullDTO()
            CustomMapper.Map(lDbIc, lDto)
            ' Access rights are read with the stored row's SC, IC and ICNODE, not the stub's
            ' values.
            lDto.AccessRights = AccessRights.GetHeaders(lDbIc.SC, lDbIc.IC, lDbIc.ICNODE)

            ' The event carries IP_VERSION as an extra key/value pair.
            InsertEvent(lDbIc, EventType.SampleInfoCardUpdated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lDbIc.IP_VERSION))

            Return lDto
        End Function

        ''' <summary>
        ''' Builds a new card row entirely from the stub, with fixed starting values: no NEXT_II,
        ''' ALLOW_MODIFY No, ACTIVE False and status 1000000. The row is added to the context, a
        ''' creation event is recorded, and a DTO is returned.
        ''' </summary>
        Protected Overrides Function AddEntity(aStubToAdd As InfoCardStub) As InfoCardFullDTO
            Dim lDbIc As New RndvScIc()

            lDbIc.IC_SHORT_DESC = aStubToAdd.ShortDescription
            lDbIc.SC = aStubToAdd.ParentId
            lDbIc.IC = aStubToAdd.ID
            lDbIc.ICNODE = aStubToAdd.NodeNumber
            lDbIc.IP_VERSION = aStubToAdd.InfoProfileVersion
            lDbIc.DESCRIPTION = aStubToAdd.Description
            lDbIc.IC_SHORT_DESC = aStubToAdd.ShortDescription
            lDbIc.WINSIZE_X = aStubToAdd.WinSizeX
            lDbIc.WINSIZE_Y = aStubToAdd.WinSizeY
            lDbIc.IS_PROTECTED = aStubToAdd.IsProtected
            lDbIc.HIDDEN = aStubToAdd.IsHidden
            lDbIc.MANUALLY_ADDED = aStubToAdd.IsManuallyAdded
            lDbIc.NEXT_II = Nothing
            lDbIc.IC_CLASS = aStubToAdd.InfoCardClass
            lDbIc.LOG_HS = aStubToAdd.LogHistory
            ' New cards start at status 1000000, the same value CopyInfoCards gives to copied
            ' cards.
            lDbIc.SS = 1000000D
            lDbIc.ALLOW_MODIFY = AllowModify.No
            lDbIc.ACTIVE = NullableBool.False
            lDbIc.LC = aStubToAdd.Lifecycle
            lDbIc.LC_VERSION = aStubToAdd.LifeCycleVersion
            lDbIc.IMG_LINK = aStubToAdd.ImageLink
            lDbIc.WHAT = What.Sample.GetDescription()
            lDbIc.DSP_TITLE = aStubToAdd.DisplayTitle
            lDbIc.FREQ_TP = aStubToAdd.FrequencyType
            lDbIc.OverridableParentView = aStubToAdd.OverridableParentView


            ' AddFast only stages the row in the context; it reaches the database when the
            ' session's context is saved.
            Session.Context.RndvScIc.AddFast(Session.Context, lDbIc)
            InsertEvent(lDbIc, EventType.SampleInfoCardCreated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lDbIc.IP_VERSION))

            Dim ldto = New InfoCardFullDTO()
            CustomMapper.Map(lDbIc, ldto)
            ' The creator gets Write access and the default rights list, rather than rights
            ' queried from storage as UpdateEntity does.
            ldto.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
            ldto.AccessRights = AccessRights.GetDefaultAccessRights()

            Return ldto
        End Function

        Protected Overrides Function GetEntity(aStubToGet As InfoCardStub) As InfoCardFullDTO
            ' This base-class hook always fails for samples, with the translated
            ' InfoCardsAssignmentFailed message.
            Throw New BusinessException(GetTranslatedException("InfoCardsAssignmentFailed"))
        End Function

        Protected Overrides Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO) Implements ISampleInfoCards.TrySetSpreadSheet
            ' Only spreadsheet fields are touched. The five-part key is read with .Value, so
            ' ParentId, InfoCard, both node numbers and ID must all be set. If no row is found,
            ' SpreadSheet is left as it was.
            If aInfoField.DisplayType = DisplayType.SpreadSheet Then
                Dim lDbSpreadSheetInfoField = Session.Context.RndvScIi.FindFast(Session.Context, aInfoField.ParentId.Value, aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value, aInfoField.ID.Value, aInfoField.InfoFieldNodeNumber.Value)
                If lDbSpreadSheetInfoField IsNot Nothing Then
                    aInfoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lDbSpreadSheetInfoField)
                End If
            End If
        End Sub

        Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As InfoCardStub) As IEnumerable(Of AttributeDTO)
            ' Assumes the card row exists; its IC is then used as the RndvIp key together with the
            ' card's IP_VERSION.
            Dim lDbIc = Session.Context.RndvScIc.FindFast(Session.Context, aInfoCardStub.ParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
            Dim lDbIp = Session.Context.RndvIp.FindFast(Session.Context, lDbIc.IC, lDbIc.IP_VERSION)
            Dim lDbIpSt As RndvStIp = Nothing

            ' Do not try to find RndvStIp as Info Card may not have sequence if it was initialized during sample initialization
            ' that is because it will be modified by following job and also some additional sample info cards may be added.
            If aInfoCardStub.Sequence.HasValue Then
                ' The sample's ST and ST_VERSION, with the profile and sequence, identify the
                ' exact type link whose settings feed the attributes.
                Dim lDbSc = Session.Context.RndvSc.FindFast(Session.Context, lDbIc.SC)
                lDbIpSt = Session.Context.RndvStIp.FindFast(Session.Context, lDbSc.ST, lDbSc.ST_VERSION, lDbIp.IP, aInfoCardStub.Sequence.Value)
            End If

            ' lDbIpSt stays Nothing when the stub has no sequence, and the attributes are then
            ' built from the card and profile only.
            Return Attributes.PopulateAttributesFor(lDbIc, lDbIp, lDbIpSt, Nothing)
        End Function

        Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As InfoCardStub) As IEnumerable(Of Decimal)
            ' Returns every ICNODE of the sample across all its cards, not only those of this
            ' stub's IC, so node numbers are judged per sample.
            Return (From lIc In Session.Context.RndvScIcPk
                Where lIc.SC = aStub.ParentId
                Select lIc.ICNODE).ToList()
        End Function

        Protected Overrides Sub DeleteInfoCard(aInfoCardStub As InfoCardStub)
            Dim lParentId = aInfoCardStub.ParentId
            ' The card is looked up by its full key; a missing row throws the translated
            ' NoInfoCard message.
            Dim lDbInfoCard = Session.Context.RndvScIc.FindFast(Session.Context, lParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
            If lDbInfoCard Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoInfoCard"))
            End If

            ' The method removes nothing from the context itself; the deletion is expressed only
            ' by this event, which carries SC, IC and ICNODE.
            InsertEvent(lDbInfoCard, EventType.DeleteInfoCard, New CustomKeyValuePair(Of String, Object)("SC", lDbInfoCard.SC), New CustomKeyValuePair(Of String, Object)("IC", lDbInfoCard.IC), New CustomKeyValuePair(Of String, Object)("ICNODE", lDbInfoCard.ICNODE))
        End Sub

        ''' <summary>
        ''' Lists the profiles that follow this profile's last occurrence in the sample type.
        ''' Example: links SEQ 1 A, 2 B, 3 A, 4 C and a new card for A give the last A at SEQ 3, so
        ''' [C] is returned. An unknown sample, a profile not linked to the type, or a profile that
        ''' is last all give an empty list.
        ''' </summary>
        Protected Overrides Function GetNextInfoProfiles(aInfoCardToAdd As InfoCardStub) As List(Of Decimal)
            Dim lDbSample = Session.Context.RndvSc.FindFast(Session.Context, aInfoCardToAdd.ParentId)
            If lDbSample Is Nothing Then Return New List(Of Decimal)

            ' The type comes from the sample's RndvSt navigation, and its ST and VERSION filter
            ' the links.
            Dim lDbSampleType = lDbSample.RndvSt
            ' lSampleTypeIps stays an unexecuted query, so the two statements below each send
            ' their own database query.
            Dim lSampleTypeIps = Session.Context.RndvStIp.Where(Function(x) x.ST = lDbSampleType.ST AndAlso x.VERSION = lDbSampleType.VERSION)
            Dim lLastStIp = lSampleTypeIps.Where(Function(x) x.IP = aInfoCardToAdd.ID).OrderByDescending(Function(x) x.SEQ).FirstOrDefault()

            If lLastStIp IsNot Nothing Then
                Dim lDbSampleTypeIp = lSampleTypeIps.Where(Function(x) x.SEQ > lLastStIp.SEQ).OrderBy(Function(x) x.SEQ).ToList()

                If lDbSampleTypeIp.Any() Then
                    Return lDbSampleTypeIp.Select(Function(x) x.IP).ToList()
                End If
            End If
            Return New List(Of Decimal)
        End Function

        ''' <summary>
        ''' Adds cards for profiles the user chose. The sample must exist, and unless ALLOW_ANY_IP
        ''' is True every requested profile must be linked to the type as Manual or Once, or the
        ''' whole call throws. Once-profiles already on the sample are dropped with a message in
        ''' aErrors rather than an exception. The rest get a history entry and are initialized at
        ''' the effective date, then flagged as manually added.
        ''' </summary>
        Protected Overrides Function CreateAndAddInfoCards(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aInfoProfiles As List(Of GenericDTOKeys), ByRef aErrors As List(Of String)) As IEnumerable(Of InfoCardStub)

            Dim lEffectiveDate As DateTimeOffset = If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow())
            Dim lDbSample = Session.Context.RndvSc.FindFast(Session.Context, aInitializer.SampleId)

            ' The configuration check runs on the raw request before profiles are loaded, so one
            ' unconfigured profile rejects the whole request.
            If lDbSample.ALLOW_ANY_IP <> NullableBool.True AndAlso Not areConfigured(lDbSample.ST, lDbSample.ST_VERSION, aInfoProfiles) Then
                Throw New BusinessException(GetTranslatedException("InfoProfilesNotConfigured"))
            End If

            Dim lInfoProfiles = GetInfoProfiles(aInfoProfiles)
            ' ST and ST_VERSION are read with .Value, so even with ALLOW_ANY_IP the sample must
            ' have a type and type version.
            Dim lFilteredInfoProfilesAssignedInDefinition = GetFilteredOoAssignedInfoProfiles(lDbSample.SC, lDbSample.ST.Value, lDbSample.ST_VERSION.Value, lInfoProfiles, aErrors)

            For Each lDbInfoProfile In lFilteredInfoProfilesAssignedInDefinition
                ' One history entry is written per profile that passed the filter, before any card
                ' is created.
                History.AddHistoryToEntity(lDbSample, What.SampleInfoProfileAssignment.GetDescription(),
                                           $"Info Card from Info Profile '{lDbInfoProfile.SHORT_DESC}' with version {lDbInfoProfile.VERSION} added manually on ",
                                           $"InfoCard manually added.")
            Next


            Dim lInfoCardStubsToAdd = GetInfoProfileStubs(aInitializer.SampleId, Nothing, aInitializer.ShortDescription, aInitializer.Context, lFilteredInfoProfilesAssignedInDefinition)

            'create new info cards
            Dim lNewInfoCards = InitInfoDetails(lInfoCardStubsToAdd, True, lEffectiveDate, ObjectType.Sample, aInitializer.SampleId, aModifyFlag).ToList()
            ' IsManuallyAdded is set on the returned stubs after InitInfoDetails has run.
            For Each item In lNewInfoCards
                item.IsManuallyAdded = NullableBool.True
            Next

            Return lNewInfoCards
        End Function


        ''' <summary>
        ''' Copies every card of the source sample onto the destination sample. For each card it
        ''' copies the attributes first, then the card with SC switched, status reset to 1000000 and
        ''' LC_VERSION moved to the lifecycle's active version, then the info fields. It returns one
        ''' DTO per copied card with its fields and attributes.
        ''' </summary>
        Friend Function CopyInfoCards(aSourceSampleId As Decimal, aDestinationSampleId As Decimal) As List(Of InfoCardFullDTO)
            Dim lIcDtos As New List(Of InfoCardFullDTO)()

            ' AsNoTracking gives detached instances, so changing SC and adding them creates new
            ' rows for the destination and leaves the source rows untouched.
            Dim lInfoCards = Session.Context.RndvScIc.AsNoTracking().Where(Function(lSampleInfoCard) lSampleInfoCard.SC = aSourceSampleId).ToList()
            For Each lInfoCard In lInfoCards
                Dim lAttributeDtOs As New List(Of AttributeDTO)()

                Dim lSourceInfoCard = lInfoCard
                ' Attributes are matched on the source card's SC, IC and ICNODE and are read
                ' detached too, so they can also be re-added under the destination SC.
                Dim lInfoCardAttributeList = Session.Context.RndvScIcAu.AsNoTracking().Where(Function(lInfoCardAttributes) lInfoCardAttributes.SC = aSourceSampleId AndAlso lInfoCardAttributes.IC = lSourceInfoCard.IC AndAlso lInfoCardAttributes.ICNODE = lSourceInfoCard.ICNODE).ToList()
                For Each lInfoCardAttribute In lInfoCardAttributeList
                    lInfoCardAttribute.SC = aDestinationSampleId
                    lInfoCardAttribute.WHAT = What.SampleInfoCardAttribute.GetDescription()

                    Session.Context.RndvScIcAu.AddFast(Session.Context, lInfoCardAttribute)

                    Dim lAttribute = New AttributeDTO()
                    CustomMapper.Map(lInfoCardAttribute, lAttribute)
                    lAttributeDtOs.Add(lAttribute)
                Next

                lInfoCard.SC = aDestinationSampleId
                lInfoCard.SS = 1000000D
                ' The copy's LC_VERSION ignores the source's version. The active version is cached
                ' per LC, so each lifecycle is resolved at most once for the lifetime of that
                ' cache. LC must have a value.
                lInfoCard.LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(lInfoCard.LC.Value, Function() VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvLc)(lInfoCard.LC.Value, -1D))
                lInfoCard.WHAT = What.Sample.GetDescription()

                Session.Context.RndvScIc.AddFast(Session.Context, lInfoCard)

                InsertEvent(lInfoCard, EventType.SampleInfoCardCreated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lInfoCard.IP_VERSION))

                Dim lDto = New InfoCardFullDTO()
                CustomMapper.Map(lInfoCard, lDto)
                ' IC and ICNODE are kept, so the copied fields attach to the copied card under the
                ' same node numbers.
                lDto.InfoFields = InfoFields.CopyInfoFields(lInfoCard.IC, lInfoCard.ICNODE, aSourceSampleId, aDestinationSampleId)
                lDto.Attributes = lAttributeDtOs

                lIcDtos.Add(lDto)
            Next
            Return lIcDtos
        End Function

        'GetAll
        Public Function GetAll(aSampleID As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements ISampleInfoCards.GetAll
            ' Full DTOs of all saved cards of the sample, in ICNODE order. A query on the DbSet
            ' goes to the database, so cards added but not saved are not included, unlike in
            ' GetLazy.
            Dim lList =
                    (From lIc In Session.Context.RndvScIc
                    Where CType(lIc.SC, Decimal?) = aSampleID
                        Order By lIc.ICNODE
                        Select lIc).Select(CustomMapper.RndvScIc_FullDTO).ToList()
            PopulateAdditionalProperties(lList)


            ' Info fields of all cards are gathered so FillValueList runs once for the whole
            ' sample instead of once per card.
            Dim lInfoFields = New List(Of InfoFieldFullDTO)()

            For Each lInfoCard In lList
                lInfoFields.AddRange(lInfoCard.InfoFields.ToList())
                ' Cards without a class default to "SC"; GetLazy applies the same default.
                If lInfoCard.InfoCardClass Is Nothing Then
                    lInfoCard.InfoCardClass = "SC"
                End If
            Next

            ' ParentType is set on this instance before FillValueList runs and stays set for later
            ' calls.
            ParentType = HasInfoCardsAndAttributesImplementations.Sample

            FillValueList(lInfoFields)

            Return lList.AsQueryable()
        End Function
        'GetLazy
        Public Function GetLazy(aSampleId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements ISampleInfoCards.GetLazy
            ' Header-only view: saved cards come from the database in ICNODE order, and cards
            ' staged in this unit of work are appended from the change tracker.
            Dim lList = (From lIc In Session.Context.RndvScIc
            Where CType(lIc.SC, Decimal?) = aSampleId
            Order By lIc.ICNODE
            Select lIc).Select(CustomMapper.RndvScIc_HeaderDTOCompiled).ToList()

            ' Added entries are not in the database yet, so the query above cannot see them.
            ' aSampleId.Value requires a sample id here. Example: two saved cards and one pending
            ' card give three headers, with the pending one last, whatever its node number.
            Dim lInserted = From lIc In Session.Context.ChangeTracker.Entries(Of RndvScIc)
            Where lIc.State = EntityState.Added AndAlso lIc.Entity.SC = aSampleId.Value
            Select CustomMapper.RndvScIc_HeaderDTOCompiled.Invoke(lIc.Entity)
            Dim lInsertedList = lInserted.ToList()
            lList.AddRange(lInsertedList)

            PopulateInfoCardIcons(lList)

            For Each lInfoCard In lList
                'this line is computed here because RndvScIc is lowest common parent of InfoCard and InfoField
                lInfoCard.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lInfoCard.IpEffectiveDateTime)
                ' Only saved RndvScIi rows are checked, with one query per card, and only fields
                ' marked MANDATORY Yes count.
                lInfoCard.HasMandatoryInfoFields = (From lIi In Session.Context.RndvScIi
                                                    Where lIi.MANDATORY = ThreeState.Yes AndAlso
                                                          lIi.SC = lInfoCard.ParentID AndAlso
                                                          lIi.IC = lInfoCard.ID AndAlso
                                                          lIi.ICNODE = lInfoCard.InfoCardNodeNumber).Any()

                ' The lazy view fills in empty collections rather than Nothing, so callers can
                ' iterate them without loading anything.
                lInfoCard.InfoFields = New List(Of InfoFieldFullDTO)()
                lInfoCard.AccessRights = New List(Of AccessRightDTO)()
                lInfoCard.Attributes = New List(Of AttributeDTO)()
                If lInfoCard.InfoCardClass Is Nothing Then
                    lInfoCard.InfoCardClass = "SC"

                End If
            Next


            Return lList.AsQueryable()
        End Function

#End Region

#Region "Update Sample Info Cards"

        ''' <summary>
        ''' The new and old lists are paired by index, so both must have the same length and order.
        ''' For each pair, attributes and access rights are synced against the stored row, and the
        ''' base class then handles the rest of the update.
        ''' </summary>
        Public Overloads Sub UpdateInfoCards(aNewInfoCardDTOs As List(Of InfoCardFullDTO),
                                             aOldInfoCardDTOs As List(Of InfoCardFullDTO),
                                             aParentId As Decimal?,
                                             aParent As IHasInfoCards) Implements ISampleInfoCards.UpdateInfoCards
            For i As Integer = 0 To aNewInfoCardDTOs.Count - 1

                ' The stored card is looked up by the new DTO's key and passed to both updates as
                ' found, which may be Nothing.
                Dim lDbEntity As RndvScIc = Session.Context.RndvScIc.FindFast(Session.Context,
                                                                             aNewInfoCardDTOs(i).ParentID,
                                                                             aNewInfoCardDTOs(i).ID,
                                                                             aNewInfoCardDTOs(i).InfoCardNodeNumber)


                ' Attributes are synced only when both the new and the old DTO carry a list; a
                ' missing list on either side leaves the stored attributes alone.
                If Not (aNewInfoCardDTOs(i).Attributes Is Nothing Or aOldInfoCardDTOs(i).Attributes Is Nothing) Then _
                         Attributes.Update(aNewInfoCardDTOs(i).Attributes.ToList(), aOldInfoCardDTOs(i).Attributes.ToList(), lDbEntity)

                ' Access rights follow the same rule as attributes: they are synced only when both
                ' sides have a list.
                If Not (aNewInfoCardDTOs(i).AccessRights Is Nothing OrElse aOldInfoCardDTOs(i).AccessRights Is Nothing) Then
                    AccessRights.Update(aNewInfoCardDTOs(i).AccessRights.ToList(), aOldInfoCardDTOs(i).AccessRights.ToList(), lDbEntity)
                End If
            Next

            MyBase.UpdateInfoCards(aNewInfoCardDTOs, aOldInfoCardDTOs, aParentId, aParent)
        End Sub

#End Region

#Region "CheckCommentRequired"
        'CheckCommentRequired
        Public Overrides Sub CheckCommentRequired(aInfoCards As List(Of InfoCardFullDTO), aSampleId As Decimal?) Implements ISampleInfoCards.CheckCommentRequired
            ' Info fields of all cards are checked in one call, and cards with no field list are
            ' skipped.
            Dim lInfoFields = aInfoCards.Where(Function(x) x.InfoFields IsNot Nothing).SelectMany(Function(x) x.InfoFields).ToList()

            InfoFields.CheckCommentRequired(lInfoFields, aSampleId)

            ' Helpers are built only for cards that carry both fields and attributes. PathIds is
            ' {card ID, card node, attribute ID, sequence or 0, attribute version}. Example: card
            ' 12, node 1000000, attribute 7 with no sequence, version 2 gives {12, 1000000, 7, 0,
            ' 2}. ID and ObjectVersion must have values.
            Dim lAttributeHelpers = (From lIc As InfoCardFullDTO In aInfoCards
            Where lIc.InfoFields IsNot Nothing AndAlso lIc.Attributes IsNot Nothing
            From lIcAu As AttributeDTO In lIc.Attributes
            Select New AttributeHelper() With
                {.AttributeId = lIcAu.ID.Value, .Comment = lIcAu.Comment, .Value = lIcAu.Value, .AttributeVersion = lIcAu.ObjectVersion.Value, .PathIds = {lIc.ID.Value, lIc.InfoCardNodeNumber.Value, lIcAu.ID.Value, If(lIcAu.Sequence.HasValue, lIcAu.Sequence.Value, 0), lIcAu.ObjectVersion.Value}}).ToList()
            ' The type argument RndvScIcAu tells the attribute helper that these are sample info
            ' card attributes.
            Attributes.CheckCommentRequired(Of RndvScIcAu)(lAttributeHelpers, aSampleId)
        End Sub
#End Region
#Region "Info Fields"

        Public Function GetInfoFieldsOfInfoCard(aInfoCardId As Decimal, aInfoCardNode As Decimal, aSampleId As Decimal) As IEnumerable(Of InfoFieldDTO) Implements ISampleInfoCards.GetInfoFieldsOfInfoCard
            ' The card is found by sample, card ID and node, and GetInfoFields then reads its
            ' fields from the database.
            Dim lDbInfoCard = Session.Context.RndvScIc.FindFast(Session.Context, aSampleId, aInfoCardId, aInfoCardNode)
            Return GetInfoFields(lDbInfoCard)
        End Function


        ''' <summary>
        ''' Syncs the card's fields with the given list. New DTOs get fresh node numbers and are
        ''' created, existing ones are mapped onto their rows, and stored fields missing from the
        ''' list are deleted. Protected cards are refused. Returns the same list, with node numbers
        ''' filled in for new fields.
        ''' </summary>
        Public Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO), aInfoCardId As Decimal, aInfoCardNode As Decimal, aParentId As Decimal) As List(Of InfoFieldDTO) Implements ISampleInfoCards.UpdateInfoFields

            Dim lDbInfoCard = Session.Context.RndvScIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
            If lDbInfoCard.IS_PROTECTED = ThreeState.Yes Then Throw New BusinessException(GetTranslatedException("InfoCardProtected"))

            Dim lChanged As Boolean = False
            ' Starts as every stored field of the card; the ones the caller still sends are
            ' collected below and subtracted later.
            Dim lInfoFieldsToDelete = lDbInfoCard.RndvScIis.ToList()

            'Max InfoFieldNode is needed when new InfoField is added. Empty Sample Card has 0
            Dim lMaxInfoFieldNode = If(lInfoFieldsToDelete.Any(), lInfoFieldsToDelete.Max(Function(x) x.IINODE), 0)
            Dim lNotDeletedInfoFields As New List(Of RndvScIi)

            For Each lInfoField In aInfoFields
                If lInfoField.IsNewEntity Then
                    lMaxInfoFieldNode += 1000000D
                    CreateNewInfoField(aParentId, aInfoCardId, aInfoCardNode, lInfoField, lMaxInfoFieldNode)
                    lInfoField.InfoFieldNodeNumber = lMaxInfoFieldNode
                Else
                    ' UpdateInfoField is called before OrElse, so every field is mapped even after
                    ' lChanged is already True.
                    lChanged = UpdateInfoField(lInfoField, aParentId, aInfoCardId, aInfoCardNode, lInfoField.ID, lInfoField.InfoFieldNodeNumber) OrElse lChanged
                    ' The stored row is matched by II and IINODE, so ID and InfoFieldNodeNumber
                    ' must be set on existing DTOs.
                    Dim lDeleted = lInfoFieldsToDelete.FirstOrDefault(Function(x) x.II = lInfoField.ID.Value AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber.Value)
                    If lDeleted IsNot Nothing Then lNotDeletedInfoFields.Add(lDeleted)
                End If
            Next

            ' SampleInfoFieldUpdated is recorded on every call; UpdateSampleInfoData only when a
            ' layout value changed.
            InsertEvent(lDbInfoCard, EventType.SampleInfoFieldUpdated)

            If lChanged Then
                InsertEvent(lDbInfoCard, EventType.UpdateSampleInfoData)
            End If

            ' Except compares by reference, which works because both lists hold the same tracked
            ' instances from the card's navigation.
            Dim lReallyDeleted = lInfoFieldsToDelete.Except(lNotDeletedInfoFields)
            If lReallyDeleted.Any() Then
                DeleteInfoFields(lReallyDeleted)
            End If

            Return aInfoFields
        End Function

        Private Sub DeleteInfoFields(lInfoFieldsToDelete As IEnumerable(Of RndvScIi))
            ' Each removal is recorded only as a DeleteInfoField event carrying the row's
            ' IE_VERSION.
            For Each lInfoFieldToDelete In lInfoFieldsToDelete
                InsertEvent(lInfoFieldToDelete, EventType.DeleteInfoField, New CustomKeyValuePair(Of String, Object)() With {.Key = "IE_VERSION", .Value = lInfoFieldToDelete.IE_VERSION})
            Next
        End Sub

        ''' <summary>
        ''' Creates one hand-added field. A stub names the card, an RndvIpIe detail is filled from
        ''' the DTO's layout, and the RndvIe definition is loaded at the DTO's version;
        ''' InfoFields.CreateInfoField builds the row. A history entry is then added to the card.
        ''' </summary>
        Private Sub CreateNewInfoField(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, lInfoField As InfoFieldDTO, lInfoFieldNode As Decimal)
            Dim lDbInfoCard = Session.Context.RndvScIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
            Dim lDbInfoFieldDefinition As New InfoCardStub() With {.ParentId = aParentId, .ID = aInfoCardId, .NodeNumber = aInfoCardNode, .SpreadSheet = lInfoField.SpreadSheet}

            Dim lDbIe = Session.Context.RndvIe.FindFast(Session.Context, lInfoField.ID, lInfoField.ObjectVersion)
            Dim lDbInfoFieldDetail = New RndvIpIe() With {.IE = lInfoField.ID.Value, .POS_X = lInfoField.PositionX, .POS_Y = lInfoField.PositionY, .IS_PROTECTED = lInfoField.IsProtected, .MANDATORY = lInfoField.IsMandatory, .HIDDEN = lInfoField.IsHidden, .DSP_TITLE = lInfoField.DisplayTitle, .DSP_ROWS = lInfoField.DisplayRows, .DSP_LEN = lInfoField.DisplayLength, .IDENTIFIER = lInfoField.Identifier, .RADIO_BUTTON_GROUP = lInfoField.RadioButtonGroup}

            ' The cached object list for SampleInfoField is handed to CreateInfoField together
            ' with the definition.
            Dim lDbRndvObjects = Session.Cache.GetRndvObjects(ObjectType.SampleInfoField, Session.Context)

            ' The node number is converted to Int32, so it must lie within Int32 range or Convert
            ' throws OverflowException.
            InfoFields.CreateInfoField(lDbInfoFieldDefinition, lDbIe, lDbInfoFieldDetail, Convert.ToInt32(lInfoFieldNode), lDbRndvObjects, lInfoField.ObjectVersion.Value)

            History.AddHistoryToEntity(lDbInfoCard, What.SampleInfoField.GetDescription(),
                                       $"Info Field of Info Field Definition '{lDbIe.SHORT_DESC}' with version {lDbIe.VERSION} added manually on ",
                                       $"InfoField manually added.")

        End Sub

        Private Function UpdateInfoField(aInfoField As InfoFieldDTO, aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?) As Boolean
            ' If no row matches the five-part key, Nothing is passed on and MapInfoField creates
            ' and adds a new row.
            Dim lDbInfoField = Session.Context.RndvScIi.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode, aInfoFieldId, aInfoFieldNodeNumber)
            Return MapInfoField(aInfoField, lDbInfoField)
        End Function

        ''' <summary>
        ''' Copies a DTO onto a field row, creating and adding the row if none is given. It returns
        ''' True only when a layout value changed: POS_X, POS_Y, DSP_TITLE, DSP_ROWS or DSP_LEN.
        ''' Example: a change to IIVALUE alone returns False.
        ''' </summary>
        Private Function MapInfoField(aSource As InfoFieldDTO, aDestination As RndvScIi) As Boolean
            If aSource Is Nothing Then
                Throw New ArgumentNullException("aSource")
            End If
            Dim lIsNewDestination As Boolean = aDestination Is Nothing
            If lIsNewDestination Then aDestination = New RndvScIi()
            ' The comparison runs before the copy below, so it sees the old stored values; for a
            ' newly created row it compares with the row's defaults.
            Dim lInfoCardDataModified As Boolean = (aSource.PositionX <> aDestination.POS_X OrElse
              aSource.PositionY <> aDestination.POS_Y OrElse
              aSource.DisplayTitle <> aDestination.DSP_TITLE OrElse
              aSource.DisplayRows <> aDestination.DSP_ROWS OrElse
              aSource.DisplayLength <> aDestination.DSP_LEN)

            aDestination.SC = aSource.ParentId.Value
            aDestination.IC = aSource.InfoCard.Value
            aDestination.ICNODE = aSource.InfoCardNodeNumber.Value
            aDestination.II = aSource.ID.Value
            aDestination.IINODE = aSource.InfoFieldNodeNumber.Value
            aDestination.IE_VERSION = aSource.ObjectVersion
            aDestination.IIVALUE = aSource.InfoFieldValue
            aDestination.POS_X = aSource.PositionX
            aDestination.POS_Y = aSource.PositionY
            aDestination.IS_PROTECTED = aSource.IsProtected
            aDestination.MANDATORY = aSource.IsMandatory
            aDestination.HIDDEN = aSource.IsHidden
            aDestination.DSP_TITLE = aSource.DisplayTitle
            aDestination.DSP_LEN = aSource.DisplayLength
            aDestination.DSP_TP = aSource.DisplayType
            aDestination.DSP_ROWS = aSource.DisplayRows
            aDestination.II_CLASS = aSource.InfoFieldClass
            aDestination.ACTIVE = aSource.Active
            aDestination.LC = aSource.LifeCycle
            aDestination.LC_VERSION = aSource.LifeCycleVersion
            aDestination.SS = aSource.Status
            aDestination.AR = aSource.AccessRight
            aDestination.RADIO_BUTTON_GROUP = aSource.RadioButtonGroup
            ' Only a newly created row is added; an existing tracked row is updated in place by
            ' the assignments above.
            If lIsNewDestination Then Session.Context.RndvScIi.AddFast(Session.Context, aDestination)

            Return lInfoCardDataModified
        End Function

        Private Function GetInfoFields(aInfoCard As RndvScIc) As List(Of InfoFieldFullDTO)
            ' Reads the card's saved fields by SC, IC and ICNODE; fields staged but not saved are
            ' not included.
            Dim lResults As List(Of RndvScIi) = (From infoField In Session.Context.RndvScIi
                                                 Where infoField.SC.Equals(aInfoCard.SC) AndAlso
                                                     infoField.IC.Equals(aInfoCard.IC) AndAlso
                                                     infoField.ICNODE.Equals(aInfoCard.ICNODE)).ToList()

            Dim lResultDtOs As New List(Of InfoFieldFullDTO)()
            For Each lInfoField As RndvScIi In lResults
                Dim lResultDto As New InfoFieldFullDTO()
                CustomMapper.Map(CustomMapper.RndvScIi_DtoCompiled.Invoke(lInfoField), lResultDto)
                ' LookUpPtr comes through the RndvIe navigation, so every field needs its
                ' definition row.
                lResultDto.LookUpPtr = lInfoField.RndvIe.LOOK_UP_PTR_IE
                lResultDto.LookUpPtr = lInfoField.RndvIe.LOOK_UP_PTR_IE
                ' Spreadsheet fields get their sheet loaded, and linked-document fields get their
                ' document headers attached.
                If lInfoField.DSP_TP = DisplayType.SpreadSheet Then
                    lResultDto.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lInfoField)
                End If
                If lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                    AttachDocumentHeaders(lResultDto)
                End If
                lResultDtOs.Add(lResultDto)
            Next
            Return lResultDtOs
        End Function
#End Region

#Region "Add Info Profiles in Sample"

        ''' <summary>
        ''' True only if each requested ID has an RndvStIp link on this ST version with FREQ_TP
        ''' Manual or Once. A missing ST or version gives False, and an empty request gives True.
        ''' </summary>
        Private Function areConfigured(aSt As Decimal?, aStVersion As Decimal?, aInfoProfilesToAdd As List(Of GenericDTOKeys)) As Boolean
            If aSt Is Nothing OrElse aStVersion Is Nothing Then Return False
            Dim lSampleTypeInfoProfiles = (From lIp In Session.Context.RndvStIp
                                         Where lIp.ST = aSt.Value AndAlso
                                                lIp.VERSION = aStVersion.Value AndAlso
                                                 (lIp.FREQ_TP = FrequencyType.Manual OrElse lIp.FREQ_TP = FrequencyType.Once)).ToList()

            For Each lInfoprofile In aInfoProfilesToAdd
                Dim lFoundMatch = lSampleTypeInfoProfiles.Any(Function(x) x.IP = lInfoprofile.ID)
                If Not lFoundMatch Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Keeps each profile unless its type link is Once and the sample already has a card for
        ''' it; skipped profiles add a formatted message to aErrors. Profiles with no link on the
        ''' type pass unchecked, which matters when ALLOW_ANY_IP lets them through. aErrors must
        ''' already be a list.
        ''' </summary>
        Private Function GetFilteredOoAssignedInfoProfiles(aSampleId As Decimal, aSampleTypeId As Decimal, aSampleTypeVersion As Decimal, aInfoProfiles As List(Of RndvIp), ByRef aErrors As List(Of String)) As List(Of RndvIp)
            Dim lResult As New List(Of RndvIp)


            For Each lDbInfoProfile In aInfoProfiles

                ' Only the first link of the profile on this type version is read, so its FREQ_TP
                ' alone decides.
                Dim lIpAssignedInDefinition = (From lStIp In Session.Context.RndvStIp
                                               Where lStIp.ST = aSampleTypeId AndAlso
                                                     lStIp.VERSION = aSampleTypeVersion AndAlso
                                                     lStIp.IP = lDbInfoProfile.IP).FirstOrDefault()

                'check if info card can be assigned multiple times
                If lIpAssignedInDefinition IsNot Nothing AndAlso
                   lIpAssignedInDefinition.FREQ_TP = FrequencyType.Once AndAlso
                    AlreadyAssignedInfoProfile(aSampleId, lDbInfoProfile.IP) Then
                    aErrors.Add(String.Format(GetTranslatedException("InfoCardCanNotBeAssignedTwice"), lDbInfoProfile.SHORT_DESC))
                Else
                    lResult.Add(lDbInfoProfile)
                End If

            Next


            Return lResult
        End Function

        Private Function AlreadyAssignedInfoProfile(aSampleId As Decimal, aInfoProfile As Decimal) As Boolean
            ' A card counts as assigned when its IC equals the profile ID; the matching rows are
            ' loaded before they are counted.
            Return (From lIc In Session.Context.RndvScIc
                    Where lIc.SC = aSampleId AndAlso
                          lIc.IC = aInfoProfile).ToList().Count > 0

        End Function

#End Region

        ''' <summary>
        ''' The base class's field helper is the sample-specific SampleInfoField, created lazily and
        ''' shared with this class's own calls.
        ''' </summary>
        Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
            Get
                Return SampleInfoField
            End Get
        End Property

        Private ReadOnly Property SampleInfoField() As SampleInfoField
            Get
                If mSampleInfoField Is Nothing Then mSampleInfoField = New SampleInfoField(Session)
                Return mSampleInfoField
            End Get
        End Property

        Private ReadOnly Property SpreadSheetInfoField() As SampleSpreadSheetInfoField
            Get
                If mSampleSpreadSheetInfoField Is Nothing Then mSampleSpreadSheetInfoField = New SampleSpreadSheetInfoField(Session)
                Return mSampleSpreadSheetInfoField
            End Get
        End Property
    End Class

End Namespace
