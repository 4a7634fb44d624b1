' Reads, updates and creates the info cards of a plate and the info fields inside them, using the
' session's context to query RndvPlIc, RndvPlIi, RndvPltIp and RndvIp. It also fills in the
' plate-specific hooks that InfoCardBase calls. GetAll returns full card DTOs with their info
' fields and value lists, while GetLazy returns cards with empty child collections. Writes go
' through UpdateInfoCards, which applies attribute and access-right changes per card before
' handing both lists to the base update, and through UpdateInfoFields, which creates, maps and
' removes the fields of one card and records events. New cards come either from the plate type's
' profile links at initialization or from manually chosen info profiles; both paths produce
' InfoCardStub objects that AddEntity and UpdateEntity later turn into RndvPlIc rows.
Imports System.Data.Entity
Imports System.Runtime.InteropServices
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Interfaces.BusinessLayer
Imports RnD.Common.Interfaces.DTO
Imports RnD.Common.Interfaces.DTO.GUI
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security.Interfaces
Imports RnD.Common.Interfaces.Customizations

Namespace Plate

    ''' <summary>
    ''' Represent the actual InfoCards that appear in certain Plates
    ''' </summary>
    ''' <remarks>
    ''' An InfoCard is what a specific Plate is composed of and represents 
    ''' the location where data is stored in the Rnd Application for this particular Plate.
    ''' It represents the database design for the data that needs to be stored on a specific Plate,
    ''' and  often this design is defined by the Official Document Management of a Customer.
    ''' 
    ''' Internally we access data from InfoCards directly and Indirectly through the Formula Engine.
    ''' In the business layer we heavily rely on the Formula Engine to find, update or use data from the InfoCards.
    ''' Externally, the InfoCards can be accessed directly via the Api or the Formula Engine. In case of the Api the naming convention is as follows:
    ''' '/api/V1/Plates/1000/UPHA01' which fetches or updates data on Plate 1000 and InfoCard 'UPHA01'
    ''' </remarks>
    Public Class PlateInfoCards
        Inherits InfoCardBase
        Implements RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards

        ''' <summary>
        ''' Helper objects built from the same Session by the properties below on first access and
        ''' reused for the lifetime of this instance.
        ''' </summary>
        Private _mHistory As RnD.BusinessLayer.EF.History.History
        Private mPlateInfoCardAccessRights As PlateInfoCardAccessRights
        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
        Private mPlateInfoCardAttributes As PlateInfoCardAttributes
        ''' <summary>
        ''' Backs the overridden InfoFields property; declared as InfoFieldBase but only ever
        ''' assigned a PlateInfoField.
        ''' </summary>
        Private mPlateInfoFields As InfoFieldBase

#Region "Construction validate and initialize"

        ''' <summary>
        ''' Friend, so only code in this assembly can create the class; the session goes to the
        ''' base, which exposes it as Session for every query here.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Built on first use, so a call path that never writes history does not create the helper;
        ''' later reads return the same instance. AccessRights, TimeZone and Attributes below follow
        ''' the same pattern.
        ''' </summary>
        Private ReadOnly Property History As RnD.BusinessLayer.EF.History.History
            Get
                If _mHistory Is Nothing Then
                    _mHistory = New RnD.BusinessLayer.EF.History.History(Session)
                End If
                Return _mHistory
            End Get
        End Property

        Private ReadOnly Property AccessRights As PlateInfoCardAccessRights
            Get
                If mPlateInfoCardAccessRights Is Nothing Then
                    mPlateInfoCardAccessRights = New PlateInfoCardAccessRights(Session)
                End If
                Return mPlateInfoCardAccessRights
            End Get
        End Property

        ''' <summary>
        ''' Supplies the client-zone "now" used as the reference date when an initializer carries
        ''' none (InitPlateInfoDetails and CreateAndAddInfoCards).
        ''' </summary>
        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        ''' <summary>
        ''' Used for attribute updates in UpdateInfoCards, for populating attributes of new cards,
        ''' and for the comment-required check.
        ''' </summary>
        Private ReadOnly Property Attributes As PlateInfoCardAttributes
            Get
                If mPlateInfoCardAttributes Is Nothing Then
                    mPlateInfoCardAttributes = New PlateInfoCardAttributes(Session)
                End If
                Return mPlateInfoCardAttributes
            End Get
        End Property

#End Region

#Region "get"
        ''' <summary>
        ''' Get all InfoCards of a specific Plate
        ''' </summary>
        ''' <returns>InfoCard information</returns>
        ''' <remarks>When the Expression is used to filter, its execution order is critical!!</remarks>
        Public Function GetAll(ByVal aPlateID As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards.GetAll
            ' get all infocards for this plate (excluding prototype infocards and infocards assigned on header level)
            'ThreeState.Yes -> infoCard.IC is Nothing, these are generally for header infocards
            Dim lInfoCards As List(Of InfoCardFullDTO) =
                    (From lIC As RndvPlIc In Session.Context.RndvPlIc
                     Where lIC.PL = aPlateID AndAlso lIC.HIDDEN <> ThreeState.Yes
                     Order By lIC.ICNODE).Select(CustomMapper.RndvPlIc_FullDTO).ToList()
            'NOTE: it might be required to include also the prototype infocards e.g. for mandatory checks

            ' populate the additional properties, that are not populated automatically
            PopulateAdditionalProperties(lInfoCards)

            ' get all infofields for these infocards
            Dim lInfoFields As New List(Of InfoFieldFullDTO)
            ' HasMandatoryInfoFields is derived from the InfoFields already filled by the mapping
            ' and PopulateAdditionalProperties, so no extra query is made per card here.
            For Each lInfoCard In lInfoCards
                lInfoCard.HasMandatoryInfoFields = lInfoCard.InfoFields.Any(Function(x) x.IsMandatory = ThreeState.Yes)

                ' this is a PlateInfoCard
                If lInfoCard.InfoCardClass Is Nothing Then
                    ' Cards whose class came back empty get PlateInfoFieldClass ("PL") so callers
                    ' can always tell plate cards apart.
                    lInfoCard.InfoCardClass = PlateInfoFieldClass
                End If

                ' Fields of every card are gathered into one list so FillValueList runs once for
                ' the whole plate rather than once per card.
                lInfoFields.AddRange(lInfoCard.InfoFields.ToList())
            Next

            FillValueList(lInfoFields)

            ' The list is already materialized, so any further LINQ a caller applies runs in
            ' memory, not against the database.
            Return lInfoCards.AsQueryable()
        End Function

        ''' <summary>
        ''' Despite its name, aRequestId is compared with PL, so it is a plate id. Unlike GetAll,
        ''' this does not exclude HIDDEN cards and does not load info fields, access rights or
        ''' attributes.
        ''' </summary>
        Public Function GetLazy(ByVal aRequestId As Decimal?) As System.Linq.IQueryable(Of RnD.BusinessLayer.Interfaces.Model.InfoCardFullDTO) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards.GetLazy

            Dim lInfoCards = (From lIC As RndvPlIc In Session.Context.RndvPlIc
                              Where lIC.PL = aRequestId
                              Order By lIC.ICNODE).Select(CustomMapper.RndvPlIc_Dto).ToList()

            ' Icons are set for the whole list in one call before the per-card loop.
            PopulateInfoCardIcons(lInfoCards)

            For Each infoCardFullDTO In lInfoCards
                infoCardFullDTO.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(infoCardFullDTO.IpEffectiveDateTime)
                ' One existence query per card. The filter uses PL, IC and ICNODE because a card
                ' on a plate is identified by all three, not by its id alone.
                infoCardFullDTO.HasMandatoryInfoFields = (From lIi In Session.Context.RndvPlIi
                                                          Where lIi.MANDATORY = ThreeState.Yes _
                                                              AndAlso lIi.PL = infoCardFullDTO.ParentID _
                                                              AndAlso lIi.IC = infoCardFullDTO.ID _
                                                              AndAlso lIi.ICNODE = infoCardFullDTO.InfoCardNodeNumber).Any()
                ' Child collections are set to empty lists rather than left null, so callers can
                ' iterate them before loading them separately.
                infoCardFullDTO.InfoFields = New List(Of InfoFieldFullDTO)()
                infoCardFullDTO.AccessRights = New List(Of AccessRightDTO)
                infoCardFullDTO.Attributes = New List(Of AttributeDTO)
                If infoCardFullDTO.InfoCardClass Is Nothing Then
                    infoCardFullDTO.InfoCardClass = PlateInfoFieldClass
                End If
            Next

            Return lInfoCards.AsQueryable()
        End Function
#End Region

        ''' <summary>
        ''' Executes the update of the infocards. First updates the current infocard and then updates the IcAus if needed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shadows Sub UpdateInfoCards(aNewInfoCardDTOs As List(Of InfoCardFullDTO), aOldInfoCardDTOs As List(Of InfoCardFullDTO), aParentId As Decimal?, aParent As IHasInfoCards) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards.UpdateInfoCards
            ' New and old lists are paired by index, so both must have the same length and order;
            ' a shorter old list raises an index-out-of-range exception.
            For i As Integer = 0 To aNewInfoCardDTOs.Count - 1
                ' The tracked card is located by plate, card id and node number taken from the new
                ' DTO; it is the target for both attribute and access-right updates.
                Dim lInfoCard As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aNewInfoCardDTOs(i).ParentID, aNewInfoCardDTOs(i).ID, aNewInfoCardDTOs(i).InfoCardNodeNumber)

                'update attributes
                If Not (aNewInfoCardDTOs(i).Attributes Is Nothing Or aOldInfoCardDTOs(i).Attributes Is Nothing) Then
                    ' Attribute changes are applied only when both the new and the old DTO carry a
                    ' list; a null list on either side leaves that card's attributes untouched.
                    Attributes.Update(aNewInfoCardDTOs(i).Attributes.ToList(), aOldInfoCardDTOs(i).Attributes.ToList(), lInfoCard)
                End If

                'update access rights
                If Not (aNewInfoCardDTOs(i).AccessRights Is Nothing OrElse aOldInfoCardDTOs(i).AccessRights Is Nothing) Then
                    AccessRights.Update(aNewInfoCardDTOs(i).AccessRights.ToList(), aOldInfoCardDTOs(i).AccessRights.ToList(), lInfoCard)
                End If
            Next

            ' The base update runs only after every card's attributes and access rights have been
            ' processed.
            MyBase.UpdateInfoCards(aNewInfoCardDTOs, aOldInfoCardDTOs, aParentId, aParent)
        End Sub


#Region "infocardschecks"
        Public Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aPlateId As Decimal) As IEnumerable(Of InfoFieldDTO) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards.GetInfoFieldsOfInfoCard
            ' The plate id is the first key for FindFast, ahead of card id and node, matching the
            ' lookups elsewhere in this class.
            Dim lPlateInfoCard As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aPlateId, aInfoCardId, aInfoCardNode)
            Return GetInfoFields(lPlateInfoCard)
        End Function

#End Region


#Region "Update"
        Public Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO), aInfoCardId As Decimal, aInfoCardNode As Decimal, aParentId As Decimal) As List(Of InfoFieldDTO) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards.UpdateInfoFields
            Dim lPlateInfoCard As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)

            ' A protected card is rejected before anything is created, changed or removed.
            If lPlateInfoCard.IS_PROTECTED = ThreeState.Yes Then
                Throw New BusinessException(GetTranslatedException("InfoCardProtected"))
            End If

            'Is any InfoField Modified?

            Dim lInfoFieldsModified As Boolean = False

            ' The existing fields are snapshotted before any new field is created, so fields added
            ' in this call are never in the deletion comparison below.
            Dim lExistingInfoFields = lPlateInfoCard.RndvPlIi.ToList()

            'Temp max nodenumber
            Dim lNodenumber As Decimal = Nothing
            ' A Decimal set to Nothing is 0 in VB, so on a card with no fields the first new node
            ' is 1000000. With existing nodes up to 3000000, two new fields get 4000000 and
            ' 5000000.
            If lExistingInfoFields.Any() Then
                lNodenumber = lExistingInfoFields.Max(Function(x) x.IINODE)
            End If

            Dim lNewInfoFields As New List(Of RndvPlIi)
            For Each lInfoField In aInfoFields

                If lInfoField.IsNewEntity Then
                    lNodenumber = lNodenumber + 1000000  'New Node number passes MaxCounter
                    CreateNewInfoField(aParentId, aInfoCardId, aInfoCardNode, lInfoField, lNodenumber)
                    ' The assigned node number is written back to the request DTO, so the returned
                    ' list tells the caller where each new field went.
                    lInfoField.InfoFieldNodeNumber = lNodenumber
                Else

                    ' The flag accumulates across the loop: once any field reports a display
                    ' change it stays True.
                    lInfoFieldsModified = UpdateInfoField(lInfoField, aParentId, aInfoCardId, aInfoCardNode, lInfoField.ID, lInfoField.InfoFieldNodeNumber) Or lInfoFieldsModified
                    ' Existing fields matched by II and IINODE are kept out of the deletion set.
                    ' ID and InfoFieldNodeNumber must have values here, or .Value throws.
                    Dim infoField = lExistingInfoFields.Where(Function(x) x.II = lInfoField.ID.Value AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber.Value).FirstOrDefault()
                    If infoField IsNot Nothing Then
                        lNewInfoFields.Add(infoField)
                    End If
                End If
            Next

            ' An InsertPlateInfoFields event is recorded on every call, even when no field was
            ' new; the update event follows only when some display property changed.
            InsertEvent(lPlateInfoCard, EventType.InsertPlateInfoFields)

            If lInfoFieldsModified Then
                InsertEvent(lPlateInfoCard, EventType.UpdatePlateInfoFields)
            End If

            ' Fields present before the call but absent from the request are removed. For example,
            ' existing A, B and C with a request sending A and C leaves B for deletion. Except
            ' compares the same entity instances taken from the snapshot.
            Dim lInfoFieldsToDelete = lExistingInfoFields.Except(lNewInfoFields)


            If lInfoFieldsToDelete.Any() Then
                ' Removal here is expressed as one DeletePlateInfoFields event per field, each
                ' carrying the field's IE_VERSION.
                DeleteInfoFields(lInfoFieldsToDelete)
            End If


            ' The same list instance that was passed in is returned, now carrying node numbers for
            ' the new fields.
            Return aInfoFields
        End Function

        Private Sub DeleteInfoFields(lInfoFieldsToDelete As IEnumerable(Of RndvPlIi))
            For Each infoField As RndvPlIi In lInfoFieldsToDelete
                InsertEvent(infoField, EventType.DeletePlateInfoFields,
                                New CustomKeyValuePair(Of String, Object) With {
                                                .Key = "IE_VERSION",
                                                .Value = infoField.IE_VERSION})
            Next
        End Sub

        Private Sub CreateNewInfoField(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, lInfoField As InfoFieldDTO, lInfoFieldNode As Decimal)

            ' The card entity is fetched only so the history entry below can be attached to it.
            Dim lPlateInfoCard As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
            ' The stub identifies the parent card by plate, card id and node, and it carries the
            ' field's SpreadSheet content.
            Dim lInfoCardStub As New Stubs.InfoCardStub()
            lInfoCardStub.ParentId = aParentId
            lInfoCardStub.ID = aInfoCardId
            lInfoCardStub.NodeNumber = aInfoCardNode
            lInfoCardStub.SpreadSheet = lInfoField.SpreadSheet


            ' The definition is looked up by the field id and its ObjectVersion; its SHORT_DESC
            ' and VERSION also feed the history text.
            Dim lInfoFieldDefinition As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, lInfoField.ID, lInfoField.ObjectVersion)
            ' This unsaved RndvIpIe only carries the layout and flag settings from the DTO into
            ' CreateInfoField, acting as the defaults for the new field.
            Dim lInfoFieldStubWithDefaultValues As New RndvIpIe()
            With lInfoFieldStubWithDefaultValues
                .IE = lInfoField.ID.Value
                .POS_X = lInfoField.PositionX
                .POS_Y = lInfoField.PositionY
                .IS_PROTECTED = lInfoField.IsProtected
                .MANDATORY = lInfoField.IsMandatory
                .HIDDEN = lInfoField.IsHidden
                .DSP_TITLE = lInfoField.DisplayTitle
                .DSP_ROWS = lInfoField.DisplayRows
                .DSP_LEN = lInfoField.DisplayLength
                .IDENTIFIER = lInfoField.Identifier
            End With

            ' Cached RndvObjects entry for ObjectType.PlateInfoField, passed on to
            ' CreateInfoField.
            Dim lInfoFieldsPFId As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.PlateInfoField, Session.Context)

            ' Convert.ToInt32 throws an OverflowException above Int32.MaxValue. In steps of
            ' 1000000 from 0 that allows 2147 new nodes (2147000000); the 2148th would be
            ' 2148000000 and overflow.
            InfoFields.CreateInfoField(lInfoCardStub, lInfoFieldDefinition, lInfoFieldStubWithDefaultValues,
                                           Convert.ToInt32(lInfoFieldNode),
                                           lInfoFieldsPFId, lInfoField.ObjectVersion.Value)

            History.AddHistoryToEntity(lPlateInfoCard, RnD.Common.Enums.What.AddInfoFieldManually.GetDescription(), $"Info Field of Info Field Definition '{lInfoFieldDefinition.SHORT_DESC}' with version {lInfoFieldDefinition.VERSION} added manually on ", "InfoField manually added.")

        End Sub


        Private Function UpdateInfoField(aInfoField As RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?) As Boolean
            ' The tracked RndvPlIi is found by all five keys: plate, card, card node, field and
            ' field node.
            Dim lInfoFieldEF As RndvPlIi = Session.Context.RndvPlIi.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode, aInfoFieldId, aInfoFieldNodeNumber)
            Return MapInfoField(aInfoField, lInfoFieldEF)
        End Function

        ''' <summary>
        ''' Maps the information of the source(InfoCardFieldDTO) to the destination(InfoCardField) object. The Destination object is not Saved to DB!!
        ''' </summary>
        ''' <param name="aSource"></param>
        ''' <param name="aDestination"></param>
        ''' <returns>TRUE IF INFOFIELD IS MODIFIED.</returns>
        ''' <remarks></remarks>
        Private Overloads Function MapInfoField(aSource As InfoFieldDTO, aDestination As RndvPlIi) As Boolean
            ' A missing source is a caller error, so this throws instead of returning False.
            If aSource Is Nothing Then
                Throw New ArgumentNullException(NameOf(aSource))
            End If

            ' aDestination is passed ByVal, so a replacement created here exists only inside this
            ' method, and the comparison below runs against its default values.
            If aDestination Is Nothing Then
                aDestination = New RndvPlIi()
            End If

            'Position X , DSP_TITLE , DSP_RODS , DSP_LEN, DISPLAY TYPE, 
            'DISPLAY REQUIRED IS NOT USED, VISIBILITY OPT MODELESS INFOFIELDS, VISIBILITY CONDITION presentationproperties
            Dim lIsInfoFieldModified = (aSource.PositionX <> aDestination.POS_X _
                                               OrElse aSource.PositionY <> aDestination.POS_Y _
                                               OrElse aSource.DisplayTitle <> aDestination.DSP_TITLE _
                                               OrElse aSource.DisplayRows <> aDestination.DSP_ROWS _
                                               OrElse aSource.DisplayLength <> aDestination.DSP_LEN)

            ' Change detection happened above, before any assignment, and covers only position,
            ' title, rows and length. Value, flags, status and the other properties below are
            ' overwritten without affecting the returned flag. The nullable keys must have values,
            ' or .Value throws.
            aDestination.PL = aSource.ParentId.Value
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

            ' True means at least one of the five compared display properties differed from the
            ' entity's previous value.
            Return lIsInfoFieldModified
        End Function
#End Region

#Region "Common"

        Private Function GetInfoFields(aInfoCard As RndvPlIc) As List(Of InfoFieldFullDTO)
            ' Materialized with ToList so the mapping below runs in memory. The filter uses all
            ' three keys of the card (plate, id, node).
            Dim lInfoFieldsEF = (From infoField As RndvPlIi In Session.Context.RndvPlIi
                                 Where infoField.PL.Equals(aInfoCard.PL) _
                                       AndAlso infoField.IC.Equals(aInfoCard.IC) _
                                       AndAlso infoField.ICNODE.Equals(aInfoCard.ICNODE)).ToList

            Dim lInfoFieldsDto As New List(Of InfoFieldFullDTO)()
            For Each lInfoFieldEf In lInfoFieldsEF
                Dim lInfoField As New InfoFieldFullDTO
                ' The compiled projection builds an intermediate DTO, which is then copied into a
                ' fresh InfoFieldFullDTO.
                CustomMapper.Map(CustomMapper.RndvPlIi_DtoCompiled(lInfoFieldEf), lInfoField)
                ' LookUpPtr is read through the RndvIe navigation of each field, not through the
                ' projection.
                lInfoField.LookUpPtr = lInfoFieldEf.RndvIe.LOOK_UP_PTR_IE

                'Attach Document Headers
                If lInfoFieldEf.DSP_TP = DisplayType.LinkedDocument Then
                    ' Document headers are attached only to fields shown as linked documents.
                    AttachDocumentHeaders(lInfoField)
                End If

                lInfoFieldsDto.Add(lInfoField)
            Next
            Return lInfoFieldsDto
        End Function


#End Region

#Region "Creation"

        ''' <summary>
        ''' Returns True only when the plate type and version are both set and every requested
        ''' profile is linked to that type version with Manual or Once frequency. For example, a
        ''' request for profiles 5 and 9 where only 5 has such a link returns False. An empty
        ''' request returns True.
        ''' </summary>
        Private Function areConfigured(aWt As Decimal?, aWtVersion As Decimal?, aInfoProfilesToAdd As List(Of GenericDTOKeys)) As Boolean
            If Not aWt.HasValue OrElse Not aWtVersion.HasValue Then
                Return False
            End If

            ' The allowed links are loaded once, and each requested profile is then checked
            ' against this in-memory list.
            Dim lPossibleInfoProfiles As List(Of RndvPltIp) = (From lIp As RndvPltIp In Session.Context.RndvPltIp
                                                               Where lIp.PT = aWt.Value AndAlso lIp.VERSION = aWtVersion.Value AndAlso
                                                                       (lIp.FREQ_TP = FrequencyType.Manual OrElse
                                                                         lIp.FREQ_TP = FrequencyType.Once)).ToList()


            For Each lInfoProfile In aInfoProfilesToAdd
                If Not lPossibleInfoProfiles.Where(Function(x) x.IP = lInfoProfile.ID).Any() Then
                    Return False
                End If
            Next

            Return True
        End Function


        ''' <summary>
        ''' Keeps every profile except Once-frequency profiles already present on the plate; those
        ''' are skipped and reported through aErrors, which must be non-null. Profiles with no link
        ''' to the plate type pass through unchanged.
        ''' </summary>
        Private Function GetFilteredOoAssignedInfoProfiles(aPlateId As Decimal, aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aInfoProfiles As List(Of RndvIp), ByRef aErrors As List(Of String)) As List(Of RndvIp)
            Dim lPossibleInfoProfiles As New List(Of RndvIp)
            For Each lInfoProfile In aInfoProfiles
                Dim lPossibleInfoProfile As RndvPltIp = Session.Context.RndvPltIp.
                    FirstOrDefault(Function(x) x.PT = aPlateTypeId AndAlso
                                                x.VERSION = aPlateTypeVersion _
                                                AndAlso x.IP = lInfoProfile.IP)

                'Ensure InfoCard Assignment rights

                If Not lPossibleInfoProfile Is Nothing AndAlso lPossibleInfoProfile.FREQ_TP = FrequencyType.Once AndAlso
                AlreadyAssignedInfoProfile(aPlateId, lInfoProfile.IP) Then
                    ' The translated message is a format string filled with the profile's
                    ' SHORT_DESC.
                    aErrors.Add(String.Format(GetTranslatedException("InfoCardCanNotBeAssignedTwice"), lInfoProfile.SHORT_DESC))
                    Continue For
                End If


                lPossibleInfoProfiles.Add(lInfoProfile)
            Next
            Return lPossibleInfoProfiles


        End Function

        Private Function AlreadyAssignedInfoProfile(aaPlateIdId As Decimal, aInfoProfile As Decimal) As Boolean
            ' A plate card's IC holds the info profile id (InitAndSaveInfoCardAttributes resolves
            ' RndvIp from IC), so any card on the plate with that IC counts as already assigned.
            Dim plateInfoCard = (From x As RndvPlIc In Session.Context.RndvPlIc
                                 Where x.PL = aaPlateIdId _
                                 AndAlso x.IC = aInfoProfile).ToList


            If plateInfoCard.Count > 0 Then
                Return True
            End If

            Return False
        End Function

#End Region


        ''' <summary>
        ''' Field Type Plate InfoCard.
        ''' </summary>
        Private Const PlateInfoFieldClass As String = "PL"

#Region "Properties"

        ''' <summary>
        ''' The base class works with the plate field implementation through this override; the
        ''' instance is created once and reused.
        ''' </summary>
        Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
            Get
                If mPlateInfoFields Is Nothing Then
                    mPlateInfoFields = New PlateInfoField(Session)
                End If
                Return mPlateInfoFields
            End Get
        End Property

#End Region

#Region "Specific Implementation For PlateInfoCards"

        Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber, lNewNodeNr As Decimal)
            'FOR PLATE INFOCARDS THERE ARE NO RELATED ENTITIES THAT NEED AN UPDATE
        End Sub

        Protected Overrides Sub TrySetSpreadSheet(ByVal aInfoField As InfoFieldDTO)
            If aInfoField.DisplayType = DisplayType.SpreadSheet _
                    Then
                Dim lEntity As RndvPlIi = Session.Context.RndvPlIi.FindFast(Session.Context, aInfoField.ParentId.Value, aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value, aInfoField.ID.Value, aInfoField.InfoFieldNodeNumber.Value)
            End If
        End Sub

        ''' <summary>
        ''' Collects the stubs whose card has not reached the database yet, each paired with the
        ''' entity that will be filled for it.
        ''' </summary>
        Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of InfoCardStub)) As List(Of StubEntityPair(Of IHasNodeNumber))
            'Filter on all stubs of which we need to add/update the entity
            Dim lInfoCardsToProcess As New List(Of SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))
            For Each lStub In aStubs
                ' A node number of 0 marks a card that has not been created yet, so a blank
                ' RndvPlIc is paired with its stub.
                If lStub.NodeNumber = 0 Then
                    ' Stub points to a new entity -> add the entity and keep track of added entity + corresponding stub
                    lInfoCardsToProcess.Add(New SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = New RndvPlIc()})
                Else
                    ' DbSet.Find checks entities already tracked by the context before querying,
                    ' so cards added earlier in this session are found. The key order is plate,
                    ' card id, node.
                    Dim lPlateInfoCard = Session.Context.RndvPlIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)
                    ' Only entities still in the Added state are kept; cards already saved to the
                    ' database are left out.
                    If lPlateInfoCard IsNot Nothing AndAlso Session.Context.Entry(lPlateInfoCard).State = EntityState.Added Then
                        ' Entity is found, but was added in this session & apparently wasn't committed to the DB yet
                        ' -> keep track of entity and stub
                        lInfoCardsToProcess.Add(New SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = lPlateInfoCard})
                    End If
                End If
            Next

            Return lInfoCardsToProcess
        End Function

        Protected Overrides Function GetAuthorization(aStubToAuthorize As InfoCardStub, Optional aGetFromParent As Boolean = False) As ObjectAuthorization
            ' Authorization is delegated entirely to the session's authorizer, optionally resolved
            ' from the parent.
            Return Session.Authorizer.GetPlateInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
        End Function

        Friend Overrides Function InitializeDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of InfoCardStub)
            ' aContext is not passed on; plate card details depend only on the initializer and the
            ' modify flag.
            Return InitPlateInfoDetails(aInitializer, aModifyFlag)
        End Function

        ''' <summary>
        ''' The info cards of a new plate: one per info profile of its type (RndvPltIp of
        ''' aInitializer.Template at TemplateVersion, in their sequence), each taken when the link's
        ''' assignment frequency says it is due at the reference date.
        ''' </summary>
        Private Function InitPlateInfoDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag) As ICollection(Of InfoCardStub)
            ' Template and TemplateVersion must be set on the initializer, or .Value throws.
            Dim lTemplate = aInitializer.Template.Value, lTemplateVersion = aInitializer.TemplateVersion.Value
            ' Links are processed in SEQ order, which fixes the order of the resulting stubs.
            Dim lTypeProfiles = Session.Context.RndvPltIp.Where(Function(x) x.PT = lTemplate AndAlso x.VERSION = lTemplateVersion).OrderBy(Function(x) x.SEQ).ToList()
            Dim lStubs As New List(Of KeyValuePair(Of InfoCardStub, IEntity))
            For Each lTypeProfile In lTypeProfiles
                Dim lIp = lTypeProfile.IP, lIpVersion = lTypeProfile.IP_VERSION
                ' A link to no fixed version (a negative one) follows the profile's active version.
                Dim lProfile = If(Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lIp AndAlso x.VERSION = lIpVersion),
                                  Session.Context.RndvIp.Where(Function(x) x.IP = lIp).OrderByDescending(Function(x) x.VERSION).FirstOrDefault())
                ' The fallback takes the highest VERSION of the profile. When the profile has no
                ' rows at all, the link is skipped and uses no sequence number.
                If lProfile Is Nothing Then Continue For
                ' Single() requires exactly one stub for the one profile passed and throws
                ' otherwise.
                Dim lStub = GetInfoProfileStubs(aInitializer.PlateId.Value, Nothing, aInitializer.ShortDescription, aInitializer.Context, New List(Of RndvIp) From {lProfile}).Single().Key
                ' The stub keeps the link's IP_VERSION, not the VERSION of the profile row that
                ' was found.
                lStub.InfoProfileVersion = lIpVersion
                ' The sequence is the count of stubs so far, so it runs 0, 1, 2 without gaps. For
                ' links with SEQ 10, 20 and 30 where 20's profile is missing, the stubs get 0 and
                ' 1.
                lStub.Sequence = lStubs.Count
                lStub.ParentTemplate = lTemplate
                lStub.ParentTemplateVersion = lTemplateVersion
                ' Each stub is paired with its link entity so InitInfoDetails can read the link's
                ' own settings, such as its frequency.
                lStubs.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lStub, lTypeProfile))
            Next
            ' Without a reference date the client-zone now is used. This path passes
            ' ObjectType.Plate, while the manual path passes ObjectType.PlateInfoCard.
            Return InitInfoDetails(lStubs, True, If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow()), ObjectType.Plate, aInitializer.PlateId.Value, aModifyFlag).ToList()
        End Function

        Protected Overrides Function UpdateEntity(aStubToUpdate As Stubs.InfoCardStub) As InfoCardFullDTO
            Dim lEntity As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID, aStubToUpdate.NodeNumber)

            ' The card must already exist, whether in the database or tracked by the context; a
            ' missing card is reported as a general failure.
            If lEntity Is Nothing Then
                'This should not occur Attributes added but not Saved. This should be handled on update instead of add.
                Throw New BusinessException(BusinessError.GenFail)
            End If

            With aStubToUpdate
                lEntity.DESCRIPTION = .Description
                lEntity.DSP_TITLE = .DisplayTitle
                lEntity.IC_SHORT_DESC = .ShortDescription
                lEntity.WINSIZE_X = .WinSizeX
                lEntity.WINSIZE_Y = .WinSizeY
                lEntity.IS_PROTECTED = .IsProtected
                lEntity.HIDDEN = .IsHidden
                lEntity.MANUALLY_ADDED = .IsManuallyAdded
                lEntity.IC_CLASS = .InfoCardClass
                lEntity.LOG_HS = .LogHistory
                ' Every update leaves the card modifiable and stamps WHAT with the
                ' ModifyManualInfoCard description.
                lEntity.ALLOW_MODIFY = AllowModify.Yes
                lEntity.WHAT = What.ModifyManualInfoCard.GetDescription()
                lEntity.IMG_LINK = .ImageLink
            End With

            Dim lResultDTO As New InfoCardFullDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lEntity, lResultDTO)

            ' Access rights in the result are read again by the card's three keys, not taken from
            ' the stub.
            lResultDTO.AccessRights = AccessRights.GetHeaders(lEntity.PL, lEntity.IC, lEntity.ICNODE)

            ' The update event carries the card's IP_VERSION so the profile version is recorded
            ' with it.
            InsertEvent(lEntity, EventType.UpdateManuallyAddedInfoCard,
                        New CustomKeyValuePair(Of String, Object)("IP_VERSION", lEntity.IP_VERSION))

            Return lResultDTO
        End Function


        Protected Overrides Function AddEntity(ByVal aStubToAdd As Stubs.InfoCardStub) As InfoCardFullDTO
            Dim lEntity As New RndvPlIc()
            With lEntity
                .IC_SHORT_DESC = aStubToAdd.ShortDescription
                ' Keys come straight from the stub, so NodeNumber must already be assigned before
                ' this runs.
                .PL = aStubToAdd.ParentId
                .IC = aStubToAdd.ID
                .ICNODE = aStubToAdd.NodeNumber
                .IP_VERSION = aStubToAdd.InfoProfileVersion
                .DESCRIPTION = aStubToAdd.Description
                .IC_SHORT_DESC = aStubToAdd.ShortDescription
                .WINSIZE_X = aStubToAdd.WinSizeX
                .WINSIZE_Y = aStubToAdd.WinSizeY
                .IS_PROTECTED = aStubToAdd.IsProtected
                .HIDDEN = aStubToAdd.IsHidden
                .MANUALLY_ADDED = aStubToAdd.IsManuallyAdded
                .NEXT_II = Nothing 'Not necessary On add line, will be calculated (in function GetEntity()) and inserted at the edit page
                .IC_CLASS = aStubToAdd.InfoCardClass
                .LOG_HS = aStubToAdd.LogHistory
                ' New cards start with status 1000000 and ACTIVE set to False; lifecycle and
                ' version come from the stub.
                .SS = 1000000 'Initial status
                .ALLOW_MODIFY = AllowModify.Yes
                .ACTIVE = NullableBool.False
                .LC = aStubToAdd.Lifecycle
                .LC_VERSION = aStubToAdd.LifeCycleVersion
                .IMG_LINK = aStubToAdd.ImageLink
                .WHAT = What.AddManualInfoCard.GetDescription()

                .DSP_TITLE = aStubToAdd.DisplayTitle
                .FREQ_TP = aStubToAdd.FrequencyType

                .OverridableParentView = aStubToAdd.OverridableParentView
            End With

            ' The entity is registered with the context here; GetNewlyAddedInstances can find it
            ' in the Added state until it is saved.
            Session.Context.RndvPlIc.AddFast(Session.Context, lEntity)

            InsertEvent(lEntity, EventType.PlateInfoCardCreated,
                        New CustomKeyValuePair(Of String, Object)("IP_VERSION", lEntity.IP_VERSION))

            Dim lResultDTO As New InfoCardFullDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lEntity, lResultDTO)

            ' A freshly added card is reported with write access and the default access rights,
            ' with no lookup by key.
            lResultDTO.AccessRight = Global.RnD.Common.Enums.AccessRight.Write

            lResultDTO.AccessRights = AccessRights.GetDefaultAccessRights()
            Return lResultDTO
        End Function

        Protected Overrides Function GetEntity(aStubToGet As InfoCardStub) As InfoCardFullDTO
            ' Plate cards can't be fetched through this base path; every call throws the
            ' translated InfoCardAssignment error.
            Throw New BusinessException(GetTranslatedException("InfoCardAssignment"))
        End Function
#End Region


        Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As InfoCardStub) As IEnumerable(Of AttributeDTO)
            ' The card must be found, since its IC and IP_VERSION are read right away to resolve
            ' the info profile.
            Dim lInfoCard As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, aInfoCardStub.ParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
            Dim lInfoProfile As RndvIp = Session.Context.RndvIp.FindFast(Session.Context,
                                                                                lInfoCard.IC, lInfoCard.IP_VERSION)

            Dim lPlateInfoProfile As RndvPltIp = Nothing
            ' The plate type link is looked up only when the stub carries a Sequence, keyed by the
            ' plate's type, type version, profile and that sequence; without one, Nothing is
            ' passed on.
            If aInfoCardStub.Sequence.HasValue Then
                Dim lPlate As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, lInfoCard.PL)
                lPlateInfoProfile = Session.Context.RndvPltIp.FindFast(Session.Context, lPlate.PT, lPlate.PT_VERSION, lInfoProfile.IP, aInfoCardStub.Sequence.Value)
            End If

            Return Attributes.PopulateAttributesFor(lInfoCard, lInfoProfile, lPlateInfoProfile, Nothing)
        End Function

        Public Overrides Sub CheckCommentRequired(aInfoCards As List(Of InfoCardFullDTO), aParentId As Decimal?)

            'handle infofields
            Dim lInfoFields As List(Of InfoFieldFullDTO) = aInfoCards.Where(Function(x) (Not x.InfoFields Is Nothing)).SelectMany(Function(x) x.InfoFields).ToList()
            ' Fields of all cards whose InfoFields is non-null are checked in one call.
            InfoFields.CheckCommentRequired(lInfoFields, aParentId)

            'handle attributes
            Dim lAttributes As List(Of AttributeHelper) = aInfoCards.Where(Function(lIc) (Not lIc.Attributes Is Nothing)).SelectMany(Function(lIc) (lIc.Attributes), Function(lIc As InfoCardFullDTO, lIcAu As AttributeDTO) (
                    New AttributeHelper() With {.AttributeId = lIcAu.ID.Value, .Comment = lIcAu.Comment, .Value = lIcAu.Value, .AttributeVersion = lIcAu.ObjectVersion.Value,
                        .PathIds = New Decimal() {lIc.ID.Value, lIc.InfoCardNodeNumber.Value, lIcAu.ID.Value, If(lIcAu.Sequence.HasValue, lIcAu.Sequence.Value, Decimal.Zero), lIcAu.ObjectVersion.Value}})).ToList()
            ' Each attribute becomes a helper whose PathIds are card id, card node, attribute id,
            ' sequence (0 when absent) and attribute version. For example, card 12 at node 3 with
            ' attribute 7, no sequence, version 2 gives 12, 3, 7, 0, 2. The attribute's ID and
            ' ObjectVersion must have values.
            Attributes.CheckCommentRequired(Of RndvPlIcAu)(lAttributes, aParentId)

        End Sub

#Region "InfoCard"


        Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As InfoCardStub) As IEnumerable(Of Decimal)
            ' Node numbers are collected for the whole plate regardless of card id, so they are
            ' unique across all of a plate's cards.
            Return (From lIc As RndvPlIcPk In Session.Context.RndvPlIcPk
                    Where lIc.PL = aStub.ParentId
                    Select lIc.ICNODE).ToList()
        End Function

        Protected Overrides Sub DeleteInfoCard(aInfoCardStub As InfoCardStub)
            Dim lPlateId As Decimal = aInfoCardStub.ParentId
            Dim lPlateInfoCard As RndvPlIc = Session.Context.RndvPlIc.FindFast(Session.Context, lPlateId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)

            ' Deleting a card that can't be found is reported as a translated NoInfoCard error.
            If lPlateInfoCard Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoInfoCard"))
            End If
            ' Deletion is recorded as a DeleteInfoCard event whose SC key holds the plate id,
            ' alongside IC and ICNODE.
            InsertEvent(lPlateInfoCard, EventType.DeleteInfoCard, New CustomKeyValuePair(Of String, Object)("SC", lPlateInfoCard.PL), New CustomKeyValuePair(Of String, Object)("IC", lPlateInfoCard.IC), New CustomKeyValuePair(Of String, Object)("ICNODE", lPlateInfoCard.ICNODE))

        End Sub


        Protected Overrides Function GetNextInfoProfiles(aInfoCardToAdd As InfoCardStub) As List(Of Decimal)
            Dim lPlate As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, aInfoCardToAdd.ParentId)
            ' A plate that can't be found yields no next profiles rather than an error.
            If lPlate Is Nothing Then
                Return New List(Of Decimal)

            End If
            Dim lPlateType As RndvPlt = lPlate.RndvPlt


            ' The query is not materialized; each use below runs against the database.
            Dim lPotentialInfoProfiles = Session.Context.RndvPltIp.
                Where(Function(x) x.PT = lPlateType.PT AndAlso x.VERSION = lPlateType.VERSION)

            ' When a profile is linked more than once, its highest SEQ decides what comes next.
            ' With links (IP 5, SEQ 10), (7, 20), (5, 30) and (9, 40), adding profile 5 uses SEQ
            ' 30 and returns [9].
            Dim lSelectedSequence As RndvPltIp = lPotentialInfoProfiles.
                Where(Function(x) x.IP = aInfoCardToAdd.ID).
                OrderByDescending(Function(x) x.SEQ).FirstOrDefault()

            If lSelectedSequence IsNot Nothing Then
                Dim nextInfoProfiles = lPotentialInfoProfiles.
                    Where(Function(x) x.SEQ > lSelectedSequence.SEQ).
                    OrderBy(Function(x) x.SEQ).ToList()

                If nextInfoProfiles.Any() Then
                    Return nextInfoProfiles.Select(Function(x) x.IP).ToList()
                End If
            End If

            ' No link for the profile, or nothing after its last sequence, gives an empty list.
            Return New List(Of Decimal)

        End Function

        Protected Overrides Function CreateAndAddInfoCards(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aInfoProfiles As List(Of GenericDTOKeys), ByRef aErrors As List(Of String)) As IEnumerable(Of InfoCardStub)
            'We need a referencedate to make the implementation of these InfoCard relating to a specific InfoProfile Version
            Dim lReferenceDate As DateTimeOffset = If(aInitializer.ReferenceDate.HasValue, aInitializer.ReferenceDate.Value, TimeZone.ClientTimeZoneNow())

            ' The plate must exist, since its ALLOW_ANY_IP, PT and PT_VERSION are read right away.
            Dim lPlate As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, aInitializer.PlateId)

            ' Either the plate accepts any profile, or every requested profile must be linked to
            ' its type with Manual or Once frequency; otherwise the whole request fails before
            ' anything is added.
            If Not ((lPlate.ALLOW_ANY_IP = NullableBool.True) OrElse areConfigured(lPlate.PT, lPlate.PT_VERSION, aInfoProfiles)) Then
                Throw New BusinessException(GetTranslatedException("InfoProfileNotConfigured"))
            End If

            Dim lInfoProfilesToAdd As List(Of RndvIp) = GetInfoProfiles(aInfoProfiles)

            ' PT and PT_VERSION must be set on the plate, or .Value throws, even when ALLOW_ANY_IP
            ' is True.
            Dim lfilteredInfoProfilesToAdd = GetFilteredOoAssignedInfoProfiles(lPlate.PL, lPlate.PT.Value, lPlate.PT_VERSION.Value, lInfoProfilesToAdd, aErrors)

            ' A history entry is added for each profile that survived the filter, before its stub
            ' is created.
            For Each lInfoProfile In lfilteredInfoProfilesToAdd
                History.AddHistoryToEntity(lPlate, What.AddInfoCardManually.GetDescription(), $"Info Card from Info Profile '{lInfoProfile.SHORT_DESC}' with version {lInfoProfile.VERSION} added manually on ", "InfoCard manually added.")

            Next

            Dim lNewInfoCards = GetInfoProfileStubs(aInitializer.PlateId.Value, Nothing, aInitializer.ShortDescription, aInitializer.Context, lfilteredInfoProfilesToAdd)

            ' Only the filtered profiles become stubs; profiles rejected by the filter appear
            ' solely as messages in aErrors.
            Dim lAddedInfoCardStubs = InitInfoDetails(lNewInfoCards, True,
                                                           lReferenceDate, ObjectType.PlateInfoCard, aInitializer.PlateId.Value, aModifyFlag).ToList()

            'Mark the InfoCard as Manually Added
            For Each lAddedInfoCard In lAddedInfoCardStubs
                ' Every stub from this path is flagged as manually added, which AddEntity copies
                ' to MANUALLY_ADDED.
                lAddedInfoCard.IsManuallyAdded = NullableBool.True
            Next

            Return lAddedInfoCardStubs

        End Function

#End Region

    End Class
End Namespace
