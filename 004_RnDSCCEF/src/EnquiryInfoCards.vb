' Handles the info cards attached to an enquiry. It reads them as DTOs, adds, updates and deletes
' cards, builds cards from the enquiry template's info profiles, and keeps each card's info fields
' in step with a submitted list. The protected overrides fill hooks declared by InfoCardBase. The
' public methods serve IEnquiryInfoCards. All work is staged on the shared Session.Context.
' Deletions appear here only as events raised through InsertEvent, not as Remove calls. The
' helpers (assemblers, time zone, history, access rights, info field logic) are each created on
' first use and reused after that, and all of them share the same session.
Imports KellermanSoftware.CompareNetObjects

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Base
Imports RnD.SCC.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Data.Entity

Public Class EnquiryInfoCards
    Inherits InfoCardBase
    Implements IEnquiryInfoCards

#Region " Variables "

    ''' <summary>
    ''' Backs the public Enquiry property. It is a separate EnquiryInfoField instance from
    ''' _mEnquiryInfoField, which backs the private EnquiryInfoField property.
    ''' </summary>
    Private _mEnquiryInfoFields As EnquiryInfoField = Nothing

    Private _mEnquiryInfoFieldAssembler As EnquiryInfoFieldAssembler = Nothing
    Private _mEnquiryInfoField As EnquiryInfoField = Nothing

    Private _mInfoCardAssembler As EnquiryInfoCardAssembler = Nothing
    Private _mEnquiryInfoCardAccesRights As EnquiryInfoCardAccessRights = Nothing

    Private _mTimeZone As TimeZone
    Private _mHistory As History
#End Region

#Region " Constructors "

    ''' <summary>
    ''' The session passed to the base is the one every lazily created helper below is built with.
    ''' </summary>
    Public Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region

#Region " Inherited Properties "

    ''' <summary>
    ''' Gives the base class the same EnquiryInfoField helper that GetAll and
    ''' GetInfoFieldsOfInfoCard use. So InfoFields.CreateInfoField in CreateNewInfoField runs on
    ''' that shared instance.
    ''' </summary>
    Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
        Get
            Return Me.EnquiryInfoField
        End Get
    End Property

#End Region

#Region " Implementation Of SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, DTO.InfoCardFull) "


    ''' <summary>
    ''' The card is found by its three-part key: enquiry id, card id and node number. A missing card
    ''' raises a translated BusinessException. An existing card only gets a DeleteInfoCard event;
    ''' this method makes no Remove call on the context.
    ''' </summary>
    Protected Overrides Sub DeleteInfoCard(aInfoCardStub As Stubs.InfoCardStub)
        Dim lInfoCard As Model.EF.RndvEnIc = Me.Session.Context.RndvEnIc.FindFast(Me.Session.Context,
                                                                aInfoCardStub.ParentId,
                                                                aInfoCardStub.ID,
                                                                aInfoCardStub.NodeNumber)

        If IsNothing(lInfoCard) Then Throw New Common.Exceptions.BusinessException(GetTranslatedException("NoInfoCard"))
        InsertEvent(lInfoCard, Global.RnD.Common.Enums.EventType.DeleteInfoCard)
    End Sub

    ''' <summary>
    ''' Left empty, so renumbering an enquiry card's node touches no other entities from this class.
    ''' </summary>
    Protected Overrides Sub UpdateRelatedEntities(ByVal aStub As IHasNodeNumber, ByVal lNewNodeNr As Decimal)

    End Sub

    Protected Overrides Sub TrySetSpreadSheet(ByVal aInfoField As InfoFieldDTO)
        'Intentionally do not implement
    End Sub

    ''' <summary>
    ''' Overwrites the descriptive and display fields of the stored card (EN, IC, ICNODE); the key
    ''' columns and IP_VERSION stay as stored.
    ''' </summary>
    Protected Overrides Function UpdateEntity(ByVal aStubToUpdate As Stubs.InfoCardStub) As InfoCardFullDTO
        Dim lEnquiryInfoCard As Model.EF.RndvEnIc = Me.Session.Context.RndvEnIc.FindFast(Me.Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID, aStubToUpdate.NodeNumber)
        If lEnquiryInfoCard Is Nothing Then Throw New Common.Exceptions.BusinessException(GetTranslatedException("NoInfoCard"))

        lEnquiryInfoCard.DESCRIPTION = aStubToUpdate.Description
        lEnquiryInfoCard.WINSIZE_X = aStubToUpdate.WinSizeX
        lEnquiryInfoCard.WINSIZE_Y = aStubToUpdate.WinSizeY
        lEnquiryInfoCard.IS_PROTECTED = aStubToUpdate.IsProtected
        lEnquiryInfoCard.HIDDEN = aStubToUpdate.IsHidden
        lEnquiryInfoCard.LOG_HS = aStubToUpdate.LogHistory
        lEnquiryInfoCard.IMG_LINK = aStubToUpdate.ImageLink
        ' The event and the returned DTO both use the tracked entity after its fields have been
        ' overwritten. The caller therefore gets the new values before any save.
        Me.InsertEvent(lEnquiryInfoCard, Common.Enums.EventType.InfoCardUpdated)

        Return InfoCardAssembler.MapToFull(lEnquiryInfoCard)
    End Function

    Protected Overrides Function AddEntity(ByVal aStubToAdd As Stubs.InfoCardStub) As InfoCardFullDTO
        ' The new row's key is (ParentId, ID, NodeNumber). The stub must already carry its final
        ' node number, because nothing here assigns one.
        Dim lEnquiryInfoCard As New Model.EF.RndvEnIc

        lEnquiryInfoCard.EN = aStubToAdd.ParentId
        lEnquiryInfoCard.IC = aStubToAdd.ID
        lEnquiryInfoCard.ICNODE = aStubToAdd.NodeNumber
        lEnquiryInfoCard.IP_VERSION = aStubToAdd.InfoProfileVersion
        lEnquiryInfoCard.DESCRIPTION = aStubToAdd.Description
        lEnquiryInfoCard.IC_SHORT_DESC = aStubToAdd.ShortDescription
        lEnquiryInfoCard.WINSIZE_X = aStubToAdd.WinSizeX
        lEnquiryInfoCard.WINSIZE_Y = aStubToAdd.WinSizeY
        lEnquiryInfoCard.IS_PROTECTED = aStubToAdd.IsProtected
        lEnquiryInfoCard.HIDDEN = aStubToAdd.IsHidden
        lEnquiryInfoCard.LOG_HS = aStubToAdd.LogHistory
        ' SS, ALLOW_MODIFY and ACTIVE get fixed starting values that do not depend on the stub.
        lEnquiryInfoCard.SS = 1000000D
        lEnquiryInfoCard.ALLOW_MODIFY = CType(3, Common.Enums.AllowModify)
        lEnquiryInfoCard.ACTIVE = 0

        lEnquiryInfoCard.LC = aStubToAdd.Lifecycle
        lEnquiryInfoCard.LC_VERSION = aStubToAdd.LifeCycleVersion
        lEnquiryInfoCard.IMG_LINK = aStubToAdd.ImageLink

        ' Only stages the insert on the context. Nothing is written to the database here.
        Session.Context.RndvEnIc.Add(lEnquiryInfoCard)
        Me.InsertEvent(lEnquiryInfoCard, Common.Enums.EventType.EnquiryInfoCardCreated)

        Dim rVal As InfoCardFullDTO = New InfoCardFullDTO()
        rVal = InfoCardAssembler.MapToFull(lEnquiryInfoCard)

        ' The new card gets FullAccess and the default rights set. GetAll and GetLazy instead read
        ' stored headers through GetHeaders.
        rVal.AccessRight = Common.Enums.AccessRight.FullAccess
        rVal.AccessRights = AccessRights.GetDefaultAccessRights

        Return rVal
    End Function

    Protected Overrides Function CreateAndAddInfoCards(ByVal aInitializer As Stubs.InitializerStub, _
                                                       ByVal aModifyFlag As Common.Enums.ModifyFlag, _
                                                       ByVal aInfoProfiles As List(Of GenericDTOKeys), _
                                                       ByRef aErrors As List(Of String)) As IEnumerable(Of Stubs.InfoCardStub)


        ' ReferenceDate wins when set; otherwise the current time in the client's time zone is
        ' used.
        Dim lToday As DateTimeOffset = If(aInitializer.ReferenceDate.HasValue, aInitializer.ReferenceDate.Value, TimeZone.ClientTimeZoneNow)

        Dim lEnquiry As Model.EF.RndvEn = Session.Context.RndvEn.FindFast(Session.Context, aInitializer.EnquiryId)
        Dim lAllowAnyIp As Common.Enums.NullableBool = lEnquiry.ALLOW_ANY_IP
        ' Unless the enquiry's ALLOW_ANY_IP is True, every requested profile must be a
        ' Manual-frequency profile of the enquiry's FR and FR_VERSION. For example, with requested
        ' IDs {10, 20} and configured manual IPs {10}, the call throws InfoProfileNotConfigured.
        ' The False value and any other value both trigger the check.
        If Not lAllowAnyIp = Common.Enums.NullableBool.True AndAlso Not areConfigured(lEnquiry.FR, lEnquiry.FR_VERSION, aInfoProfiles) Then Throw New Common.Exceptions.BusinessException(GetTranslatedException("InfoProfileNotConfigured"))

        Dim lIpEntityList As List(Of Model.EF.RndvIp) = GetInfoProfiles(aInfoProfiles)

        'Log history for enquiry
        For Each lIp As Model.EF.RndvIp In lIpEntityList

            History.AddHistoryToEntity(lEnquiry, Common.Enums.What.InfoCardIpManuallyAdded.GetDescription(),
                                       String.Format("Info Card from Info Profile '{0}' with version {1} added manually on ", lIp.SHORT_DESC, lIp.VERSION),
                                       "InfoCard manually added.")
        Next

        Dim lInfoProfileStubs As List(Of KeyValuePair(Of Stubs.InfoCardStub, IEntity)) = GetInfoProfileStubs(Convert.ToDecimal(aInitializer.EnquiryId, Globalization.CultureInfo.InvariantCulture), Nothing, aInitializer.ShortDescription, aInitializer.Context, lIpEntityList)

        ' ToList forces InitInfoDetails to run once here, so the returned stubs are not rebuilt on
        ' each enumeration.
        Return InitInfoDetails(lInfoProfileStubs, True, lToday, CType(74, Common.Enums.ObjectType), Convert.ToDecimal(aInitializer.EnquiryId, Globalization.CultureInfo.InvariantCulture), aModifyFlag).ToList()


    End Function


    Protected Overrides Function GetAuthorization(aStubToAuthorize As Stubs.InfoCardStub,
                                                  Optional aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
        ' Both the stub and the aGetFromParent flag are passed unchanged to the session's
        ' authorizer.
        Return Me.Session.Authorizer.GetEnquieryInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
    End Function

    Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As Stubs.InfoCardStub) As IEnumerable(Of Decimal)
        ' This LINQ query on the DbSet runs against the database. It returns every ICNODE of every
        ' card under the same enquiry, but cards that are only Added to the context and not yet
        ' saved are not included.
        Return (From lIc As Model.EF.RndvEnIc In Session.Context.RndvEnIc _
                    Where lIc.EN = aStub.ParentId _
                   Select lIc.ICNODE).ToList()
    End Function


    ''' <summary>
    ''' Collects the stubs whose cards are not yet stored. A stub with node 0 is paired with a new
    ''' placeholder entity. Any other stub counts only if Find returns an entity in Added state.
    ''' Find looks at the context's local entities first, so cards staged by AddEntity in this unit
    ''' of work qualify, and already stored cards are skipped.
    ''' </summary>
    Protected Overrides Function GetNewlyAddedInstances(ByVal aStubs As IEnumerable(Of Stubs.InfoCardStub)) As List(Of SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))
        Dim lRVal As New List(Of SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))

        For Each lStub As Stubs.InfoCardStub In aStubs
            If lStub.NodeNumber = 0 Then
                lRVal.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = New Model.EF.RndvWsIc()})
            Else
                Dim lIc As Model.EF.RndvEnIc = Me.Session.Context.RndvEnIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)

                If IsNothing(lIc) = False AndAlso Session.Context.Entry(lIc).State = EntityState.Added Then
                    lRVal.Add(New StubEntityPair(Of IHasNodeNumber) With {.Stub = lStub, .Entity = lIc})
                End If
            End If
        Next

        Return lRVal
    End Function

    Protected Overrides Function InitAndSaveInfoCardAttributes(ByVal aInfoCardStub As Stubs.InfoCardStub) As IEnumerable(Of AttributeDTO)
        Return Nothing
    End Function

    Friend Overrides Function InitializeDetails(aInitializer As Stubs.InitializerStub,
                                                ByVal aModifyFlag As Common.Enums.ModifyFlag,
                                                Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of Stubs.InfoCardStub)
        ' aContext is ignored; InitEnquiryInfoDetails uses the initializer's own Context.
        Return InitEnquiryInfoDetails(aInitializer, aModifyFlag)
    End Function


    ''' <summary>
    ''' Lighter variant of GetAll. Each card gets an empty InfoFields list and
    ''' IsCreatedAfterFixRendering set to False, but its access-right headers are still loaded.
    ''' </summary>
    Public Function GetLazy(ByVal aEnquiryId As System.Nullable(Of Decimal)) As IQueryable(Of InfoCardFullDTO) Implements IEnquiryInfoCards.GetLazy
        Dim lDTOInfoCards As New List(Of InfoCardFullDTO)

        ' ToList loads all cards first, so the per-card GetHeaders lookups run after the query has
        ' finished reading.
        For Each lInfoCard As Model.EF.RndvEnIc In Session.Context.RndvEnIc.Where(Function(En) En.EN = aEnquiryId).ToList()
            Dim lDTOInfoCard As InfoCardFullDTO = InfoCardAssembler.MapToFull(lInfoCard)
            lDTOInfoCard.IsCreatedAfterFixRendering = False
            lDTOInfoCard.InfoFields = New List(Of InfoFieldFullDTO)

            lDTOInfoCard.AccessRights = AccessRights.GetHeaders(aEnquiryId, lDTOInfoCard.ID, lDTOInfoCard.InfoCardNodeNumber)
            lDTOInfoCards.Add(lDTOInfoCard)
        Next

        MyBase.PopulateAdditionalProperties(lDTOInfoCards)

        Return lDTOInfoCards.AsQueryable
    End Function

    Public Function GetAll(ByVal aEnquiryId As System.Nullable(Of Decimal)) As IQueryable(Of InfoCardFullDTO) Implements IEnquiryInfoCards.GetAll
        Dim lDTOInfoCards As New List(Of InfoCardFullDTO)

        For Each lInfoCard As Model.EF.RndvEnIc In Me.Session.Context.RndvEnIc.Where(Function(enic) enic.EN = aEnquiryId).Distinct().ToList()
            Dim lDTOInfoCard As InfoCardFullDTO
            lDTOInfoCard = InfoCardAssembler.MapToFull(lInfoCard)

            ' The fix-rendering flag comes from the card's info profile effective date, not from
            ' the card itself.
            lDTOInfoCard.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lDTOInfoCard.IpEffectiveDateTime)
            lDTOInfoCard.InfoFields = EnquiryInfoField.GetInfoFields(lInfoCard)
            lDTOInfoCard.AccessRights = AccessRights.GetHeaders(aEnquiryId, lDTOInfoCard.ID, lDTOInfoCard.InfoCardNodeNumber)

            lDTOInfoCards.Add(lDTOInfoCard)
        Next

        ' PopulateAdditionalProperties runs once over the whole list, after every card is mapped
        ' and before value lists are filled.
        MyBase.PopulateAdditionalProperties(lDTOInfoCards)

        For Each lInfoCard As InfoCardFullDTO In lDTOInfoCards
            ' FillValueList needs a List, so the InfoFields assigned above must be a List(Of
            ' InfoFieldFullDTO) at runtime. Otherwise the cast throws InvalidCastException.
            FillValueList(CType(lInfoCard.InfoFields, List(Of InfoFieldFullDTO)))
        Next

        Return lDTOInfoCards.AsQueryable
    End Function


    Public Function GetInfoFieldsOfInfoCard(aInfoCardId As Decimal, aInfoCardNode As Decimal, aEnquiryId As Decimal) As IEnumerable(Of InfoFieldDTO) Implements IEnquiryInfoCards.GetInfoFieldsOfInfoCard
        ' Finds the card by enquiry, card id and node, then lets the shared EnquiryInfoField
        ' helper build its field DTOs.
        Dim lIC As Model.EF.RndvEnIc = Session.Context.RndvEnIc.FindFast(Session.Context, aEnquiryId, aInfoCardId, aInfoCardNode)
        Return EnquiryInfoField.GetInfoFields(lIC)
    End Function

    ''' <summary>
    ''' Makes the card's stored info fields match aInfoFields. New entries are created with fresh
    ''' node numbers, existing entries are copied onto their rows, and every stored field not
    ''' matched by the list gets a delete event. An empty list therefore marks all of the card's
    ''' fields for deletion. The same list is returned, with the new node numbers written into it.
    ''' </summary>
    Public Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO), aInfoCardId As Decimal, aInfoCardNode As Decimal, aEnquiryId As Decimal) As List(Of InfoFieldDTO) Implements IEnquiryInfoCards.UpdateInfoFields
        Dim lInfoCard As Model.EF.RndvEnIc = Session.Context.RndvEnIc.FindFast(Session.Context, aEnquiryId, aInfoCardId, aInfoCardNode)

        Dim lDbInfoFields As List(Of Model.EF.RndvEnIi) = lInfoCard.RndvEnIi().ToList()

        Dim lMaxSeq As Integer = 0

        If lDbInfoFields.Any() Then
            ' The highest stored IINODE is the base for new node numbers. Convert.ToInt32 throws
            ' OverflowException if it is outside the Integer range. With no stored fields the base
            ' stays 0.
            lMaxSeq = Convert.ToInt32(lDbInfoFields.Max(Function(x) x.IINODE))
        End If


        Dim lHandledInfoFieldNodes As New List(Of Model.EF.RndvEnIi)

        For Each lInfoField As InfoFieldDTO In aInfoFields

            If lInfoField.IsNewEntity Then
                ' Each new field advances the base by 1000000. For example, with stored nodes
                ' 1000000 and 2000000, two new fields get 3000000 and 4000000. The number is
                ' written back into the DTO so the caller learns the node it was given.
                lMaxSeq += 1000000
                CreateNewInfoField(aEnquiryId, aInfoCardId, aInfoCardNode, lInfoField, lMaxSeq)
                lInfoField.InfoFieldNodeNumber = lMaxSeq
            Else
                UpdateInfoField(lInfoField, aEnquiryId, aInfoCardId, aInfoCardNode, Convert.ToDecimal(lInfoField.InfoFieldNodeNumber, Globalization.CultureInfo.InvariantCulture))
                ' A stored row counts as kept only when both II and IINODE match. Rows created in
                ' this call are not in lDbInfoFields, which was loaded before the loop, so they
                ' can never be deleted here.
                Dim lCurrentInfoField As Model.EF.RndvEnIi = lDbInfoFields.FirstOrDefault(Function(x) x.II = lInfoField.ID AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber)
                If lCurrentInfoField IsNot Nothing Then
                    lHandledInfoFieldNodes.Add(lCurrentInfoField)
                End If
            End If
        Next

        ' Exactly one InfoFieldUpdated event is raised per call on the card, even when the list is
        ' empty.
        Me.InsertEvent(lInfoCard, Global.RnD.Common.Enums.EventType.InfoFieldUpdated)

        ' The handled rows are the same object instances taken from lDbInfoFields, so Except
        ' removes them by reference and leaves only the unmatched stored rows.
        Dim lInfoFieldNodesToDelete As IEnumerable(Of Model.EF.RndvEnIi) = lDbInfoFields.Except(lHandledInfoFieldNodes)

        If lInfoFieldNodesToDelete.Any() Then
            DeleteInfoFields(lInfoFieldNodesToDelete)
        End If

        Return aInfoFields
    End Function

    Private Sub DeleteInfoFields(aInfoFieldsToDelete As IEnumerable(Of Model.EF.RndvEnIi))
        ' Each field is deleted only by raising a DeleteInfoField event on it; nothing is removed
        ' from the context here.
        For Each lInfoFieldToDelete As Model.EF.RndvEnIi In aInfoFieldsToDelete
            Me.InsertEvent(lInfoFieldToDelete, Global.RnD.Common.Enums.EventType.DeleteInfoField)
        Next
    End Sub


    ''' <summary>
    ''' Builds a minimal card stub carrying only the key and SpreadSheet. It also builds an RndvIpIe
    ''' that only holds the field's position and display settings; this method does not add that
    ''' object to the context. InfoFields.CreateInfoField then creates the field under the given
    ''' node.
    ''' </summary>
    Private Sub CreateNewInfoField(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoField As InfoFieldDTO, aInfoFieldNode As Decimal)
        Dim lEnic As Model.EF.RndvEnIc = Session.Context.RndvEnIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)

        Dim lInfoCardStub As New Stubs.InfoCardStub
        lInfoCardStub.ParentId = aParentId
        lInfoCardStub.ID = aInfoCardId
        lInfoCardStub.NodeNumber = aInfoCardNode

        lInfoCardStub.SpreadSheet = aInfoField.SpreadSheet

        ' aInfoField.ID with its ObjectVersion must identify an existing definition, because its
        ' SHORT_DESC and VERSION are read for the history text below.
        Dim lInfoFieldDefinition As Model.EF.RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aInfoField.ID, aInfoField.ObjectVersion)
        Dim lEnicIe As Model.EF.RndvIpIe = New Model.EF.RndvIpIe
        lEnicIe.IE = Convert.ToDecimal(aInfoField.ID, Globalization.CultureInfo.InvariantCulture)
        lEnicIe.POS_X = aInfoField.PositionX
        lEnicIe.POS_Y = aInfoField.PositionY
        lEnicIe.IS_PROTECTED = aInfoField.IsProtected
        lEnicIe.MANDATORY = aInfoField.IsMandatory
        lEnicIe.HIDDEN = aInfoField.IsHidden
        lEnicIe.DSP_TITLE = aInfoField.DisplayTitle
        lEnicIe.DSP_ROWS = aInfoField.DisplayRows
        lEnicIe.DSP_LEN = aInfoField.DisplayLength
        lEnicIe.IDENTIFIER = aInfoField.Identifier

        ' The RndvObjects row for the InfoField object type comes from the session cache rather
        ' than a fresh query.
        Dim lInfoFieldRndvObject As Model.EF.RndvObjects = Me.Session.Cache.GetRndvObjects(Common.Enums.ObjectType.InfoField, Session.Context)

        InfoFields.CreateInfoField(lInfoCardStub, lInfoFieldDefinition, lEnicIe, Convert.ToInt32(aInfoFieldNode), lInfoFieldRndvObject, Convert.ToDecimal(aInfoField.ObjectVersion, Globalization.CultureInfo.InvariantCulture))

        ' The history entry goes on the enquiry card, not on the enquiry. CreateNewInfoField is
        ' private and called only from UpdateInfoFields.
        History.AddHistoryToEntity(lEnic, Common.Enums.What.SSAdded.GetDescription(),
                String.Format("Info Field of Info Field Definition '{0}' and version {1} added manually on ", lInfoFieldDefinition.SHORT_DESC, lInfoFieldDefinition.VERSION),
                                   "InfoField manually added.")
    End Sub

    Private Sub UpdateInfoField(aInfoField As InfoFieldDTO, aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoFieldNodeNumber As Decimal)
        ' Finds the stored field by its four-part key and copies the DTO's values onto that
        ' tracked entity. The change is saved when the context is saved.
        Dim lInfoFieldToUpdate As Model.EF.RndvEnIi = Session.Context.RndvEnIi.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode, aInfoFieldNodeNumber)
        EnquiryInfoFieldAssembler.Map(aInfoField, lInfoFieldToUpdate)

    End Sub
#End Region

#Region " Functions "

    Private Function InitEnquiryInfoDetails(aInitializer As Stubs.InitializerStub,
                                         ByVal aModifyFlag As Common.Enums.ModifyFlag) As List(Of Stubs.InfoCardStub)
        Dim lToday As DateTimeOffset = If(aInitializer.ReferenceDate.HasValue, aInitializer.ReferenceDate.Value, TimeZone.ClientTimeZoneNow)
        ' Template and TemplateVersion must have values, because .Value throws
        ' InvalidOperationException on an empty Nullable. The active FR version may differ from
        ' the requested TemplateVersion.
        Dim lApprovedFR As Decimal = VersionValidator.GetActiveVersion(Of Model.EF.RndvFr)(aInitializer.Template.Value, aInitializer.TemplateVersion.Value, aInitializer.Context)

        ' Only the profiles of the active FR version and the initializer's context are used,
        ' ordered by SEQ, so the stubs go to InitInfoDetails in sequence order.
        Dim lInfoProfiles As List(Of Model.EF.RndvFrIp) = Session.Context.RndvFrIp.Where(Function(lFrIp) lFrIp.FR = aInitializer.Template AndAlso lFrIp.FR_VERSION = lApprovedFR AndAlso lFrIp.CONTEXT = aInitializer.Context).OrderBy(Function(lFrIp) lFrIp.SEQ).ToList()

        Dim lInfoCardsToAdd As New List(Of KeyValuePair(Of Stubs.InfoCardStub, IEntity))

        For Each lInfoProfile As Model.EF.RndvFrIp In lInfoProfiles
            Dim lStub As New Stubs.InfoCardStub
            lStub.ParentShortDescription = aInitializer.ShortDescription
            lStub.ParentId = Convert.ToDecimal(aInitializer.EnquiryId, System.Globalization.CultureInfo.InvariantCulture)
            lStub.ID = lInfoProfile.IP
            lStub.InfoProfileVersion = lInfoProfile.IP_VERSION
            ' The profile's schedule and frequency state is copied onto each stub as-is.
            lStub.LastCount = lInfoProfile.LAST_CNT
            lStub.LastScheduled = lInfoProfile.LAST_SCHED
            lStub.LastValue = lInfoProfile.LAST_VAL
            lStub.FrequencyType = lInfoProfile.FREQ_TP
            lStub.FrequencyUnit = lInfoProfile.FREQ_UNIT
            lStub.FrequencyValue = lInfoProfile.FREQ_VAL
            lStub.InvertFrequency = lInfoProfile.INVERT_FREQ
            lStub.Sequence = lInfoProfile.SEQ
            lStub.ParentTemplate = aInitializer.Template.Value
            lStub.ParentTemplateVersion = aInitializer.TemplateVersion.Value
            ' The template profile's own IMG_LINK is used when set. Otherwise it falls back to the
            ' linked RndvIp's IMG_LINK. If neither exists, ImageLink stays unset.
            If (lInfoProfile.IMG_LINK Is Nothing) Then
                Dim lFrIp As Model.EF.RndvIp = New NavigableRndvFrIp(Session, lInfoProfile, True).RndvIp
                If (lFrIp IsNot Nothing) Then
                    lStub.ImageLink = lFrIp.IMG_LINK
                End If

            Else
                lStub.ImageLink = lInfoProfile.IMG_LINK
            End If

            lStub.ParentContext = aInitializer.Context

            ' Each stub is paired with the RndvFrIp row it came from.
            lInfoCardsToAdd.Add(New KeyValuePair(Of Stubs.InfoCardStub, IEntity)(lStub, lInfoProfile))
        Next

        ' Unlike CreateAndAddInfoCards, this call passes ObjectType.EnquiryInfoCard by name.
        Return InitInfoDetails(lInfoCardsToAdd, True, lToday, Common.Enums.ObjectType.EnquiryInfoCard, Convert.ToDecimal(aInitializer.EnquiryId, Globalization.CultureInfo.InvariantCulture), aModifyFlag).ToList()
    End Function


    ''' <summary>
    ''' Check if the ip's are configured in the fixrendering compared with the desired ip's
    ''' </summary>
    Private Function areConfigured(aFr As Decimal, aFrVersion As Decimal, aInfoProfilesToAdd As List(Of GenericDTOKeys)) As Boolean
        ' Only profiles of the given FR and version with Manual frequency count as configured.
        Dim lFrPjIps As List(Of Model.EF.RndvFrIp) = Session.Context.RndvFrIp.Where(Function(x) x.FR = aFr AndAlso x.FR_VERSION = aFrVersion AndAlso x.FREQ_TP = Common.Enums.FrequencyType.Manual).ToList()

        ' Every requested ID must appear among those profiles. An empty request list returns True,
        ' because All is true on an empty sequence.
        Return aInfoProfilesToAdd.All(Function(lInfoProfile) lFrPjIps.Any(Function(x) x.IP = lInfoProfile.ID))
    End Function


#End Region


#Region " Read Only Props "

    ''' <summary>
    ''' Like the other properties in this region, it is created on first access and then reused for
    ''' the lifetime of this object.
    ''' </summary>
    Public ReadOnly Property InfoCardAssembler As EnquiryInfoCardAssembler
        Get
            If _mInfoCardAssembler Is Nothing Then _mInfoCardAssembler = New EnquiryInfoCardAssembler
            Return _mInfoCardAssembler
        End Get
    End Property

    Private ReadOnly Property TimeZone As TimeZone
        Get
            If _mTimeZone Is Nothing Then _mTimeZone = New TimeZone(Session)
            Return _mTimeZone
        End Get
    End Property

    Public ReadOnly Property EnquiryInfoFieldAssembler As EnquiryInfoFieldAssembler
        Get
            If _mEnquiryInfoFieldAssembler Is Nothing Then _mEnquiryInfoFieldAssembler = New EnquiryInfoFieldAssembler
            Return _mEnquiryInfoFieldAssembler
        End Get
    End Property

    ''' <summary>
    ''' Returns a different EnquiryInfoField instance from the private EnquiryInfoField property,
    ''' even though both are built from the same session.
    ''' </summary>
    Public ReadOnly Property Enquiry As EnquiryInfoField
        Get
            If _mEnquiryInfoFields Is Nothing Then _mEnquiryInfoFields = New EnquiryInfoField(Session)
            Return _mEnquiryInfoFields
        End Get
    End Property

    Private ReadOnly Property EnquiryInfoField As EnquiryInfoField
        Get
            If _mEnquiryInfoField Is Nothing Then _mEnquiryInfoField = New EnquiryInfoField(Session)
            Return _mEnquiryInfoField
        End Get
    End Property

    Public ReadOnly Property History As History
        Get
            If _mHistory Is Nothing Then _mHistory = New History(Session)
            Return _mHistory
        End Get
    End Property

    ''' <summary>
    ''' Supplies the GetHeaders lookups in GetAll and GetLazy and the default rights for newly added
    ''' cards.
    ''' </summary>
    Public ReadOnly Property AccessRights As EnquiryInfoCardAccessRights
        Get
            If _mEnquiryInfoCardAccesRights Is Nothing Then _mEnquiryInfoCardAccesRights = New EnquiryInfoCardAccessRights(Session)
            Return _mEnquiryInfoCardAccesRights
        End Get
    End Property

#End Region

End Class
