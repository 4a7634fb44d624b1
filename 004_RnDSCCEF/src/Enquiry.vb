' Creates and reads enquiry records and their dependent data. Create checks the frame number and
' company, resolves the frame's active version and fills context keys 1 to 5. CreateInternal then
' allocates a new id, and CreateEnquiryRecord builds the RndvEn entity with defaults, adds it to
' the session context, maps it to a full DTO and adds attributes and info cards through
' CreateAdditionalObjects. The read methods map stored enquiries to header, full or lazy DTOs, and
' list queries and counts are delegated to DynamicQueryHelper. Helpers for the assembler, time
' zone, info cards, info fields, access rights and attributes are built on first use and share
' this object's session.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SCC.Enquiry
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports logManager = LorriVio.Logger.LogManager

Public Class Enquiry
    Inherits BusinessObject
    Implements IEnquiry

    ''' <summary>
    ''' Shared by all instances, so one logger serves every Enquiry object.
    ''' </summary>
    Private Shared ReadOnly Log As LorriVio.Logger.ILog = logManager.GetLogger(GetType(Enquiry))

    ''' <summary>
    ''' Each helper field below stays Nothing until its property first builds it with the current
    ''' session. That instance is then reused for the life of this object.
    ''' </summary>
    Private mDynamicQuery As DynamicQueryHelper
    Private mAssembler As EnquiryAssembler = Nothing
    Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
    Private mEnquiryInfoCards As IEnquiryInfoCards = Nothing
    Private mEnquiryInfoFields As IEnquiryInfoField = Nothing
    Private mEnquiryAccessRights As IEnquiryAccessRights = Nothing
    Private mEnquiryAttributes As IEnquiryAttributes = Nothing

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public ReadOnly Property Assembler As EnquiryAssembler
        Get
            If (mAssembler Is Nothing) Then
                mAssembler = New EnquiryAssembler()
            End If
            Return mAssembler
        End Get
    End Property

    ''' <summary>
    ''' Builds a predicate that matches one enquiry by its EN id. GetCount wraps it as a delegate so
    ''' the query helper can combine one predicate per scanned id.
    ''' </summary>
    Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of RndvEn, Boolean))
        Return Function(x) x.EN = aScannedElement
    End Function

    Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Me.Session)
            End If

            Return mTimeZone
        End Get
    End Property

    Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
        Get
            If (mDynamicQuery Is Nothing) Then
                mDynamicQuery = New DynamicQueryHelper(Me.Session)
            End If
            Return mDynamicQuery
        End Get
    End Property

    Private ReadOnly Property EnquiryInfoCards() As EnquiryInfoCards
        Get
            If mEnquiryInfoCards Is Nothing Then
                mEnquiryInfoCards = New EnquiryInfoCards(Me.Session)
            End If

            Return mEnquiryInfoCards
        End Get
    End Property

    Private ReadOnly Property EnquiryInfoFields() As EnquiryInfoField
        Get
            If mEnquiryInfoFields Is Nothing Then
                mEnquiryInfoFields = New EnquiryInfoField(Me.Session)
            End If

            Return mEnquiryInfoFields
        End Get
    End Property

    Private ReadOnly Property AccessRights() As EnquiryAccessRights
        Get
            If mEnquiryAccessRights Is Nothing Then
                mEnquiryAccessRights = New EnquiryAccessRights(Me.Session)
            End If

            Return mEnquiryAccessRights
        End Get
    End Property

    ''' <summary>
    ''' Overridable, so a derived class can return a different attributes helper. Creation, read and
    ''' update all reach attributes only through this property.
    ''' </summary>
    Friend Overridable ReadOnly Property Attributes() As EnquiryAttributes
        Get
            If mEnquiryAttributes Is Nothing Then
                mEnquiryAttributes = New EnquiryAttributes(Me.Session)
            End If
            Return mEnquiryAttributes
        End Get
    End Property

    ''' <summary>
    ''' Loads the frame for the template, version and context in aParams. It also loads the
    ''' specification whose id and version match the creation object; this is Nothing when no row
    ''' matches. The empty DTO created first is replaced by the result of CreateEnquiryRecord.
    ''' </summary>
    Private Function CreateInternal(ByVal aParams As InitializerStub, ByVal aCreationObject As CreateEnquiryDTO, Optional ByVal aInfoCards As ICollection(Of InfoCardStub) = Nothing) As EnquiryFullDTO
        Dim lEnquiryFull = New EnquiryFullDTO()

        Dim lFrame = Me.Session.Context.RndvFr.FindFast(Me.Session.Context, aParams.Template, aParams.TemplateVersion, aParams.Context)
        Dim lSpecification = Me.Session.Context.RndvSp.FirstOrDefault(Function(sp) sp.SP = aCreationObject.SpecificationID _
                                                                     AndAlso sp.SP_VERSION = aCreationObject.SpecificationVersion)
        ' The id has to be written into aParams before CreateEnquiryRecord runs, because
        ' GetEnquiryRecord copies aParams.EnquiryId into EN.
        aParams.EnquiryId = Me.SequenceGenerator.GetSequence(Of RndvEn)()

        lEnquiryFull = Me.CreateEnquiryRecord(aParams, lFrame, lSpecification, aCreationObject, aInfoCards)
        Return lEnquiryFull
    End Function

    Private Function CreateEnquiryRecord(ByVal aParams As InitializerStub, ByVal aFrame As RndvFr, ByVal aSpecification As RndvSp,
                                  ByVal aCreationObject As CreateEnquiryDTO,
                                  Optional ByVal aInfoCards As ICollection(Of InfoCardStub) = Nothing) As EnquiryFullDTO
        Dim lNewDto = New EnquiryFullDTO()

        Dim lNewEnquiry = New RndvEn()
        ' GetEnquiryRecord returns a new entity, so the instance created on the line above is
        ' discarded.
        lNewEnquiry = GetEnquiryRecord(aParams, aFrame)
        lNewEnquiry.SP = aCreationObject.SpecificationID
        lNewEnquiry.SP_VERSION = aCreationObject.SpecificationVersion
        ' The EnquiryCreated event is recorded here, before WHAT, SUPPLIER_ID and DESCRIPTION are
        ' assigned below.
        InsertEvent(lNewEnquiry, EventType.EnquiryCreated)

        lNewEnquiry.WHAT = Common.Enums.What.Enquiry.GetDescription
        lNewEnquiry.SUPPLIER_ID = aCreationObject.CompanyID
        lNewEnquiry.DESCRIPTION = "dummy desc"

        ' The entity is only added to the context's tracked set here. Building the DTO below does
        ' not depend on it being stored.
        Me.Session.Context.RndvEn.Add(lNewEnquiry)

        ' Mapping takes two steps, entity to header DTO and then header DTO to full DTO, so both
        ' views share the same header fields.
        Dim lEnquiryHeaderDto = Me.Assembler.Map(lNewEnquiry)
        lNewDto = Me.Assembler.Map(lEnquiryHeaderDto)
        ' The creator gets Write access on the new enquiry, together with the default access
        ' rights list.
        lNewDto.AccessRight = AccessRight.Write
        lNewDto.AccessRights = Me.AccessRights.GetDefaultAccessRights().ToList()

        lNewDto = Me.CreateAdditionalObjects(lNewEnquiry, lNewDto, aSpecification, aCreationObject.ContextKeys, aParams, aInfoCards)

        Common.Utils.CheckNullable(lNewDto.ID)
        Return lNewDto
    End Function

    ''' <summary>
    ''' Fills Attributes and InfoCards on the DTO it receives and returns that same instance.
    ''' Attributes come from the enquiry, its frame and the context keys. When no info cards are
    ''' supplied, they are initialized from the template parameters with the AVP, info card, info
    ''' field and attachment modify flags combined into one value.
    ''' </summary>
    Private Function CreateAdditionalObjects(ByVal aEnquiry As RndvEn, ByVal aEnquiryDTO As EnquiryFullDTO, ByVal aSpecification As RndvSp, ByVal aContextKeys As List(Of ContextKeyDTO), ByVal aParams As InitializerStub, Optional ByVal aInfoCards As ICollection(Of InfoCardStub) = Nothing) As EnquiryFullDTO
        Dim lNewEnquiry = aEnquiryDTO
        lNewEnquiry.Attributes = Me.Attributes.AddAttributes(aEnquiry, aEnquiry.RndvFr, aContextKeys)

        'init enquiry info cards
        Dim lInfoCards As ICollection(Of InfoCardStub)
        If aInfoCards Is Nothing Then
            lInfoCards = Me.EnquiryInfoCards.InitializeDetails(aParams, ModifyFlag.ModifyAvp + ModifyFlag.ModifyInfoCards + ModifyFlag.ModifyInfoFields + ModifyFlag.ModifyAttachment)
        Else
            lInfoCards = aInfoCards
        End If
        ' Every card, including cards the caller supplied, gets the DTO's specification id and
        ' version as its parent template before the details are created. The caller's collection
        ' is therefore changed in place.
        For Each lInfoCard In lInfoCards
            lInfoCard.ParentTemplate = aEnquiryDTO.SpecificationID
            lInfoCard.ParentTemplateVersion = aEnquiryDTO.SpecificationVersion
        Next
        lNewEnquiry.InfoCards = Me.EnquiryInfoCards.CreateDetails(lInfoCards)

        Return lNewEnquiry
    End Function

    ''' <summary>
    ''' Builds a new entity from the allocated id and the template and version in aParams. The
    ''' creator is the session user and the creation time is "now" in the client's time zone.
    ''' Context and ALLOW_ANY_IP are copied from the frame. Defaults are applied last.
    ''' </summary>
    Private Function GetEnquiryRecord(ByVal aParams As InitializerStub, ByVal aFrame As RndvFr) As RndvEn
        Dim lNewEnquiry = New RndvEn()
        Dim lCurrentDate = Me.TimeZone.ClientTimeZoneNow()

        With lNewEnquiry
            .EN = aParams.EnquiryId
            .FR = aParams.Template
            .FR_VERSION = aParams.TemplateVersion
            .CREATED_BY = Me.Session.User.UserId
            .CREATED_ON = lCurrentDate
            .CONTEXT = aFrame.CONTEXT
            .ALLOW_ANY_IP = aFrame.ALLOW_ANY_IP
        End With

        SetEnquiryDefaultValues(lNewEnquiry)

        Return lNewEnquiry
    End Function

    ''' <summary>
    ''' Reads the cached enquiry object settings for the session context. LC is taken from the
    ''' default only when it is empty, while LOG_HS is always overwritten. New enquiries start with
    ''' ACTIVE undefined, SS 1000000 and frame plus specification modification allowed.
    ''' </summary>
    Private Sub SetEnquiryDefaultValues(ByVal aEnquiry As RndvEn)

        Dim lObjects = Me.Session.Cache.GetRndvObjects(ObjectType.Enquiry, Me.Session.Context)

        If Not aEnquiry.LC.HasValue Then
            aEnquiry.LC = lObjects.DEF_LC
        End If
        aEnquiry.LOG_HS = lObjects.LOG_HS

        ' Must run after LC has been defaulted above, because the current life cycle version is
        ' looked up for aEnquiry.LC.
        Dim lCurLCVersion = Me.Session.Cache.GetCurrentLifeCycleVersion(aEnquiry.LC, Me.Session.Context)
        aEnquiry.LC_VERSION = lCurLCVersion
        aEnquiry.ACTIVE = NullableBool.Undefined
        aEnquiry.SS = 1000000
        aEnquiry.ALLOW_MODIFY = AllowModify.ModifyFrame + AllowModify.ModifySpecification
    End Sub

    ''' <summary>
    ''' Finds the first active frame with the given value and context and throws
    ''' FrameWithContextNotActive when there is none. It then asks the version validator for the
    ''' active version of that frame id and returns the frame row for that version. For example, if
    ''' the matching row is version 2 and the validator reports 3, the version 3 row is returned.
    ''' </summary>
    Private Function GetValidatedFrame(ByVal aFrameValue As String, ByVal aFrameContext As Decimal) As RndvFr
        Dim lFrame = Me.Session.Context.RndvFr.Where(Function(lRndvFr) lRndvFr.FR_VALUE = aFrameValue AndAlso lRndvFr.CONTEXT = aFrameContext AndAlso lRndvFr.ACTIVE = NullableBool.True).Select(Function(lRndvFr) lRndvFr).FirstOrDefault()

        If lFrame Is Nothing Then
            Throw New BusinessException(GetTranslatedException("FrameWithContextNotActive"))
        End If

        Dim lVersion = lFrame.FR_VERSION
        Dim lFrameId = lFrame.FR

        If String.IsNullOrEmpty(aFrameValue) Then
            Throw New BusinessException(GetTranslatedException("FrameRequired"))
        End If

        Dim lActiveVersion = Me.VersionValidator.GetActiveVersion(Of RndvFr)(lFrameId, lVersion, aFrameContext)


        Dim lActiveVersionFrame = Me.Session.Context.RndvFr.FindFast(Me.Session.Context, lFrameId, lActiveVersion, aFrameContext)

        Return lActiveVersionFrame
    End Function

    ''' <summary>
    ''' Makes sure context keys with sequence 1 to 5 are present. An existing key gets its value
    ''' overwritten; a missing one is appended. The value is ContextKeyN, or a single space when
    ''' that is Nothing. For example, if only sequence 2 exists and ContextKey1 is "A", then key 2
    ''' becomes " ", key 1 is added as "A", and keys 3 to 5 are added as " ". An empty string is not
    ''' Nothing, so it is kept as it is. ContextKeys must not be Nothing.
    ''' </summary>
    Private Sub SetPpKeyValues(ByVal aCreationObject As CreateEnquiryDTO)

        If aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 1) IsNot Nothing Then
            aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 1).Value = If(aCreationObject.ContextKey1 IsNot Nothing, aCreationObject.ContextKey1, " ")
        Else
            aCreationObject.ContextKeys.Add(SetEmptyContextKey(1, If(aCreationObject.ContextKey1 IsNot Nothing, aCreationObject.ContextKey1, " ")))
        End If

        If aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 2) IsNot Nothing Then
            aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 2).Value = If(aCreationObject.ContextKey2 IsNot Nothing, aCreationObject.ContextKey2, " ")
        Else
            aCreationObject.ContextKeys.Add(SetEmptyContextKey(2, If(aCreationObject.ContextKey2 IsNot Nothing, aCreationObject.ContextKey2, " ")))
        End If

        If aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 3) IsNot Nothing Then
            aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 3).Value = If(aCreationObject.ContextKey3 IsNot Nothing, aCreationObject.ContextKey3, " ")
        Else
            aCreationObject.ContextKeys.Add(SetEmptyContextKey(3, If(aCreationObject.ContextKey3 IsNot Nothing, aCreationObject.ContextKey3, " ")))
        End If

        If aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 4) IsNot Nothing Then
            aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 4).Value = If(aCreationObject.ContextKey4 IsNot Nothing, aCreationObject.ContextKey4, " ")
        Else
            aCreationObject.ContextKeys.Add(SetEmptyContextKey(4, If(aCreationObject.ContextKey4 IsNot Nothing, aCreationObject.ContextKey4, " ")))
        End If

        If aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 5) IsNot Nothing Then
            aCreationObject.ContextKeys.FirstOrDefault(Function(context) context.Sequence = 5).Value = If(aCreationObject.ContextKey5 IsNot Nothing, aCreationObject.ContextKey5, " ")
        Else
            aCreationObject.ContextKeys.Add(SetEmptyContextKey(5, If(aCreationObject.ContextKey5 IsNot Nothing, aCreationObject.ContextKey5, " ")))
        End If
    End Sub

    ''' <summary>
    ''' Builds a context key DTO with the given sequence and value. The value is a single space when
    ''' none is passed.
    ''' </summary>
    Private Function SetEmptyContextKey(ByVal aIndex As Decimal, Optional ByVal aValue As String = " ") As ContextKeyDTO
        Dim lContextKey = New ContextKeyDTO()

        lContextKey.Sequence = aIndex
        lContextKey.Value = aValue

        Return lContextKey
    End Function

    ''' <summary>
    ''' Rejects a description that is empty or only whitespace. It then loads the tracked entity by
    ''' ID and copies the DTO's matching property values onto it with SetValues. When no entity is
    ''' found, nothing changes. ID.Value throws when ID has no value.
    ''' </summary>
    Private Sub UpdateEnquiry(ByVal aNewEnquiry As EnquiryFullDTO)
        If (String.IsNullOrEmpty(aNewEnquiry.Description) OrElse String.IsNullOrWhiteSpace(aNewEnquiry.Description)) Then
            Throw New BusinessException(GetTranslatedException("EmptyDescription"))
        End If

        Dim lOldEnquiry = Me.Session.Context.RndvEn.FindFast(Me.Session.Context, aNewEnquiry.ID.Value)

        If lOldEnquiry IsNot Nothing Then
            Dim lOldEnquiryDto = Me.Assembler.Map(aNewEnquiry)
            Me.Session.Context.Entry(lOldEnquiry).CurrentValues.SetValues(aNewEnquiry)
        End If
    End Sub

    ''' <summary>
    ''' Validation runs in a fixed order: frame number first, then company, then the frame lookup.
    ''' Each failure throws a translated BusinessException. The init parameters take the template,
    ''' version and context of the active frame version, not of the row matched by value.
    ''' SetPpKeyValues changes the caller's DTO. No info cards are passed, so they are initialized
    ''' from the template.
    ''' </summary>
    Public Function Create(aEnquiryObject As CreateEnquiryDTO) As EnquiryFullDTO Implements IEnquiry.Create
        If (String.IsNullOrEmpty(aEnquiryObject.FrameNumber)) Then
            Throw New BusinessException(GetTranslatedException("NoFrame"))
        End If

        If (String.IsNullOrEmpty(aEnquiryObject.CompanyID)) Then
            Throw New BusinessException(GetTranslatedException("NoCompany"))
        End If

        Dim lFrame = GetValidatedFrame(aEnquiryObject.FrameNumber, aEnquiryObject.Context)

        Log.InfoFormat("Creating enquiry with frameId: {0}", aEnquiryObject.FrameNumber)

        Dim lInitParams As New InitializerStub()
        lInitParams.Template = lFrame.FR
        lInitParams.TemplateVersion = lFrame.FR_VERSION
        lInitParams.Context = lFrame.CONTEXT

        SetPpKeyValues(aEnquiryObject)

        Dim lCreatedEnquiryDto = CreateInternal(lInitParams, aEnquiryObject)

        Return lCreatedEnquiryDto
    End Function

    ''' <summary>
    ''' When scanned ids are given, they become one scanning expression built from the per-id
    ''' predicate. Otherwise the expression stays Nothing. The filters and ordering are applied
    ''' through the entity-to-header mapping expression.
    ''' </summary>
    Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements() As Decimal) As Integer Implements IEnquiry.GetCount
        Dim lScanningExpression As Expression(Of Func(Of RndvEn, Boolean))
        Dim lSingleElement = New DynamicQueryHelper.FindSingleElementById(Of RndvEn, Decimal)(AddressOf FindSingleElementByIdImplementation)
        If (aScannedElements IsNot Nothing) Then
            lScanningExpression = DynamicQueryHelper.GetScanningExpression(Of RndvEn, Decimal)(aScannedElements, lSingleElement)
        End If
        Return DynamicQueryHelper.GetCount(Of RndvEn, EnquiryHeaderDTO)(aTaskFilters, EnquiryAssembler.RndvEn_HeaderDto, aOrderBy, lScanningExpression)
    End Function

    ''' <summary>
    ''' SingleOrDefault throws when more than one row has this EN. When there is none,
    ''' EnquiryNotFound is thrown. GetFull and GetLazy rely on this same check.
    ''' </summary>
    Public Function GetHeader(aEnquiryId As Decimal) As EnquiryHeaderDTO Implements IEnquiry.GetHeader
        Dim lEnquiry = Me.Session.Context.RndvEn.SingleOrDefault(Function(s) s.EN.Equals(aEnquiryId))
        If lEnquiry Is Nothing Then
            Throw New BusinessException(GetTranslatedException("EnquiryNotFound"))
        End If

        Dim lReturnData = New EnquiryHeaderDTO()

        lReturnData = Me.Assembler.Map(lEnquiry)

        SetContextInformations(lReturnData)
        Return lReturnData

    End Function

    Private Sub SetContextInformations(aReturnData As EnquiryHeaderDTO)

    End Sub

    ''' <summary>
    ''' Fills access rights and attributes from the stored enquiry. InfoCards is always an empty
    ''' list here; cards are read separately through GetEnquiryInfoCardsLazy.
    ''' </summary>
    Public Function GetFull(aEnquiryId As Decimal) As EnquiryFullDTO Implements IEnquiry.GetFull
        Dim lEnquiryHeader As EnquiryHeaderDTO = GetHeader(aEnquiryId)
        Dim lEnquiryFull As EnquiryFullDTO = Me.Assembler.Map(lEnquiryHeader)
        lEnquiryFull.AccessRights = Me.AccessRights.GetHeaders(lEnquiryHeader.ID).ToList()
        lEnquiryFull.Attributes = Me.Attributes.GetHeaders(lEnquiryHeader.ID)
        lEnquiryFull.InfoCards = New List(Of InfoCardFullDTO)()
        Return lEnquiryFull
    End Function

    ''' <summary>
    ''' Returns only the header fields. All three collections are empty lists rather than Nothing,
    ''' so callers can iterate them without null checks.
    ''' </summary>
    Public Function GetLazy(aEnquiryId As Decimal) As EnquiryFullDTO Implements IEnquiry.GetLazy
        Dim lEnquiryHeader As EnquiryHeaderDTO = GetHeader(aEnquiryId)
        Dim lEnquiryFull As EnquiryFullDTO = Me.Assembler.Map(lEnquiryHeader)
        lEnquiryFull.Attributes = New List(Of AttributeDTO)()
        lEnquiryFull.InfoCards = New List(Of InfoCardFullDTO)()
        lEnquiryFull.AccessRights = New List(Of AccessRightDTO)()

        Return lEnquiryFull
    End Function

    ''' <summary>
    ''' Passes Nothing as the scanning expression, so only the task filters, ordering and the skip
    ''' and take paging limit the result.
    ''' </summary>
    Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aEnquiryBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of EnquiryHeaderDTO) Implements IEnquiry.GetHeaders
        Return DynamicQueryHelper.GetHeaders(Of RndvEn, EnquiryHeaderDTO)(aTaskFilters, EnquiryAssembler.RndvEn_HeaderDto, aEnquiryBy, aSkip, aTake, Nothing)
    End Function

    ''' <summary>
    ''' Returns the query from the info card helper as is; it is not materialized here.
    ''' </summary>
    Public Function GetEnquiryInfoCardsLazy(aEnquiryId As Decimal) As IQueryable(Of InfoCardFullDTO) Implements IEnquiry.GetEnquiryInfoCardsLazy
        Return Me.EnquiryInfoCards.GetLazy(aEnquiryId)
    End Function

    Public Function GetEnquiryInfoFieldsLazy(aEnquiryId As Decimal, aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO) Implements IEnquiry.GetEnquiryInfoFieldsLazy
        Return Me.EnquiryInfoFields.GetLazy(aEnquiryId, aInfoCardNodeNumber)
    End Function

    ''' <summary>
    ''' Updates attributes, then info cards, then access rights. Both InfoCards collections must
    ''' actually be List instances, because CType to List throws InvalidCastException for any other
    ''' collection type.
    ''' </summary>
    Public Sub Update(aNewEnquiry As EnquiryFullDTO, aOldEnquiry As EnquiryFullDTO) Implements IEnquiry.Update
        Me.Attributes.UpdateAttributes(aNewEnquiry, aOldEnquiry)
        Me.EnquiryInfoCards.UpdateInfoCards(CType(aNewEnquiry.InfoCards, List(Of InfoCardFullDTO)), CType(aOldEnquiry.InfoCards, List(Of InfoCardFullDTO)), aNewEnquiry.ID, aNewEnquiry)
        Me.AccessRights.UpdateAccessRights(aNewEnquiry, aOldEnquiry)
    End Sub


    ''' <summary>
    ''' Throws when the enquiry is missing. It then reads the info profile links for the enquiry's
    ''' frame id and version, keeping only links whose frequency type is Always and skipping info
    ''' profile ids already added. For example, kept links to profiles 5, 5 and 7 yield two headers.
    ''' Each header is mapped from the info profile reached through a navigable wrapper.
    ''' </summary>
    Public Function GetConfiguredInfoProfiles(aEnquiryId As Decimal, Optional aVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO) Implements IEnquiry.GetConfiguredInfoProfiles
        Dim lEnquiry As RndvEn = Me.Session.Context.RndvEn.FindFast(Me.Session.Context, aEnquiryId)
        If lEnquiry Is Nothing Then
            Throw New BusinessException(GetTranslatedException("EnquiryNotFount"))
        End If
        Dim lNeededFrIps As List(Of RndvFrIp) = Me.Session.Context.RndvFrIp.Where(Function(x) x.FR = lEnquiry.FR AndAlso x.FR_VERSION = lEnquiry.FR_VERSION).ToList()
        Dim lResult As New List(Of InfoProfileHeaderDTO)
        For Each lFrIp As RndvFrIp In lNeededFrIps
            If lFrIp.FREQ_TP <> FrequencyType.Always Then
                Continue For
            End If

            If lResult.Any(Function(x) x.ID = lFrIp.IP) Then
                Continue For

            End If
            Dim lNewNavFrIp As New Navigable.NavigableRndvFrIp(Me.Session, lFrIp, True)
            Dim lIpHeaderDto As New InfoProfileHeaderDTO()
            CustomMapper.Map(lNewNavFrIp.RndvIp, lIpHeaderDto)
            lResult.Add(lIpHeaderDto)
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' The enquiry must exist, because its description is read without a null check. The new cards
    ''' use the enquiry id and that description as their short description.
    ''' </summary>
    Public Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aEnquiryId As Decimal, Optional aVersion As Decimal = 0) As AssignInfoCardResponseDTO Implements IEnquiry.AddInfoCards

        Dim lParams As New InitializerStub
        Dim lEnquiry = Me.Session.Context.RndvEn.FindFast(Me.Session.Context, aEnquiryId)
        lParams.EnquiryId = aEnquiryId
        lParams.ShortDescription = lEnquiry.DESCRIPTION
        Return Me.EnquiryInfoCards.CreateInfoCards(aInfoProfiles, lParams)
    End Function

    ''' <summary>
    ''' Deletion is passed straight to the info card helper.
    ''' </summary>
    Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements IEnquiry.DeleteInfoCard
        Me.EnquiryInfoCards.DeleteInfoCard(aInfoCard)
    End Sub

End Class
