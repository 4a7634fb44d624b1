' Reads and edits the info cards of a worksheet and the info fields and attributes inside them,
' working through the shared InfoCardBase workflow. Cards are RndvWsIc rows keyed by worksheet,
' info profile and node number (WS, IC, ICNODE), and their fields are RndvWsIi rows that add II
' and IINODE to that key. The read methods map rows to DTOs. The save, add and delete overrides
' change entities in Session.Context and raise numbered events through InsertEvent. Cards for a
' new worksheet, or cards added by hand, are built from the info profiles linked to the worksheet
' type in RndvWtIp. All helpers are created lazily on the same session, so every change goes
' through one context.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Worksheet
    Public Class WorksheetInfoCards
        Inherits InfoCardBase
        Implements IWorksheetInfoCards

#Region "Constructor"

        ''' <summary>
        ''' Friend, so instances can only be created inside this assembly; the session is passed to
        ''' the base and reused by every lazily created helper.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region
#Region "Properties"

        ''' <summary>
        ''' Each helper below is built on first use with this instance's session and then kept for
        ''' the instance's lifetime, so repeated calls share one object and one context.
        ''' </summary>
        Private WithEvents mWorkSheetSpreadSheetInfoField As WorksheetSpreadSheetInfoField
        Private ReadOnly Property SpreadSheetInfoField As WorksheetSpreadSheetInfoField
            Get
                If (mWorkSheetSpreadSheetInfoField Is Nothing) Then mWorkSheetSpreadSheetInfoField = New WorksheetSpreadSheetInfoField(Me.Session)
                Return mWorkSheetSpreadSheetInfoField
            End Get
        End Property

        Private _mHistory As History.History
        Private ReadOnly Property History As History.History
            Get
                If (_mHistory Is Nothing) Then _mHistory = New History.History(Me.Session)
                Return _mHistory
            End Get
        End Property

        Private WithEvents mWorkSheetInfoCardAccessRights As WorksheetInfoCardAccessRights
        Private ReadOnly Property AccessRights As WorksheetInfoCardAccessRights
            Get
                If (mWorksheetInfoCardAccessRights Is Nothing) Then mWorksheetInfoCardAccessRights = New WorksheetInfoCardAccessRights(Me.Session)
                Return mWorksheetInfoCardAccessRights
            End Get
        End Property

        Private WithEvents mTimeZone As Timezone.TimeZone
        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If (mTimeZone Is Nothing) Then mTimeZone = New Timezone.TimeZone(Me.Session())
                Return mTimeZone
            End Get
        End Property

        Private WithEvents mWorksheetInfoCardAttributes As WorksheetInfoCardAttributes
        Private ReadOnly Property Attributes As WorksheetInfoCardAttributes
            Get
                If (mWorksheetInfoCardAttributes Is Nothing) Then mWorksheetInfoCardAttributes = New WorksheetInfoCardAttributes(Me.Session())
                Return mWorksheetInfoCardAttributes
            End Get
        End Property


#End Region

#Region "Public Methods"

#Region "Read"

        ''' <summary>
        ''' Returns all the Info Cards of a workSheet.
        ''' </summary>
        ''' <param name="aWorksheetID"></param>
        ''' <returns></returns>
        Public Shadows Function GetAll(aWorksheetID As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements IWorksheetInfoCards.GetAll
            ' ToList runs the query at once, so the loops below and the returned AsQueryable work
            ' in memory and never go back to the database. Hidden cards are left out, and cards
            ' are ordered by node number.
            Dim lIcs = (From lIC In Session.Context.RndvWsIc
                       Where lIC.WS = aWorksheetID AndAlso lIC.HIDDEN <> ThreeState.Yes).OrderBy(Function(lIC) lIC.ICNODE).Select(CustomMapper.RndvWsIc_FullDTO).ToList()


            'Set a flag to inform if at least the InfoCard has one mandatory field.
            PopulateAdditionalProperties(lIcs)

            ' Fields of every card are collected so FillValueList runs once over the whole
            ' worksheet rather than once per card.
            Dim lInfoFields = New List(Of InfoFieldFullDTO)
            For Each lIc In lIcs
                ' A card is flagged when at least one of its loaded fields has IsMandatory = Yes;
                ' a card with no fields gets False.
                lIc.HasMandatoryInfoFields = lIc.InfoFields.Any(Function(x) x.IsMandatory = ThreeState.Yes)
                ' A card without a class falls back to "WS"; GetLazy applies the same default.
                If (lIc.InfoCardClass Is Nothing) Then
                    lIc.InfoCardClass = "WS"
                End If
                lInfoFields.AddRange(lIc.InfoFields.ToList())
            Next

            FillValueList(lInfoFields)
            Return lIcs.AsQueryable()
        End Function

        ''' <summary>
        ''' Unlike GetAll, this does not filter out hidden cards and loads no fields, rights or
        ''' attributes, so callers get a light list and fetch details later.
        ''' </summary>
        Public Function GetLazy(ByVal aRequestId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements IWorksheetInfoCards.GetLazy
            Dim lIcs = (From lIC In Session.Context.RndvWsIc
            Where lIC.WS = aRequestId).OrderBy(Function(lIC) lIC.ICNODE).Select(CustomMapper.RndvWsIc_Dto).ToList()

            PopulateInfoCardIcons(lIcs)
            For Each lIc In lIcs
                ' The flag comes from the card's IpEffectiveDateTime, so it can differ between
                ' cards on the same worksheet.
                lIc.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lIc.IpEffectiveDateTime)
                ' Runs one Any() query per card against the worksheet, card and node key, because
                ' no fields were loaded here to check in memory.
                lIc.HasMandatoryInfoFields = Session.Context.RndvWsIi.Where(Function(lIi) lIi.MANDATORY = ThreeState.Yes AndAlso lIi.WS = lIc.ParentID AndAlso lIi.IC = lIc.ID AndAlso lIi.ICNODE = lIc.InfoCardNodeNumber).Any()
                ' Empty lists rather than Nothing, so callers can enumerate these without null
                ' checks before details are loaded.
                lIc.InfoFields = New List(Of InfoFieldFullDTO)
                lIc.AccessRights = New List(Of AccessRightDTO)
                lIc.Attributes = New List(Of AttributeDTO)

                If (lIc.InfoCardClass Is Nothing) Then
                    lIc.InfoCardClass = "WS"
                End If
            Next

            Return lIcs.AsQueryable()
        End Function

        Public Shadows Sub UpdateInfoCards(aNewInfoCardDTOs As List(Of InfoCardFullDTO), aOldInfoCardDTOs As List(Of InfoCardFullDTO), aParentId As Decimal?, aParent As IHasInfoCards) Implements IWorksheetInfoCards.UpdateInfoCards
            ' New and old lists are matched by position, so aOldInfoCardDTOs needs at least as
            ' many elements as aNewInfoCardDTOs and must be in the same order.
            For lIndex As Integer = 0 To aNewInfoCardDTOs.Count - 1
                Dim lInfoCard = Session.Context.RndvWsIc.FindFast(Session.Context, aNewInfoCardDTOs(lIndex).ParentID, aNewInfoCardDTOs(lIndex).ID, aNewInfoCardDTOs(lIndex).InfoCardNodeNumber)
                ' Attributes are updated only when both the new and old sides carry a list; a card
                ' with either side Nothing keeps its attributes unchanged.
                If Not (aNewInfoCardDTOs(lIndex).Attributes Is Nothing Or aOldInfoCardDTOs(lIndex).Attributes Is Nothing) Then
                    Attributes.Update(aNewInfoCardDTOs(lIndex).Attributes.ToList(), aOldInfoCardDTOs(lIndex).Attributes.ToList(), lInfoCard)
                End If
                If Not (aNewInfoCardDTOs(lIndex).AccessRights Is Nothing Or aOldInfoCardDTOs(lIndex).AccessRights Is Nothing) Then
                    AccessRights.Update(aNewInfoCardDTOs(lIndex).AccessRights.ToList(), aOldInfoCardDTOs(lIndex).AccessRights.ToList(), lInfoCard)
                End If
            Next
            ' The base update runs only after attributes and access rights of every card have been
            ' handled here.
            MyBase.UpdateInfoCards(aNewInfoCardDTOs, aOldInfoCardDTOs, aParentId, aParent)
        End Sub

        ''' <summary>
        ''' Gets the Info Fields of an Info Card.
        ''' </summary>
        ''' <param name="aInfoCardId"></param>
        ''' <param name="aInfoCardNode"></param>
        ''' <param name="aWorksheetId"></param>
        ''' <returns></returns>
        Public Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, aWorksheetId As Decimal) As IEnumerable(Of InfoFieldDTO) Implements IWorksheetInfoCards.GetInfoFieldsOfInfoCard
            ' The card is looked up by worksheet, card and node; GetInfoFields reads the card's
            ' WS, IC and ICNODE to query the fields.
            Dim lInfoCard = Session.Context.RndvWsIc.FindFast(Session.Context, aWorksheetId, aInfoCardId, aInfoCardNode)
            Return GetInfoFields(lInfoCard)
        End Function

#End Region

#Region "Insert"
#End Region

#Region "Save"
        'Function for updating the information fields in the RnD. 
        ' Returns all info field nodes.
        Public Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO), ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aParentId As Decimal) As List(Of InfoFieldDTO) Implements IWorksheetInfoCards.UpdateInfoFields
            ' The card is loaded first so the protection check below can reject the whole call
            ' before any field is created or changed.
            Dim lInfoCard = Session.Context.RndvWsIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)

            'check if infoCard is not protected
            If lInfoCard.IS_PROTECTED = ThreeState.Yes Then Throw New BusinessException(GetTranslatedException("InfoCardProtected"))

            ' Becomes True when any existing field changes position or display size or title, as
            ' reported by MapInfoField; it then triggers the extra event after the loop.
            Dim lActualYearsChanged = False

            ' A snapshot of the fields before any change; fields created in this call are not in
            ' it, so they can never be picked for deletion below.
            Dim lInfoFields = lInfoCard.RndvWsIi.ToList()

            'Get the last created nodenumber to have a continuous number
            Dim lLastNodenumber = 0D
            ' New nodes continue from the highest existing IINODE. With nodes 1000000 and 3000000,
            ' the first new field gets 4000000 and the next 5000000.
            If lInfoFields.Any Then lLastNodenumber = lInfoFields.Max(Function(x) x.IINODE)

            Dim lInfoFieldsToKeep = New List(Of RndvWsIi)
            For Each lInfoField In aInfoFields
                ' New fields get the next node number, and it is written back into the DTO so the
                ' returned list tells the caller the node that was assigned.
                If lInfoField.IsNewEntity Then
                    lLastNodenumber += 1000 * 1000
                    CreateNewInfoField(aParentId, aInfoCardId, aInfoCardNode, lInfoField, lLastNodenumber)
                    lInfoField.InfoFieldNodeNumber = lLastNodenumber
                Else
                    ' UpdateInfoField is written first so it still runs once the flag is True; the
                    ' other order would skip later updates through OrElse short-circuiting.
                    lActualYearsChanged = UpdateInfoField(lInfoField, aParentId, aInfoCardId, aInfoCardNode, lInfoField.ID, lInfoField.InfoFieldNodeNumber) OrElse lActualYearsChanged

                    'Check which infoFields should be deleted.
                    Dim lIi = lInfoFields.Where(Function(x) x.II = lInfoField.ID.Value AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber.Value).FirstOrDefault()
                    ' Only existing fields matched by both ID and node number are kept; a sent
                    ' field with no match keeps nothing alive.
                    If lIi IsNot Nothing Then lInfoFieldsToKeep.Add(lIi)
                End If

            Next
            ' Event 32 is raised on every call, and event 33 only when some field's layout
            ' changed.
            InsertEvent(lInfoCard, 32)
            If lActualYearsChanged Then InsertEvent(lInfoCard, 33)

            'Delete all the ones which should be deleted.
            Dim lLifecyclesToDelete As IEnumerable(Of RndvWsIi) = lInfoFields.Except(lInfoFieldsToKeep)
            If (lLifecyclesToDelete.Any()) Then
                DeleteInfoFields(lLifecyclesToDelete)
            End If

            ' Returns the caller's own list, with node numbers filled in for the fields created
            ' here.
            Return aInfoFields
        End Function

        ''' <summary>
        ''' Rows are not removed here; each field to delete raises event 34 and carries its
        ''' IE_VERSION as a key/value payload.
        ''' </summary>
        Private Sub DeleteInfoFields(lInfoFieldsToDelete As IEnumerable(Of RndvWsIi))
            For Each lIc In lInfoFieldsToDelete
                InsertEvent(lIc, 34, New CustomKeyValuePair(Of String, Object) With {.Key = "IE_VERSION", .Value = lIc.IE_VERSION})
            Next
        End Sub

        Private Sub CreateNewInfoField(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal, lInfoField As InfoFieldDTO, lInfoFieldNode As Decimal)
            Dim lInfoCard = Session.Context.RndvWsIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
            ' The stub gives InfoFields.CreateInfoField the parent card's key and the field's
            ' spreadsheet.
            Dim lCtx = New InfoCardStub With {.ParentId = aParentId, .ID = aInfoCardId, .NodeNumber = aInfoCardNode, .SpreadSheet = lInfoField.SpreadSheet}
            ' The info field definition is looked up by the DTO's ID and ObjectVersion; its
            ' SHORT_DESC and VERSION are also used in the history text below.
            Dim lRndvIe = Session.Context.RndvIe.FindFast(Session.Context, lInfoField.ID, lInfoField.ObjectVersion)
            ' Layout and flags come from the DTO, so a new field takes what the user set rather
            ' than the definition's defaults.
            Dim lIeIp = New RndvIpIe With {.IE = lInfoField.ID.Value, .POS_X = lInfoField.PositionX, .POS_Y = lInfoField.PositionY,
                                           .IS_PROTECTED = lInfoField.IsProtected, .MANDATORY = lInfoField.IsMandatory, .HIDDEN = lInfoField.IsHidden,
                                           .DSP_TITLE = lInfoField.DisplayTitle, .DSP_ROWS = lInfoField.DisplayRows, .DSP_LEN = lInfoField.DisplayLength,
                                           .IDENTIFIER = lInfoField.Identifier}
            Dim lRndvObject = Session.Cache.GetRndvObjects(ObjectType.InfoField, Session.Context)
            ' CInt throws an OverflowException once the node number passes Int32.MaxValue
            ' (2147483647), which with steps of 1000000 is after about 2147 fields on one card.
            InfoFields.CreateInfoField(lCtx, lRndvIe, lIeIp, CInt(lInfoFieldNode), lRndvObject, lInfoField.ObjectVersion.Value)

            ' The history entry goes on the parent card, not on the new field.
            History.AddHistoryToEntity(lInfoCard, What.InfoField.GetDescription(), $"Info Field of Info Field Definition '{lRndvIe.SHORT_DESC}' with version {lRndvIe.VERSION} added manually on ", "InfoField manually added.")
        End Sub

        ''' <summary>
        ''' Updates an Info Field.
        ''' </summary>
        ''' <param name="aInfoField"></param>
        ''' <param name="aParentId"></param>
        ''' <param name="aInfoCardId"></param>
        ''' <param name="aInfoCardNode"></param>
        ''' <param name="aInfoFieldId"></param>
        ''' <param name="aInfoFieldNodeNumber"></param>
        ''' <returns></returns>
        Private Function UpdateInfoField(ByVal aInfoField As InfoFieldDTO, ByVal aParentId As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aInfoFieldId As Decimal?, ByVal aInfoFieldNodeNumber As Decimal?) As Boolean
            ' Loads the field by its full five-part key; MapInfoField then overwrites it in place.
            Dim lInfoField = Session.Context.RndvWsIi.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode, aInfoFieldId, aInfoFieldNodeNumber)
            Return MapInfoField(aInfoField, lInfoField)
        End Function

        ''' <summary>
        ''' Maps an InfoFieldDTO to a RndvWsIi entity.
        ''' </summary>
        ''' <param name="aSource"></param>
        ''' <param name="aDestination"></param>
        ''' <returns></returns>
        Private Function MapInfoField(aSource As InfoFieldDTO, ByVal aDestination As RndvWsIi) As Boolean
            If aSource Is Nothing Then Throw New ArgumentNullException("aSource")
            If aDestination Is Nothing Then aDestination = New RndvWsIi()
            ' Computed before any assignment, so it compares the incoming values with the values
            ' stored before this call. Only position, display title, rows and length count; a
            ' changed value or status does not set it.
            Dim lActualYearsChanged = aSource.PositionX <> aDestination.POS_X OrElse
                              aSource.PositionY <> aDestination.POS_Y OrElse
                              aSource.DisplayTitle <> aDestination.DSP_TITLE OrElse
                              aSource.DisplayRows <> aDestination.DSP_ROWS OrElse
                              aSource.DisplayLength <> aDestination.DSP_LEN
            ' These .Value reads need the DTO's ParentId, InfoCard, InfoCardNodeNumber, ID and
            ' InfoFieldNodeNumber all set, or the mapping throws before any later property is
            ' written.
            aDestination.WS = aSource.ParentId.Value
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
            Return lActualYearsChanged
        End Function

#End Region

#Region "Delete"

#End Region

#End Region

#Region "Private Methods"

#Region "Read"

        Private Function GetInfoFields(aInfoCard As RndvWsIc) As List(Of InfoFieldFullDTO)

            ' Fields are matched on all three parts of the card key, so cards of the same profile
            ' on other nodes are left out.
            Dim lInfoFields = (From infoField In Session.Context.RndvWsIi
                             Where infoField.WS.Equals(aInfoCard.WS) AndAlso infoField.IC.Equals(aInfoCard.IC) AndAlso infoField.ICNODE.Equals(aInfoCard.ICNODE)).ToList()
            Dim lInfoFieldsModel As New List(Of InfoFieldFullDTO)
            For Each lInfoField As RndvWsIi In lInfoFields
                Dim lNewInfoField As New InfoFieldFullDTO()
                ' The compiled mapper turns the entity into a DTO, and CustomMapper.Map copies
                ' that into a full DTO so the extra properties below can be set.
                CustomMapper.Map(CustomMapper.RndvWsIi_DtoCompiled.Invoke(lInfoField), lNewInfoField)
                ' Reading RndvIe follows the navigation property from each field to its
                ' definition.
                lNewInfoField.LookUpPtr = lInfoField.RndvIe.LOOK_UP_PTR_IE
                'If InfoField is an Spreadsheet we need to retrieve the Spreadsheet
                If lInfoField.DSP_TP = DisplayType.Spreadsheet Then lNewInfoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lInfoField)

                'if attribute is a document, retrieve all the required data
                If lInfoField.DSP_TP = DisplayType.LinkedDocument Then
                    AttachDocumentHeaders(lNewInfoField)
                End If

                lInfoFieldsModel.Add(lNewInfoField)
            Next

            Return lInfoFieldsModel

        End Function

        ''' <summary>
        ''' Answers False when the worksheet has no type or type version. Only links with frequency
        ''' Manual or Once count, and every requested profile must be among them; an empty request
        ''' list gives True.
        ''' </summary>
        Private Function areConfigured(ByVal aWt As Decimal?, aWtVersion As Decimal?, ByVal aInfoProfilesToAdd As List(Of GenericDTOKeys)) As Boolean
            If aWt Is Nothing OrElse aWtVersion Is Nothing Then Return False
            Dim lConfiguredInfoProfiles = Session.Context.RndvWtIp.Where(Function(x) x.WT = aWt.Value AndAlso x.VERSION = aWtVersion.Value AndAlso (x.FREQ_TP = FrequencyType.Manual OrElse x.FREQ_TP = FrequencyType.Once)).ToList()
            For Each lInfoProfile In aInfoProfilesToAdd
                'Check if the infoProfile is configured
                If Not lConfiguredInfoProfiles.Where(Function(x) x.IP = lInfoProfile.ID).Any() Then Return False
            Next

            Return True
        End Function

        Private Function GetFilteredOoAssignedInfoProfiles(aWorkSheetId As Decimal, aWorkSheetTypeId As Decimal, aWorkSheetTypeVersion As Decimal, aInfoProfiles As List(Of RndvIp), ByRef aErrors As List(Of String)) As List(Of RndvIp)
            'Check if this Info Profile is not already added to the request and the frequency type is once
            Dim lInfoProfilesToAdd As New List(Of RndvIp)
            For Each lInfoProfile In aInfoProfiles
                ' Looks up the type link per profile; a profile with no link on the type is always
                ' added, which matters when the worksheet allows any profile.
                Dim lConfiguredInfoProfile = Session.Context.RndvWtIp.FirstOrDefault(Function(x) x.WT = aWorkSheetTypeId AndAlso x.VERSION = aWorkSheetTypeVersion AndAlso x.IP = lInfoProfile.IP)
                ' A profile is refused only if its link has frequency Once and a card of that
                ' profile already exists on the worksheet. The refusal becomes a translated
                ' message in aErrors instead of an exception, so the other profiles still go
                ' through.
                If lConfiguredInfoProfile IsNot Nothing AndAlso
                   lConfiguredInfoProfile.FREQ_TP = FrequencyType.Once AndAlso
                   AlreadyAssignedInfoProfile(aWorkSheetId, lInfoProfile.IP) Then
                    aErrors.Add(String.Format(GetTranslatedException("InfoCardCanNotBeAssignedTwice"), lInfoProfile.SHORT_DESC))
                Else
                    lInfoProfilesToAdd.Add(lInfoProfile)
                End If
            Next
            Return lInfoProfilesToAdd
        End Function

        Private Function AlreadyAssignedInfoProfile(aaWorkSheetIdId As Decimal, aInfoProfile As Decimal) As Boolean
            ' Any existing card of that profile on the worksheet counts, whatever its node number.
            Return Session.Context.RndvWsIc.Where(Function(x) x.WS = aaWorkSheetIdId AndAlso x.IC = aInfoProfile).ToList().Count > 0
        End Function

#End Region

#Region "Insert"

#End Region

#Region "Save"

#End Region

#End Region

#Region "Protected Methods"

#Region "Overrides"

#Region "Properties"

        ''' <summary>
        ''' Backing field for the InfoFields override, which both CreateNewInfoField and
        ''' CheckCommentRequired use.
        ''' </summary>
        Private WithEvents mWorksheetInfoFields As WorksheetInfoField
        Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
            Get
                If (mWorksheetInfoFields Is Nothing) Then mWorksheetInfoFields = New WorksheetInfoField(Me.Session())
                Return mWorksheetInfoFields
            End Get
        End Property

#End Region
#Region "Read"

#End Region
#Region "Insert"


#End Region
#Region "Save"

        ''' <summary>
        ''' Left empty, so the base class's call has no effect for worksheet info cards.
        ''' </summary>
        Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber, lNewNodeNr As Decimal)
        End Sub

        Protected Overrides Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO)
            ' Non-spreadsheet fields are left unchanged, and so is a spreadsheet field whose row
            ' cannot be found.
            If aInfoField.DisplayType = DisplayType.Spreadsheet Then
                Dim lRndvWsIi = Session.Context.RndvWsIi.FindFast(Session.Context, aInfoField.ParentId.Value, aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value, aInfoField.ID.Value, aInfoField.InfoFieldNodeNumber.Value)
                If lRndvWsIi IsNot Nothing Then
                    aInfoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lRndvWsIi)
                End If

            End If
        End Sub
#End Region
#End Region

#End Region

#Region "Protected Methods"

#End Region

#Region "Overrides"

#Region "Read"

#End Region

#Region "Save"

        Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of InfoCardStub)) As List(Of SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))
            Dim lStubs = New List(Of SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))()

            ' A stub with node number 0 has no stored row yet and is paired with a fresh entity.
            ' Any other stub is included only if its row is already tracked in this context in the
            ' Added state.
            For Each lStub In aStubs
                If lStub.NodeNumber = 0D Then
                    lStubs.Add(New SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = New RndvWsIc()})
                Else
                    ' DbSet.Find checks the context's tracked entities before querying the
                    ' database, so a card added earlier in this unit of work is found.
                    Dim lEntity = Session.Context.RndvWsIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)
                    If lEntity IsNot Nothing AndAlso Session.Context.Entry(lEntity).State = EntityState.Added Then
                        lStubs.Add(New SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = lEntity})
                    End If
                End If
            Next
            Return lStubs
        End Function

        Protected Overrides Function GetAuthorization(aStubToAuthorize As InfoCardStub, Optional aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
            Return Session.Authorizer.GetWorksheetInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
        End Function

        Friend Overrides Function InitializeDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of InfoCardStub)
            ' aContext is not passed on; worksheet initialisation uses only the initializer and
            ' the modify flag.
            Return InitWorksheetInfoDetails(aInitializer, aModifyFlag)
        End Function

        ''' <summary>
        ''' The info cards of a new worksheet: one per info profile of its type (RndvWtIp of
        ''' aInitializer.Template at TemplateVersion, in their sequence), each taken when the link's
        ''' assignment frequency says it is due at the reference date.
        ''' </summary>
        Private Function InitWorksheetInfoDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag) As ICollection(Of InfoCardStub)
            ' Template, TemplateVersion and WorksheetId must all have values; the .Value reads
            ' throw otherwise.
            Dim lTemplate = aInitializer.Template.Value, lTemplateVersion = aInitializer.TemplateVersion.Value
            Dim lTypeProfiles = Session.Context.RndvWtIp.Where(Function(x) x.WT = lTemplate AndAlso x.VERSION = lTemplateVersion).OrderBy(Function(x) x.SEQ).ToList()
            Dim lStubs As New List(Of KeyValuePair(Of InfoCardStub, IEntity))
            For Each lTypeProfile In lTypeProfiles
                Dim lIp = lTypeProfile.IP, lIpVersion = lTypeProfile.IP_VERSION
                ' A link to no fixed version (a negative one) follows the profile's active version.
                Dim lProfile = If(Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lIp AndAlso x.VERSION = lIpVersion),
                                  Session.Context.RndvIp.Where(Function(x) x.IP = lIp).OrderByDescending(Function(x) x.VERSION).FirstOrDefault())
                ' A type link whose profile has no version at all is skipped, so it produces no
                ' card.
                If lProfile Is Nothing Then Continue For
                ' Single() expects exactly one stub for the one profile passed in, and throws if
                ' GetInfoProfileStubs returns any other number.
                Dim lStub = GetInfoProfileStubs(aInitializer.WorksheetId.Value, Nothing, aInitializer.ShortDescription, aInitializer.Context, New List(Of RndvIp) From {lProfile}).Single().Key
                ' The stub keeps the link's IP_VERSION even when the profile row came from the
                ' fallback.
                lStub.InfoProfileVersion = lIpVersion
                ' Zero-based position among the profiles actually taken, with no gaps. For links
                ' with SEQ 10, 20 and 30 where the second profile is missing, the stubs get 0 and
                ' 1.
                lStub.Sequence = lStubs.Count
                lStub.ParentTemplate = lTemplate
                lStub.ParentTemplateVersion = lTemplateVersion
                ' The type link is passed as the entity so InitInfoDetails can read its frequency
                ' settings for each card.
                lStubs.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lStub, lTypeProfile))
            Next
            ' Without a reference date, the current time in the client's time zone is used.
            Return InitInfoDetails(lStubs, True, If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow()), ObjectType.Worksheet, aInitializer.WorksheetId.Value, aModifyFlag).ToList()
        End Function


        Protected Overrides Function UpdateEntity(aStubToUpdate As InfoCardStub) As InfoCardFullDTO
            Dim lEntity = Session.Context.RndvWsIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID, aStubToUpdate.NodeNumber)

            ' A missing card raises NotFound before anything is changed.
            If lEntity Is Nothing Then Throw New BusinessException(BusinessError.NotFound)

            lEntity.DESCRIPTION = aStubToUpdate.Description
            lEntity.DSP_TITLE = aStubToUpdate.DisplayTitle
            lEntity.IC_SHORT_DESC = aStubToUpdate.ShortDescription
            lEntity.WINSIZE_X = aStubToUpdate.WinSizeX
            lEntity.WINSIZE_Y = aStubToUpdate.WinSizeY
            lEntity.IS_PROTECTED = aStubToUpdate.IsProtected
            lEntity.HIDDEN = aStubToUpdate.IsHidden
            lEntity.MANUALLY_ADDED = aStubToUpdate.IsManuallyAdded
            lEntity.IC_CLASS = aStubToUpdate.InfoCardClass
            lEntity.LOG_HS = aStubToUpdate.LogHistory
            ' ALLOW_MODIFY is always reset to Modify, whatever the stub carries.
            lEntity.ALLOW_MODIFY = AllowModify.Modify
            lEntity.WHAT = What.WSInfoCardUpdate.GetDescription()
            lEntity.IMG_LINK = aStubToUpdate.ImageLink

            Dim lInfoCard = New InfoCardFullDTO()
            CustomMapper.Map(lEntity, lInfoCard)

            ' Access rights are read back from storage for this card, not taken from the stub.
            lInfoCard.AccessRights = AccessRights.GetHeaders(lEntity.WS, lEntity.IC, lEntity.ICNODE)

            ' Event 31 carries the card's IP_VERSION.
            InsertEvent(lEntity, 31, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lEntity.IP_VERSION))
            Return lInfoCard
        End Function

        Protected Overrides Function AddEntity(aStubToAdd As InfoCardStub) As InfoCardFullDTO
            Dim lRndvWsIc As New RndvWsIc()

            lRndvWsIc.IC_SHORT_DESC = aStubToAdd.ShortDescription
            lRndvWsIc.WS = aStubToAdd.ParentId
            lRndvWsIc.IC = aStubToAdd.ID
            lRndvWsIc.ICNODE = aStubToAdd.NodeNumber

            ' The card records the profile version it was made from; InitAndSaveInfoCardAttributes
            ' later loads the profile at this version.
            lRndvWsIc.IP_VERSION = aStubToAdd.InfoProfileVersion

            lRndvWsIc.DESCRIPTION = aStubToAdd.Description
            lRndvWsIc.IC_SHORT_DESC = aStubToAdd.ShortDescription
            lRndvWsIc.WINSIZE_X = aStubToAdd.WinSizeX
            lRndvWsIc.WINSIZE_Y = aStubToAdd.WinSizeY
            lRndvWsIc.IS_PROTECTED = aStubToAdd.IsProtected
            lRndvWsIc.HIDDEN = aStubToAdd.IsHidden
            lRndvWsIc.MANUALLY_ADDED = aStubToAdd.IsManuallyAdded
            lRndvWsIc.NEXT_II = Nothing
            lRndvWsIc.IC_CLASS = aStubToAdd.InfoCardClass
            lRndvWsIc.LOG_HS = aStubToAdd.LogHistory

            ' New cards start with this fixed status value, inactive, and with no next field.
            lRndvWsIc.SS = 1 * 1000 * 1000
            lRndvWsIc.ALLOW_MODIFY = AllowModify.Modify
            lRndvWsIc.ACTIVE = NullableBool.False
            lRndvWsIc.LC = aStubToAdd.Lifecycle
            lRndvWsIc.LC_VERSION = aStubToAdd.LifeCycleVersion
            lRndvWsIc.IMG_LINK = aStubToAdd.ImageLink
            lRndvWsIc.WHAT = What.WSInfoCard.GetDescription()
            lRndvWsIc.DSP_TITLE = aStubToAdd.DisplayTitle
            lRndvWsIc.FREQ_TP = aStubToAdd.FrequencyType
            lRndvWsIc.OverridableParentView = aStubToAdd.OverridableParentView

            Session.Context.RndvWsIc.AddFast(Session.Context, lRndvWsIc)
            ' The entity is added to the context before event 170 is raised with its IP_VERSION.
            InsertEvent(lRndvWsIc, 170, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lRndvWsIc.IP_VERSION))

            'retrieve dto and add it to the collection of infocards that will be returned
            Dim lInfoCard = New InfoCardFullDTO()
            CustomMapper.Map(lRndvWsIc, lInfoCard)
            ' A card added in this session is returned with Write access and the default rights
            ' list rather than rights read from storage.
            lInfoCard.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
            lInfoCard.AccessRights = AccessRights.GetDefaultAccessRights()

            Return lInfoCard
        End Function

        Protected Overrides Function GetEntity(aStubToGet As InfoCardStub) As InfoCardFullDTO
            ' Every call ends in a BusinessException, so single cards are never fetched through
            ' this base path.
            Throw New BusinessException(GetTranslatedException("InfoCardAssignment"))
        End Function

        Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As InfoCardStub) As IEnumerable(Of AttributeDTO)
            Dim lInfoCard = Session.Context.RndvWsIc.FindFast(Session.Context, aInfoCardStub.ParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
            ' The profile is loaded at the card's own IP_VERSION, not at the profile's latest
            ' version.
            Dim lInfoProfile = Session.Context.RndvIp.FindFast(Session.Context, lInfoCard.IC, lInfoCard.IP_VERSION)

            Dim lWtIp As RndvWtIp = Nothing
            ' The type link is only looked up when the stub has a Sequence; it is keyed by
            ' worksheet type, type version, profile and that sequence, and stays Nothing
            ' otherwise.
            If (aInfoCardStub.Sequence.HasValue) Then
                Dim lWorkSheet = Session.Context.RndvWs.FindFast(Session.Context, lInfoCard.WS)
                lWtIp = Session.Context.RndvWtIp.FindFast(Session.Context, lWorkSheet.WT, lWorkSheet.WT_VERSION, lInfoProfile.IP, aInfoCardStub.Sequence.Value)
            End If

            Return Attributes.PopulateAttributesFor(lInfoCard, lInfoProfile, lWtIp, Nothing)
        End Function

        Public Overrides Sub CheckCommentRequired(aInfoCards As List(Of InfoCardFullDTO), aParentId As Decimal?)
            ' Cards without fields are skipped, and the fields of all cards are checked in one
            ' call.
            Dim lAllInfoFields = aInfoCards.Where(Function(x) x.InfoFields IsNot Nothing).SelectMany(Function(x) x.InfoFields).ToList()
            InfoFields.CheckCommentRequired(lAllInfoFields, aParentId)

            ' Each attribute gets a path of card ID, card node, attribute ID, sequence (0 when it
            ' has none) and attribute version. For card 5 on node 2000000 with attribute 7, no
            ' sequence and version 3, that is {5, 2000000, 7, 0, 3}.
            Dim lAttributeHelpers As List(Of AttributeHelper) = aInfoCards.Where(Function(lIc) lIc.Attributes IsNot Nothing).SelectMany(Function(lIc) lIc.Attributes, Function(lIc, lIcAu) New AttributeHelper() With {.AttributeId = lIcAu.ID.Value, .Comment = lIcAu.Comment, .Value = lIcAu.Value, .AttributeVersion = lIcAu.ObjectVersion.Value, .PathIds = {lIc.ID.Value, lIc.InfoCardNodeNumber.Value, lIcAu.ID.Value, If(lIcAu.Sequence.HasValue, lIcAu.Sequence.Value, 0D), lIcAu.ObjectVersion.Value}}).ToList()

            Attributes.CheckCommentRequired(Of RndvWsIcAu)(lAttributeHelpers, aParentId)
        End Sub

        Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As InfoCardStub) As IEnumerable(Of Decimal)
            ' Tracked rows come first. If the context holds any card keys for this worksheet, only
            ' those are returned and the database is not queried.
            Dim lIds = Session.Context.RndvWsIcPk.Local.Where(Function(lIc) lIc.WS = aStub.ParentId).Select(Function(lIc) lIc.ICNODE).ToList()
            If lIds.Count > 0 Then Return lIds
            lIds = (From lIc In Session.Context.RndvWsIcPk
                    Where lIc.WS = aStub.ParentId).Select(Function(lIc) lIc.ICNODE).ToList()
            Return lIds
        End Function

        Protected Overrides Sub DeleteInfoCard(aInfoCardStub As InfoCardStub)
            Dim lParentId = aInfoCardStub.ParentId

            Dim lInfoCard = Session.Context.RndvWsIc.FindFast(Session.Context, lParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)

            If lInfoCard Is Nothing Then Throw New BusinessException(GetTranslatedException("NoInfoCard"))

            ' The card is not removed here; event 189 is raised with its worksheet, profile and
            ' node under the keys SC, IC and ICNODE.
            InsertEvent(lInfoCard, 189, New CustomKeyValuePair(Of String, Object)("SC", lInfoCard.WS), New CustomKeyValuePair(Of String, Object)("IC", lInfoCard.IC), New CustomKeyValuePair(Of String, Object)("ICNODE", lInfoCard.ICNODE))
        End Sub

        Protected Overrides Function GetNextInfoProfiles(aInfoCardToAdd As InfoCardStub) As List(Of Decimal)
            Dim lSheet = Session.Context.RndvWs.FindFast(Session.Context, aInfoCardToAdd.ParentId)
            ' An unknown worksheet gives an empty list rather than an error.
            If (lSheet Is Nothing) Then Return New List(Of Decimal)()
            Dim lWorkType = lSheet.RndvWt
            Dim lConfiguredIps = Session.Context.RndvWtIp.Where(Function(x) x.WT = lWorkType.WT AndAlso x.VERSION = lWorkType.VERSION)
            ' Takes the profile's highest-SEQ link on the worksheet type. With links A at SEQ 10,
            ' B at 20, A at 30 and C at 40, adding A returns only C.
            Dim lLastAddedIp = lConfiguredIps.Where(Function(x) x.IP = aInfoCardToAdd.ID).OrderByDescending(Function(x) x.SEQ).FirstOrDefault()
            If lLastAddedIp IsNot Nothing Then
                Dim lNextIps = lConfiguredIps.Where(Function(x) x.SEQ > lLastAddedIp.SEQ).OrderBy(Function(x) x.SEQ).ToList()
                ' An empty list comes back when the profile is not linked to the type or is
                ' already the last in sequence.
                If lNextIps.Any Then Return lNextIps.Select(Function(x) x.IP).ToList()
            End If
            Return New List(Of Decimal)()
        End Function

        Protected Overrides Function CreateAndAddInfoCards(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aInfoProfiles As List(Of GenericDTOKeys), ByRef aErrors As List(Of String)) As IEnumerable(Of InfoCardStub)
            ' Fixed once, so all cards created in this call share the same reference time.
            Dim lTimeStamp = If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow())
            Dim lWorkSheet = Session.Context.RndvWs.FindFast(Session.Context, aInitializer.WorksheetId)

            'check that information profiles are configured
            If (lWorkSheet.ALLOW_ANY_IP <> NullableBool.True AndAlso Not areConfigured(lWorkSheet.WT, lWorkSheet.WT_VERSION, aInfoProfiles)) Then
                Throw New BusinessException(GetTranslatedException("InfoProfileNotConfigured"))
            End If

            Dim lInfoProfiles As List(Of RndvIp) = GetInfoProfiles(aInfoProfiles)

            ' WT and WT_VERSION must have values here; refused profiles land in aErrors and get no
            ' history entry or stub.
            Dim lInfoProfilesToAdd = GetFilteredOoAssignedInfoProfiles(lWorkSheet.WS, lWorkSheet.WT.Value, lWorkSheet.WT_VERSION.Value, lInfoProfiles, aErrors)
            For Each lInfoProfile In lInfoProfilesToAdd
                ' History is written on the worksheet for each accepted profile before its stub is
                ' built.
                History.AddHistoryToEntity(lWorkSheet, What.InfoCard.GetDescription(), $"Info Card from Info Profile '{lInfoProfile.SHORT_DESC}' with version {lInfoProfile.VERSION} added manually on ", "InfoCard manually added.")
            Next


            Dim lInfoProfileStubs As List(Of KeyValuePair(Of InfoCardStub, IEntity)) = GetInfoProfileStubs(aInitializer.WorksheetId.Value, Nothing, aInitializer.ShortDescription, aInitializer.Context, lInfoProfilesToAdd)
            ' Uses ObjectType.WorksheetInfoCard, while initialising a new worksheet uses
            ' ObjectType.Worksheet.
            Dim lStubs As List(Of InfoCardStub) = InitInfoDetails(lInfoProfileStubs, True, lTimeStamp, ObjectType.WorksheetInfoCard, aInitializer.WorksheetId.Value, aModifyFlag).ToList
            'imports are always manually added
            For Each stub In lStubs
                stub.IsManuallyAdded = NullableBool.True
            Next
            Return lStubs
        End Function
#End Region
#End Region

    End Class

End Namespace
