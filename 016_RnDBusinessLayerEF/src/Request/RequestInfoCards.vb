' Reads and saves the info cards attached to a request. Header and full queries map RndvRqIc rows
' to DTOs. The save path updates attributes and access rights card by card, hands the card rows to
' InfoCardBase.UpdateInfoCards, and then updates calculation formulas for requests that use a
' formula workbench. UpdateInfoFields saves the fields of one card: it inserts new fields with
' node numbers placed 1000000 apart above the highest existing one, maps changed fields onto their
' entities, records events, and emits delete events for fields the caller no longer sends. The
' Overrides members give the base class request-specific behaviour, such as building cards from
' the request template's info profiles or from manual picks checked against the template's Manual
' and Once frequencies. Helper objects for attributes, access rights, history, time zone,
' spreadsheets and the formula workbench are created lazily from the same Session and then reused.
#Region "Imports"

Imports System.Data.Entity
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.FWB.Factory
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Exceptions
Imports RnD.BusinessLayer.Interfaces.FWB.Factory
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports Exceptions = RnD.Common.Exceptions

#End Region

Namespace Request

  ''' <summary>
  ''' The Overrides members below supply the request-specific parts to InfoCardBase: the RndvRqIc,
  ''' RndvRqIi and RndvRqIcAu entity sets, and the template links stored in RndvRtIp.
  ''' </summary>
  Friend Class RequestInfoCards
    Inherits InfoCardBase
    Implements IRequestInfoCards

#Region "Private variables and Log"

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(RequestInfoCards))
    ''' <summary>
    ''' Each of these fields backs a lazily initialized property at the end of the class and stays
    ''' Nothing until that property is first read. None of them is ever reset, so one instance keeps
    ''' its helpers for its whole lifetime.
    ''' </summary>
    Private _mHistory As History.History
    Private mRequestInfoCardAccessRights As RequestInfoCardAccessRights
    Private mRequestInfoCardAttributes As RequestInfoCardAttributes
    Private mFormulaWorkbench As IFormulaWorkbench
    Private mRequestInfoFields As RequestInfoField
    Private mTimeZone As Timezone.TimeZone
    Private mRequestSpreadSheetInfoField As RequestSpreadSheetInfoField

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only hands the session to the base class; no helper is created here.
    ''' </summary>
    Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#End Region

#Region "IRequestInfoCards implementation"

    ''' <summary>
    ''' Gets all infocard headers.
    ''' </summary>
    ''' <returns>List of infocard headers. </returns>
    Public Function GetHeaders() As IQueryable(Of InfoCardHeaderDTO) Implements IRequestInfoCards.GetHeaders
      ' Returns a deferred query over the RndvRqIc rows of every request, ordered by ICNODE, and
      ' nothing runs until the caller enumerates it. IpEffectiveDateTime is Nothing for a card
      ' that has no related RndvIp row.
      Return (From lIC In Session.Context.RndvRqIc
        Order By lIC.ICNODE).Select(Function(lIC) New InfoCardHeaderDTO With {.ID = lIC.IC,
                                        .InfoCardNodeNumber = lIC.ICNODE,
                                        .InfoProfileVersion = lIC.IP_VERSION,
                                        .Description = lIC.DESCRIPTION,
                                        .DisplayTitle = lIC.DSP_TITLE,
                                        .ShortDescription = lIC.IC_SHORT_DESC,
                                        .WindowSizeX = lIC.WINSIZE_X,
                                        .WindowSizeY = lIC.WINSIZE_Y,
                                        .IsProtected = lIC.IS_PROTECTED,
                                        .IsHidden = lIC.HIDDEN,
                                        .IsManuallyAdded = lIC.MANUALLY_ADDED,
                                        .ImageLink = lIC.IMG_LINK,
                                        .NextInfoField = lIC.NEXT_II,
                                        .InfoCardClass = lIC.IC_CLASS,
                                        .LogHistory = lIC.LOG_HS,
                                        .AllowModify = lIC.ALLOW_MODIFY,
                                        .AccessRight = lIC.AR,
                                        .Active = lIC.ACTIVE,
                                        .LifeCycle = lIC.LC,
                                        .LifeCycleVersion = lIC.LC_VERSION,
                                        .Status = lIC.SS,
                                        .IpEffectiveDateTime = If(lIC.RndvIp IsNot Nothing, lIC.RndvIp.EFFECTIVE_FROM, Nothing)
                                        })
    End Function

    ''' <summary>
    ''' Gets info card headers of given request mapped to <see cref="InfoCardFullDTO"></see>
    ''' without info fields, access rights and attributes.
    ''' </summary>
    Public Function GetLazy(aRequestId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements IRequestInfoCards.GetLazy
      ' AddressOf turns the mapper into a delegate, so Select binds to the in-memory overload: the
      ' filtered and ordered rows are loaded first and then mapped. ToList materializes them
      ' because the loop below sets properties and runs further queries on each DTO.
      Dim lList = (From lIC In Session.Context.RndvRqIc
                   Where lIC.RQ = aRequestId
                   Order By lIC.ICNODE).Select(AddressOf CustomMapper.RndvRqIc_HeaderDTO).ToList()
      PopulateInfoCardIcons(lList)
      For Each lInfoCard In lList
        ' Derived per card from the info profile's effective date, which the header mapping copied
        ' into IpEffectiveDateTime.
        lInfoCard.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lInfoCard.IpEffectiveDateTime)
        ' This runs one query per card. Only fields whose MANDATORY equals ThreeState.Yes
        ' count.
        lInfoCard.HasMandatoryInfoFields = Session.Context.RndvRqIi.Where(
          Function(lIi) lIi.MANDATORY = ThreeState.Yes AndAlso
                        lIi.RQ = lInfoCard.ParentID AndAlso
                        lIi.IC = lInfoCard.ID AndAlso
                        lIi.ICNODE = lInfoCard.InfoCardNodeNumber).Any()

        ' The lazy variant gives empty collections, not Nothing, so callers can enumerate
        ' InfoFields, AccessRights and Attributes without null checks. GetAll is the call that
        ' loads their contents.
        lInfoCard.InfoFields = New List(Of InfoFieldFullDTO)
        lInfoCard.AccessRights = New List(Of AccessRightDTO)
        lInfoCard.Attributes = New List(Of AttributeDTO)
        ' Replaces whatever class the mapper set, so every DTO built by this class reports "RQ";
        ' GetAll does the same.
        lInfoCard.InfoCardClass = "RQ"
      Next
      ' The result wraps an in-memory list, so any further LINQ the caller applies runs as LINQ to
      ' Objects, not against the database.
      Return lList.AsQueryable()
    End Function

    ''' <summary>
    ''' Gets complete infocard data with access rights and attribute values for given requestID.
    ''' </summary>
    ''' <returns>List of infocards.</returns>
    Public Function GetAll(aRequestId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements IRequestInfoCards.GetAll
      Dim lList = (From lIC In Session.Context.RndvRqIc
                   Where lIC.RQ = aRequestId
                   Order By lIC.ICNODE).Select(CustomMapper.RndvRqIc_FullDTO).ToList()
      PopulateAdditionalProperties(lList)
      ' Fields of all cards are gathered into one list so that FillValueList is called once for
      ' the whole request rather than once per card.
      Dim lInfoFields As New List(Of InfoFieldFullDTO)
      For Each lInfoCard In lList
        ' Relies on the full mapper having set InfoFields on every card; ToList on a Nothing
        ' collection throws.
        lInfoFields.AddRange(lInfoCard.InfoFields.ToList())
        lInfoCard.InfoCardClass = "RQ"
      Next lInfoCard
      ' ParentType is instance state. It is set right before FillValueList and stays Request for
      ' any later call on this object.
      ParentType = HasInfoCardsAndAttributesImplementations.Request
      FillValueList(lInfoFields)
      Return lList.AsQueryable()
    End Function

    ''' <summary>
    ''' Updates all information related to InfoCards (as IAuditableEntities) with a given list of InfoCard as DTO objects
    ''' </summary>
    ''' <param name="aNewInfoCardDTOs">List of infoCard DTO objects</param>
    ''' <param name="aOldInfoCardDTOs">List of infoCard DTO objects representing current system state</param>
    ''' <param name="aParentId">Id of parent request</param>
    ''' <param name="aParent">Parent DTO object containing hidden status
    ''' (.Hidden = 1 when hidden, .Hidden = null when visible)</param>
    Public Overloads Sub UpdateInfoCards(aNewInfoCardDTOs As List(Of InfoCardFullDTO),
                                         aOldInfoCardDTOs As List(Of InfoCardFullDTO),
                                         aParentId As Decimal?,
                                         aParent As IHasInfoCards) Implements IRequestInfoCards.UpdateInfoCards
      'Update InfoCards
      Dim lInfoCard As RndvRqIc
      ' The new and old lists are paired by index, so aOldInfoCardDTOs must hold the same card at
      ' each position and be at least as long as aNewInfoCardDTOs. A shorter old list throws
      ' ArgumentOutOfRangeException.
      For i As Integer = 0 To aNewInfoCardDTOs.Count - 1
        ' The entity is located by request, card ID and node number so that the attribute and
        ' access-right changes of this card are applied against it.
        lInfoCard = Session.Context.RndvRqIc.FindFast(Session.Context, aNewInfoCardDTOs(i).ParentID, aNewInfoCardDTOs(i).ID,
                                                      aNewInfoCardDTOs(i).InfoCardNodeNumber)

        ' Attributes and access rights are compared only when both the new and the old DTO carry a
        ' list. An empty list still takes part; only Nothing skips the update.
        If Not (aNewInfoCardDTOs(i).Attributes Is Nothing Or aOldInfoCardDTOs(i).Attributes Is Nothing) Then
          Attributes.Update(aNewInfoCardDTOs(i).Attributes.ToList(), aOldInfoCardDTOs(i).Attributes.ToList(), lInfoCard)
        End If

        If Not (aNewInfoCardDTOs(i).AccessRights Is Nothing OrElse aOldInfoCardDTOs(i).AccessRights Is Nothing) Then
          AccessRights.Update(aNewInfoCardDTOs(i).AccessRights.ToList(), aOldInfoCardDTOs(i).AccessRights.ToList(), lInfoCard)
        End If
      Next

      ' The card rows themselves are handled by the InfoCardBase implementation, which receives
      ' the same two lists, the parent ID and the parent.
      MyBase.UpdateInfoCards(aNewInfoCardDTOs, aOldInfoCardDTOs, aParentId, aParent)

      ' TryCast gives Nothing for any IHasInfoCards that is not a RequestFullDTO, so those parents
      ' skip formula updates. HasFormulaWorkbench must be NullableBool.True; False and unset both
      ' skip it. The formulas receive the old card list, not the new one.
      Dim lRequestParent = TryCast(aParent, RequestFullDTO)
      If lRequestParent IsNot Nothing AndAlso
         lRequestParent.HasFormulaWorkbench = NullableBool.True Then
        FormulaWorkbench.UpdateInfoFieldCalculationFormulas(lRequestParent, aOldInfoCardDTOs)
      End If

    End Sub

    ''' <summary>
    ''' Gets all InfoFields saved on one InfoCard.
    ''' </summary>
    ''' <param name="aInfoCardId">ID of InfoCard.</param>
    ''' <param name="aInfoCardNode">Node number of InfoCard.</param>
    ''' <param name="aRequestId">RequestId.</param>
    ''' <returns>List of InfoFields.</returns>
    Public Overloads Function GetInfoFieldsOfInfoCard(aInfoCardId As Decimal, aInfoCardNode As Decimal, aRequestId As Decimal) As IEnumerable(Of InfoFieldDTO) Implements IRequestInfoCards.GetInfoFieldsOfInfoCard
      ' FindFast takes request, card ID and node in that order, which differs from the order of
      ' this method's parameters.
      Dim lInfoCard As RndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, aRequestId, aInfoCardId, aInfoCardNode)
      Return RequestInfoField.GetInfoFields(lInfoCard, True)
    End Function

    ''' <summary>
    ''' Saves list of InfoFields (if InfoField ID equals null inserts new InfoField).
    ''' Newly added InfoFields (ID = null) needs to have InfoFieldNodeNumber set.
    ''' (Everything else behaves like autoincrement.)
    '''  </summary>
    Public Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO),
                                     aInfoCardId As Decimal,
                                     aInfoCardNode As Decimal,
                                     aParentId As Decimal) As List(Of InfoFieldDTO) Implements IRequestInfoCards.UpdateInfoFields
      ' A protected card rejects the whole batch before any field is touched, so no field of it is
      ' saved.
      Dim lInfoCard As RndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
      If lInfoCard.IS_PROTECTED = ThreeState.Yes Then
        Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("InfoCardProtected"))
      End If

      Dim lChanged As Boolean = False

      ' Snapshot of the card's fields taken before any insert. Fields created below are not in it,
      ' so the delete step at the end cannot pick them up.
      Dim lInfoFieldsOnDb As List(Of RndvRqIi) = lInfoCard.RndvRqIi.ToList()
      Dim lInfoFieldsUpdated As New List(Of RndvRqIi)
      ' New node numbers continue from the highest existing IINODE, adding 1000000 per new field
      ' in list order. Example: existing nodes 1000000 and 3000000 give new fields 4000000 and
      ' 5000000; on a card with no fields the first new one gets 1000000.
      Dim lNewNode As Decimal = Decimal.Zero

      If lInfoFieldsOnDb.Any Then
        lNewNode = lInfoFieldsOnDb.Max(Function(x) x.IINODE)
      End If

      For Each lInfoField As InfoFieldDTO In aInfoFields
        If lInfoField.IsNewEntity Then
          lNewNode += 1000000
          ' CreateNewInfoField narrows the node with CInt, so a node above Integer.MaxValue
          ' (2147483647) throws OverflowException; with steps of 1000000 that is first reached at
          ' 2148000000.
          CreateNewInfoField(aParentId, aInfoCardId, aInfoCardNode, lInfoField, lNewNode)
          ' The assigned node is written back into the caller's DTO, which is also the returned
          ' list, so the caller learns the node of each inserted field.
          lInfoField.InfoFieldNodeNumber = lNewNode
        Else
          ' UpdateInfoField sits left of OrElse so that it runs for every existing field. With
          ' lChanged on the left, short-circuiting would skip the mapping of every field after the
          ' first change.
          lChanged = UpdateInfoField(lInfoField, aParentId, aInfoCardId, aInfoCardNode,
                                     lInfoField.ID, lInfoField.InfoFieldNodeNumber) OrElse lChanged
          ' A sent field counts as kept only if a row on the card matches both its II and its
          ' IINODE. A field that matches nothing is still passed to UpdateInfoField above but is
          ' not added to the kept list.
          Dim lUpdatedInfoField = lInfoFieldsOnDb.Where(
            Function(x) x.II = lInfoField.ID.Value AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber.Value).FirstOrDefault()
          If lUpdatedInfoField IsNot Nothing Then
            lInfoFieldsUpdated.Add(lUpdatedInfoField)
          End If
        End If
      Next lInfoField
      ' IC_II_UPDATED is recorded on every call, even when nothing differs. INFO_VALUE_CHANGED
      ' depends on the value and layout comparison in MapInfoField.
      InsertEvent(lInfoCard, EventType.IC_II_UPDATED)
      If lChanged Then
        InsertEvent(lInfoCard, EventType.INFO_VALUE_CHANGED)
      End If

      ' Except uses the default equality of RndvRqIi. The kept entries are the same instances
      ' taken from lInfoFieldsOnDb, so they drop out, and every row not matched by a sent DTO
      ' remains. An empty aInfoFields therefore marks all current fields of the card.
      Dim lInfoFieldsToDelete = lInfoFieldsOnDb.Except(lInfoFieldsUpdated)
      If lInfoFieldsToDelete.Any() Then
        DeleteInfoFields(lInfoFieldsToDelete)
      End If

      ' The input list is returned with the node numbers of new fields filled in.
      Return aInfoFields
    End Function

    ''' <summary>
    ''' Inserts an event for each InfoField to delete.
    ''' </summary>
    Private Sub DeleteInfoFields(lInfoFieldsToDelete As IEnumerable(Of RndvRqIi))
      ' Each field is handled only by a DeleteInfoField event carrying its IE_VERSION; this method
      ' removes nothing from Session.Context.
      For Each lInfoField As RndvRqIi In lInfoFieldsToDelete
        InsertEvent(lInfoField, EventType.DeleteInfoField, New CustomKeyValuePair(Of String, Object)() With {.Key = "IE_VERSION", .Value = lInfoField.IE_VERSION})
      Next lInfoField
    End Sub

    ''' <summary>
    ''' Creates a new InfoField on the given InfoCard.
    ''' </summary>
    Private Sub CreateNewInfoField(aParentId As Decimal,
                                   aInfoCardId As Decimal,
                                   aInfoCardNode As Decimal,
                                   lInfoField As InfoFieldDTO,
                                   lInfoFieldNode As Decimal)
      ' The card is loaded again by key only so that the history entry at the end can be attached
      ' to it.
      Dim lInfoCard As RndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)

      ' The stub carries the card's key and the DTO's spreadsheet into InfoFields.CreateInfoField.
      Dim lInfoCardStub As New Stubs.InfoCardStub()
      lInfoCardStub.ParentId = aParentId
      lInfoCardStub.ID = aInfoCardId
      lInfoCardStub.NodeNumber = aInfoCardNode
      lInfoCardStub.SpreadSheet = lInfoField.SpreadSheet

      ' The field definition is found from the DTO's ID and ObjectVersion; its SHORT_DESC and
      ' VERSION go into the history text below.
      Dim lIe As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, lInfoField.ID, lInfoField.ObjectVersion)
      ' Position, flags and display settings of the new field come from the DTO, not from the
      ' definition.
      Dim lRndvIpIe As New RndvIpIe With {
              .IE = lInfoField.ID.Value,
              .POS_X = lInfoField.PositionX,
              .POS_Y = lInfoField.PositionY,
              .IS_PROTECTED = lInfoField.IsProtected,
              .MANDATORY = lInfoField.IsMandatory,
              .HIDDEN = lInfoField.IsHidden,
              .DSP_TITLE = lInfoField.DisplayTitle,
              .DSP_ROWS = lInfoField.DisplayRows,
              .DSP_LEN = lInfoField.DisplayLength,
              .IDENTIFIER = lInfoField.Identifier
              }

      Dim lRndvObjects As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.InfoField, Session.Context)

      ' ObjectVersion must have a value, or .Value throws InvalidOperationException; the node
      ' number has already been checked against the Integer range by CInt.
      InfoFields.CreateInfoField(lInfoCardStub, lIe, lRndvIpIe, CInt(lInfoFieldNode), lRndvObjects, lInfoField.ObjectVersion.Value)
      History.AddHistoryToEntity(lInfoCard, What.II_ADDED_TO_IC.GetDescription(),
                                 String.Format("Info Field of Info Field Definition '{0}' with version {1} added manually on ", lIe.SHORT_DESC, lIe.VERSION),
                                 "InfoField manually added.")
    End Sub

    ''' <summary>
    ''' Updates an existing InfoField with new InfoFieldValue and Position.
    ''' </summary>
    ''' <returns>True when InfoFieldValue was changed.</returns>
    Private Function UpdateInfoField(aInfoField As InfoFieldDTO, aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal,
                                     aInfoFieldId As Decimal?, aInfoFieldNodeNumber As Decimal?) As Boolean
      ' The row is located by the DTO's own ID and node number, and whatever the lookup returns is
      ' passed to MapInfoField.
      Dim lInfoField As RndvRqIi = Session.Context.RndvRqIi.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode,
                                                                     aInfoFieldId, aInfoFieldNodeNumber)
      Return MapInfoField(aInfoField, lInfoField)
    End Function

    ''' <summary>
    ''' Maps info filed from DTO to Entity
    ''' </summary>
    ''' <param name="aSource">Represents info filed to be mapped from</param>
    ''' <param name="aDestination">Represents info filed to be mapped to</param>
    Private Function MapInfoField(aSource As InfoFieldDTO, aDestination As RndvRqIi) As Boolean
      If aSource Is Nothing Then
        Throw New ArgumentNullException("aSource")
      End If

      If aDestination Is Nothing Then
        aDestination = New RndvRqIi
      End If

      ' The change flag is computed before the destination is overwritten. It covers the value,
      ' position, title, rows and length. VB string comparison treats Nothing and "" as equal, so
      ' switching a title between those two does not count as a change.
      Dim lIsChanged As Boolean = aSource.InfoFieldValue <> aDestination.IIVALUE OrElse
                                   aSource.PositionX <> aDestination.POS_X OrElse
                                   aSource.PositionY <> aDestination.POS_Y OrElse
                                   aSource.DisplayTitle <> aDestination.DSP_TITLE OrElse
                                   aSource.DisplayRows <> aDestination.DSP_ROWS OrElse
                                   aSource.DisplayLength <> aDestination.DSP_LEN

      ' Every key is read with .Value, so ParentId, InfoCard, InfoCardNodeNumber, ID and
      ' InfoFieldNodeNumber must all be set. A missing one throws partway through, after the
      ' change flag has been computed and possibly after some key columns have been written.
      aDestination.RQ = aSource.ParentId.Value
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
      Return lIsChanged
    End Function

    ''' <summary>
    ''' Returns list of info profiles assigned to request and removes already assigned info profiles
    ''' </summary>
    ''' <param name="aRequestId">Represents request that is checked</param>
    ''' <param name="aRequestTemplateId">Represents request template as a base for request</param>
    ''' <param name="aRequestTemplateVersion">Represents version of request template as a base for request</param>
    ''' <param name="aInfoProfiles">Represents complete list of info profiles assigned to request template</param>
    ''' <param name="aErrors">Represents list of errors that could have been thrown by calling this method</param>
    ''' <returns>List of info profiles assigned to request and removes already assigned info profiles</returns>
    Private Function GetFilteredOoAssignedInfoProfiles(aRequestId As Decimal,
                                                       aRequestTemplateId As Decimal,
                                                       aRequestTemplateVersion As Decimal,
                                                       aInfoProfiles As List(Of RndvIp),
                                                       ByRef aErrors As List(Of String)) As List(Of RndvIp)
      ' Profiles whose template link has FREQ_TP Once and that already have a card on the request
      ' are left out and reported in aErrors. All other profiles pass, including profiles with no
      ' link in the template. Example: A (Once, already on the request) and B (Manual) give [B]
      ' plus one message for A. aErrors must already be a list.
      Dim lResult As New List(Of RndvIp)

      '' add those infoCards
      For Each lInfoProfile As RndvIp In aInfoProfiles
        ' One query per profile, matched on template, template version and IP.
        Dim lRndvRtIp = Session.Context.RndvRtIp.FirstOrDefault(
          Function(x) x.RT = aRequestTemplateId AndAlso
                      x.VERSION = aRequestTemplateVersion AndAlso
                      x.IP = lInfoProfile.IP)
        '' check if this info card can be added once per request
        If lRndvRtIp IsNot Nothing AndAlso lRndvRtIp.FREQ_TP = FrequencyType.Once AndAlso
           AlreadyAssignedInfoProfile(aRequestId, lInfoProfile.IP) Then
          aErrors.Add(String.Format(GetTranslatedException("InfoCardCanNotBeAssignedTwice"), lInfoProfile.SHORT_DESC))
          Continue For
        End If


        '' just add this infoCard
        lResult.Add(lInfoProfile)
      Next

      '' return filtered result

      Return lResult
    End Function

    ''' <summary>
    ''' Matches IC against the profile ID for any node number. ToList loads the matching rows only
    ''' to count them.
    ''' </summary>
    Private Function AlreadyAssignedInfoProfile(aRequestId As Decimal, aInfoProfile As Decimal) As Boolean
      Return Session.Context.RndvRqIc.Where(Function(x) x.RQ = aRequestId AndAlso x.IC = aInfoProfile).ToList.Count > 0
    End Function

    ''' <summary>
    ''' Deletes all entitites that are related to given InfoCard
    ''' </summary>
    Friend Sub DeleteInfoCardRelatedEntities(aRequestInfoCardParam As Stubs.InfoCardStub)
      ' Related rows are marked for removal first: info fields, attributes and history, then the
      ' card row last. Remove only marks the entities; the rows are deleted when the context
      ' saves.
      Dim lRndvRqIi = Session.Context.RndvRqIi.FindFast(Session.Context, aRequestInfoCardParam.ParentId, aRequestInfoCardParam.ID,
                                                        aRequestInfoCardParam.ID, aRequestInfoCardParam.NodeNumber)
      Session.Context.RndvRqIi.Remove(lRndvRqIi)

      Dim lRndvRqIcAu = Session.Context.RndvRqIcAu.FindFast(Session.Context, aRequestInfoCardParam.ParentId, aRequestInfoCardParam.ID,
                                                            aRequestInfoCardParam.ID, aRequestInfoCardParam.NodeNumber)
      Session.Context.RndvRqIcAu.Remove(lRndvRqIcAu)

      Dim lRndvRqIcHs = Session.Context.RndvRqIcHs.FindFast(Session.Context, aRequestInfoCardParam.ParentId, aRequestInfoCardParam.ID,
                                                            aRequestInfoCardParam.ID, aRequestInfoCardParam.NodeNumber)
      Session.Context.RndvRqIcHs.Remove(lRndvRqIcHs)

      Dim lRndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, aRequestInfoCardParam.ParentId, aRequestInfoCardParam.ID,
                                                        aRequestInfoCardParam.ID, aRequestInfoCardParam.NodeNumber)
      Session.Context.RndvRqIc.Remove(lRndvRqIc)
    End Sub

    ''' <summary>
    ''' Copies all <see cref="RndvRqIc"></see> from aSourceRequestId for aDestinationRequestId
    ''' NOTE: it's changes Object Context 
    ''' </summary>
    Friend Function CopyInfoCards(aSourceRequestId As Decimal,
                                         aDestinationRequestId As Decimal) As List(Of InfoCardFullDTO)

      Dim lInfoCardDTOs As New List(Of InfoCardFullDTO)()

      '' Get from DB
      Dim lRndvRqIcDB As List(Of RndvRqIc) =
          (From lRequestInfoCard In Session.Context.RndvRqIc.AsNoTracking()
           Where lRequestInfoCard.RQ = aSourceRequestId).ToList()

      For Each lRndvRqIc In lRndvRqIcDB

        '; RndvRqIcLang is also copied
        Dim lRndvRqIcLangs = lRndvRqIc.RndvRqIcLang

        '' Attributes
        Dim lInfoCardAttributeDTOs As New List(Of AttributeDTO)

        ' One attribute query runs per card, keyed on the source request, IC and ICNODE.
        Dim lRequestInfoCardAttributes As List(Of RndvRqIcAu) =
            (From lInfoCardAttributes In Session.Context.RndvRqIcAu.AsNoTracking()
             Where lInfoCardAttributes.RQ = aSourceRequestId AndAlso lInfoCardAttributes.IC = lRndvRqIc.IC AndAlso lInfoCardAttributes.ICNODE = lRndvRqIc.ICNODE).ToList()

        For Each lRndvRqIcAttributes In lRequestInfoCardAttributes

          '' change what
          lRndvRqIcAttributes.RQ = aDestinationRequestId
          ' Copied attributes are recorded as entered values for the destination request.
          lRndvRqIcAttributes.WHAT = What.ATTRIBUTE_VALUE_ENTERED.GetDescription()
          Session.Context.RndvRqIcAu.AddFast(Session.Context, lRndvRqIcAttributes)

          '' for returning info card background attributes
          Dim attribute As New AttributeDTO
          ' The DTO is mapped after RQ was changed, so the returned attributes already carry the
          ' destination request.
          CustomMapper.Map(lRndvRqIcAttributes, attribute)
          lInfoCardAttributeDTOs.Add(attribute)

        Next

        '' copy info card from source Request

        '' create and change new Request info card
        lRndvRqIc.RQ = aDestinationRequestId
        ' The copy gets status 1000000D, the same value AddEntity gives a new card. LC_VERSION is
        ' replaced by the active version of the card's life cycle, cached per LC in the session
        ' cache. The validator runs only the first time an LC is seen, and LC must have a value.
        lRndvRqIc.SS = 1000000D
        lRndvRqIc.LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(lRndvRqIc.LC.Value, Function() VersionValidator.GetActiveVersion(Of RndvLc)(lRndvRqIc.LC.Value, Decimal.MinusOne))
        lRndvRqIc.OverridableParentView = lRndvRqIc
        lRndvRqIc.UseConfigurationalLanguageData = False

        '' create and change new Request info card language
        For Each lRndvRqIcLang In lRndvRqIcLangs
          ' Language rows are switched to the destination request and reassigned to the copied
          ' card.
          lRndvRqIcLang.RQ = aDestinationRequestId
        Next
        lRndvRqIc.RndvRqIcLang = lRndvRqIcLangs

        lRndvRqIc.WHAT = What.RequestInfoCardCreated.GetDescription()
        Session.Context.RndvRqIc.AddFast(Session.Context, lRndvRqIc)
        InsertEvent(lRndvRqIc, EventType.RequestInfoCardCreated,
                    New CustomKeyValuePair(Of String, Object)("IP_VERSION", lRndvRqIc.IP_VERSION))

        '' return info card DTO
        Dim lInfoCardDTO As New InfoCardFullDTO
        CustomMapper.Map(lRndvRqIc, lInfoCardDTO)
        ' Info fields are copied by card ID and node number from the source request to the
        ' destination request; ICNODE is kept unchanged, so each copy has the same node as its
        ' source card.
        lInfoCardDTO.InfoFields = InfoFields.CopyInfoFields(lRndvRqIc.IC, lRndvRqIc.ICNODE, aSourceRequestId, aDestinationRequestId)
        lInfoCardDTO.Attributes = lInfoCardAttributeDTOs
        lInfoCardDTOs.Add(lInfoCardDTO)
      Next

      Return lInfoCardDTOs
    End Function

    ''' <summary>
    ''' Call attribute value validation.
    ''' </summary>
    ''' <param name="aInfoCards"></param>
    ''' <param name="aParentId"></param>
    Public Overrides Sub CheckCommentRequired(aInfoCards As List(Of InfoCardFullDTO), aParentId As Decimal?)
      ' Cards whose InfoFields or Attributes are Nothing are skipped by the Where filters instead
      ' of throwing.
      Dim lInfoFields As List(Of InfoFieldFullDTO) =
            aInfoCards.Where(Function(x) x.InfoFields IsNot Nothing).SelectMany(Function(x) x.InfoFields).ToList
      InfoFields.CheckCommentRequired(lInfoFields, aParentId)

      ' PathIds holds card ID, card node, attribute ID, sequence (0 when unset) and attribute
      ' version. Example: card 12 at node 2000000 with attribute 7, no sequence, version 3 gives
      ' {12, 2000000, 7, 0, 3}. The ID, node and ObjectVersion values must be set.
      Dim lAttributes As List(Of Common.AttributeHelper) =
            aInfoCards.Where(Function(lIc) lIc.Attributes IsNot Nothing).SelectMany(Function(lIc) lIc.Attributes,
                                               Function(lIc, lIcAu) New Common.AttributeHelper With
                                                {
                                                  .AttributeId = lIcAu.ID.Value,
                                                  .Comment = lIcAu.Comment,
                                                  .Value = lIcAu.Value,
                                                  .AttributeVersion = lIcAu.ObjectVersion.Value,
                                                  .PathIds = New Decimal() {lIc.ID.Value, lIc.InfoCardNodeNumber.Value,
                                                                            lIcAu.ID.Value,
                                                                            If(lIcAu.Sequence.HasValue,
                                                                               lIcAu.Sequence.Value,
                                                                               Decimal.Zero),
                                                                            lIcAu.ObjectVersion.Value}
                                                }).ToList()
      Attributes.CheckCommentRequired(Of RndvRqIcAu)(lAttributes, aParentId)
    End Sub

#End Region 'IRequestInfoCards implementation

#Region "Protected implementation"

    ''' <summary>
    ''' Gets authorization of info card for request object type.
    ''' </summary>
    ''' <param name="aStubToAuthorize">Info card stub to authorize.</param>
    ''' <returns>Info card authorization.</returns>
    Protected Overrides Function GetAuthorization(aStubToAuthorize As Stubs.InfoCardStub,
                                                  Optional aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
      Return Session.Authorizer.GetRequestInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
    End Function

    Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber,
                                                  lNewNodeNr As Decimal)
    End Sub

    Protected Overrides Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO) Implements IRequestInfoCards.TrySetSpreadSheet
      ' Only spreadsheet fields are handled. For any other display type, or when no row matches
      ' the five key values, SpreadSheet keeps its current value. Every key is read with .Value
      ' and must be set.
      If aInfoField.DisplayType = DisplayType.SpreadSheet Then
        ' try to load spreadsheet
        Dim lInfoField As RndvRqIi = Session.Context.RndvRqIi.
            FindFast(Session.Context,
              aInfoField.ParentId.Value, aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value,
              aInfoField.ID.Value, aInfoField.InfoFieldNodeNumber.Value)
        If lInfoField IsNot Nothing Then
          aInfoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lInfoField)
        End If
      End If

    End Sub

    Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of Stubs.InfoCardStub)) As List(Of SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber))
      Dim pairs As New List(Of SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, InfoCardFullDTO).StubEntityPair(Of
                                                        IHasNodeNumber))

      '; We can get instances that we already have from the Database.
      ' To preserve change tracking state we have find them 
      ' and change their properties there (if default ObjectContext options).

      For Each lStub As Stubs.InfoCardStub In aStubs
        ' Node number 0 marks a card with no row yet, so it is paired with a fresh RndvRqIc.
        ' Otherwise DbSet.Find checks the context's tracked entities before it queries, and the
        ' card is returned only while it is still in Added state. Saved cards are left out.
        If lStub.NodeNumber = 0 Then
          pairs.Add(New SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = New RndvRqIc})
        Else
          Dim lInfoCard = Session.Context.RndvRqIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)
          If lInfoCard IsNot Nothing AndAlso Session.Context.Entry(lInfoCard).State = EntityState.Added Then
            pairs.Add(New SavableBusinessObject(Of Stubs.InitializerStub, Stubs.InfoCardStub, InfoCardFullDTO).StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = lInfoCard})
          End If
        End If
      Next
      Return pairs
    End Function

    Friend Overrides Function InitializeDetails(aInitializer As Stubs.InitializerStub,
                                                aModifyFlag As ModifyFlag,
                                                Optional aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of Stubs.InfoCardStub)
      ' aContext is not used; only the initializer and the modify flag are passed on.
      Return InitRequestInfoDetails(aInitializer, aModifyFlag)
    End Function

        ''' <summary>
        ''' The info cards of a new request: one per info profile of its request template (RndvRtIp of
        ''' aInitializer.Template at TemplateVersion, in their sequence), each taken when the link's
        ''' assignment frequency says it is due at the reference date.
        ''' </summary>
        Private Function InitRequestInfoDetails(aInitializer As Stubs.InitializerStub, aModifyFlag As ModifyFlag) As ICollection(Of Stubs.InfoCardStub)
            ' The initializer must have Template and TemplateVersion, or .Value throws.
            Dim lTemplate = aInitializer.Template.Value, lTemplateVersion = aInitializer.TemplateVersion.Value
            Dim lTemplateProfiles = Session.Context.RndvRtIp.Where(Function(x) x.RT = lTemplate AndAlso x.VERSION = lTemplateVersion).OrderBy(Function(x) x.SEQ).ToList()
            Dim lStubs As New List(Of KeyValuePair(Of Stubs.InfoCardStub, Global.RnD.Common.IEntity))
            For Each lTemplateProfile In lTemplateProfiles
                ' Without an exact VERSION match the fallback takes the highest stored VERSION of
                ' that profile. Example: a link with IP_VERSION Nothing and profile versions 1, 2
                ' and 3 gives version 3.
                Dim lIp = lTemplateProfile.IP, lIpVersion = If(lTemplateProfile.IP_VERSION, -1D)
                ' A link to no fixed version (or a negative one) follows the profile's active version.
                Dim lProfile = If(Session.Context.RndvIp.FirstOrDefault(Function(x) x.IP = lIp AndAlso x.VERSION = lIpVersion),
                                  Session.Context.RndvIp.Where(Function(x) x.IP = lIp).OrderByDescending(Function(x) x.VERSION).FirstOrDefault())
                ' A link whose profile has no row at all is skipped without error.
                If lProfile Is Nothing Then Continue For
                ' GetInfoProfileStubs is called with a single profile, and Single() requires
                ' exactly one pair back; only the stub is kept.
                Dim lStub = GetInfoProfileStubs(aInitializer.RequestId.Value, Nothing, aInitializer.ShortDescription, aInitializer.Context, New List(Of RndvIp) From {lProfile}).Single().Key
                lStub.InfoProfileVersion = lIpVersion
                ' Sequence is the 0-based position among the profiles actually found, so skipped
                ' links leave no gaps. Example: links with SEQ 10, 20 and 30, where 20 has no
                ' profile, get sequences 0 and 1.
                lStub.Sequence = lStubs.Count
                lStub.ParentTemplate = lTemplate
                lStub.ParentTemplateVersion = lTemplateVersion
                ' The template link, not the profile, is the entity paired with each stub for
                ' InitInfoDetails.
                lStubs.Add(New KeyValuePair(Of Stubs.InfoCardStub, Global.RnD.Common.IEntity)(lStub, lTemplateProfile))
            Next
            ' Without a ReferenceDate, the current time in the client's time zone is used as the
            ' reference date.
            Return InitInfoDetails(lStubs, True, If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow()), ObjectType.InfoCard, aInitializer.RequestId.Value, aModifyFlag).ToList()
        End Function

    Protected Overrides Function UpdateEntity(aStubToUpdate As Stubs.InfoCardStub) As InfoCardFullDTO
      ' Only descriptive, display and flag columns change. Keys, IP_VERSION, life cycle, status
      ' and access right keep their stored values. A missing card raises NotFound.
      Dim lRndvRqIc As RndvRqIc =
          Session.Context.RndvRqIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID, aStubToUpdate.NodeNumber)
      If lRndvRqIc Is Nothing Then
        Throw New Global.RnD.Common.Exceptions.BusinessException(Global.RnD.Common.Exceptions.BusinessError.NotFound)
      End If

      lRndvRqIc.DESCRIPTION = aStubToUpdate.Description
      lRndvRqIc.DSP_TITLE = aStubToUpdate.DisplayTitle
      lRndvRqIc.WINSIZE_X = aStubToUpdate.WinSizeX
      lRndvRqIc.WINSIZE_Y = aStubToUpdate.WinSizeY
      lRndvRqIc.IS_PROTECTED = aStubToUpdate.IsProtected
      lRndvRqIc.HIDDEN = aStubToUpdate.IsHidden
      lRndvRqIc.MANUALLY_ADDED = aStubToUpdate.IsManuallyAdded
      lRndvRqIc.IC_CLASS = aStubToUpdate.InfoCardClass
      lRndvRqIc.LOG_HS = aStubToUpdate.LogHistory
      lRndvRqIc.IMG_LINK = aStubToUpdate.ImageLink
      lRndvRqIc.WHAT = What.RequestInfoCardUpdated.GetDescription()

      Dim lInfoCardDto = New InfoCardFullDTO
      CustomMapper.Map(lRndvRqIc, lInfoCardDto)
      ' Access rights are read back from storage for the card's key, so the DTO shows the current
      ' headers, not rights taken from the stub.
      lInfoCardDto.AccessRights = AccessRights.GetHeaders(lRndvRqIc.RQ, lRndvRqIc.IC, lRndvRqIc.ICNODE)

      InsertEvent(lRndvRqIc, EventType.RequestInfoCardUpdated,
                  New CustomKeyValuePair(Of String, Object)("IP_VERSION", lRndvRqIc.IP_VERSION))

      Return lInfoCardDto
    End Function

    Protected Overrides Function AddEntity(aStubToAdd As Stubs.InfoCardStub) As InfoCardFullDTO
      ' A new card starts inactive, with ALLOW_MODIFY InTransition, status 1000000D and no
      ' NEXT_II; the other columns come from the stub.
      Dim lRndvRqIc As New RndvRqIc

      lRndvRqIc.RQ = aStubToAdd.ParentId
      lRndvRqIc.IC = aStubToAdd.ID
      lRndvRqIc.IC_SHORT_DESC = aStubToAdd.ShortDescription
      lRndvRqIc.IC = aStubToAdd.ID
      lRndvRqIc.ICNODE = aStubToAdd.NodeNumber
      lRndvRqIc.IP_VERSION = aStubToAdd.InfoProfileVersion
      lRndvRqIc.DESCRIPTION = aStubToAdd.Description
      lRndvRqIc.WINSIZE_X = aStubToAdd.WinSizeX
      lRndvRqIc.WINSIZE_Y = aStubToAdd.WinSizeY
      lRndvRqIc.IS_PROTECTED = aStubToAdd.IsProtected
      lRndvRqIc.HIDDEN = aStubToAdd.IsHidden
      lRndvRqIc.MANUALLY_ADDED = aStubToAdd.IsManuallyAdded
      lRndvRqIc.NEXT_II = Nothing
      lRndvRqIc.IC_CLASS = aStubToAdd.InfoCardClass
      lRndvRqIc.LOG_HS = aStubToAdd.LogHistory
      lRndvRqIc.ALLOW_MODIFY = AllowModify.InTransition
      lRndvRqIc.ACTIVE = NullableBool.False
      lRndvRqIc.SS = 1000000D
      lRndvRqIc.LC = aStubToAdd.Lifecycle
      lRndvRqIc.LC_VERSION = aStubToAdd.LifeCycleVersion
      lRndvRqIc.IMG_LINK = aStubToAdd.ImageLink
      lRndvRqIc.WHAT = What.RequestInfoCardCreated.GetDescription()
      lRndvRqIc.DSP_TITLE = aStubToAdd.DisplayTitle
      lRndvRqIc.FREQ_TP = aStubToAdd.FrequencyType
      lRndvRqIc.OverridableParentView = aStubToAdd.OverridableParentView

      Session.Context.RndvRqIc.AddFast(Session.Context, lRndvRqIc)

      InsertEvent(lRndvRqIc, EventType.RequestInfoCardCreated,
                  New CustomKeyValuePair(Of String, Object)("IP_VERSION", lRndvRqIc.IP_VERSION))

      Dim lInfoCardDto As New InfoCardFullDTO

      CustomMapper.Map(lRndvRqIc, lInfoCardDto)
      ' The returned DTO reports Write access and the default access rights instead of rights read
      ' from storage.
      lInfoCardDto.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
      lInfoCardDto.AccessRights = AccessRights.GetDefaultAccessRights()

      Return lInfoCardDto
    End Function

    Protected Overrides Function GetEntity(aStubToGet As Stubs.InfoCardStub) As InfoCardFullDTO
      ' Always throws; single cards are never loaded through this override.
      Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("InfoCardsFailed"))
    End Function

    Protected Overrides Function GetExistingNodeNumbersFromDb(
        aStub As Stubs.InfoCardStub) As IEnumerable(Of Decimal)
      'NodeNumbers of all InfoCards related with given Request
      Dim lExistingNodes As IEnumerable(Of Decimal) =
          (From lRQIC In Session.Context.RndvRqIcPk
           Where lRQIC.RQ = aStub.ParentId
           Select lRQIC.ICNODE).ToList()
      Return lExistingNodes
    End Function

    Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As Stubs.InfoCardStub) As IEnumerable(Of AttributeDTO)
      Dim lInfoCard As RndvRqIc =
          Session.Context.RndvRqIc.FindFast(Session.Context, aInfoCardStub.ParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
      Dim lInfoProfile As RndvIp = Session.Context.RndvIp.FindFast(Session.Context, lInfoCard.IC, lInfoCard.IP_VERSION)
      Dim lRndvRtIp As RndvRtIp = Nothing
      ' The template link is looked up only when the stub has a Sequence. Otherwise
      ' PopulateAttributesFor receives Nothing for it. The link key is RT, RT_VERSION, IP and the
      ' sequence.
      If aInfoCardStub.Sequence IsNot Nothing Then
        Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aInfoCardStub.ParentId)
        lRndvRtIp = Session.Context.RndvRtIp.FindFast(Session.Context, lRequest.RT, lRequest.RT_VERSION, lInfoProfile.IP,
                                                      aInfoCardStub.Sequence)
      End If

      Return Attributes.PopulateAttributesFor(lInfoCard, lInfoProfile, lRndvRtIp, Nothing)
    End Function

    Protected Overrides Sub DeleteInfoCard(aInfoCardStub As Stubs.InfoCardStub)
      Dim lId As Decimal = aInfoCardStub.ParentId
      Dim lRndvRqIc As RndvRqIc = Session.Context.RndvRqIc.FindFast(Session.Context, lId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
      If lRndvRqIc Is Nothing Then
        Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("NoInfoCard"))
      End If

      ' The deletion is recorded only as a DeleteInfoCard event carrying RQ, IC and ICNODE; this
      ' method does not remove the entity from the context.
      InsertEvent(lRndvRqIc, EventType.DeleteInfoCard,
                  New CustomKeyValuePair(Of String, Object)("RQ", lRndvRqIc.RQ),
                  New CustomKeyValuePair(Of String, Object)("IC", lRndvRqIc.IC),
                  New CustomKeyValuePair(Of String, Object)("ICNODE", lRndvRqIc.ICNODE))
    End Sub

    Protected Overrides Function GetNextInfoProfiles(aInfoCardToAdd As Stubs.InfoCardStub) As List(Of Decimal)
      ' Finds the last template link of the card's profile (highest SEQ) and returns the IPs of
      ' all later links in SEQ order. Example: links A SEQ 1, B SEQ 2, A SEQ 3, C SEQ 4 with card
      ' A give [C]. The list is empty when the request is missing, the profile is not in the
      ' template, or its link is last.
      Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aInfoCardToAdd.ParentId)
      If lRequest Is Nothing Then
        Return New List(Of Decimal)
      End If

      '' info profiles of the request template that follow the given info profile
      Dim lRequestTemplate As RequestTemplateRecord = lRequest.RndvRt
      ' A deferred query that the two queries below both build on.
      Dim lTemplateInfoProfiles = From x In Session.Context.RndvRtIp
                                  Where x.RT = lRequestTemplate.RT AndAlso x.VERSION = lRequestTemplate.VERSION
      Dim lLatestInfoProfile = (From x In lTemplateInfoProfiles
                                Where x.IP = aInfoCardToAdd.ID
                                Order By x.SEQ Descending).FirstOrDefault()
      If lLatestInfoProfile IsNot Nothing Then
        Dim lNextInfoProfiles = (From x In lTemplateInfoProfiles
                                 Where x.SEQ > lLatestInfoProfile.SEQ
                                 Order By x.SEQ).ToList()
        If lNextInfoProfiles.Any() Then
          Return lNextInfoProfiles.Select(Function(x) x.IP).ToList()
        End If
      End If
      Return New List(Of Decimal)
    End Function

    Protected Overrides Function CreateAndAddInfoCards(aInitializer As Stubs.InitializerStub,
                                                       aModifyFlag As ModifyFlag,
                                                       aInfoProfiles As List(Of GenericDTOKeys),
                                                       ByRef aErrors As List(Of String)) As IEnumerable(Of Stubs.InfoCardStub)
      Dim newInfocardTime As DateTimeOffset = If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow())
      Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aInitializer.RequestId)
      ' Unless the request has ALLOW_ANY_IP True, every picked profile must appear in the template
      ' with frequency Manual or Once, and one unlisted profile rejects the whole call.
      If lRequest.ALLOW_ANY_IP <> NullableBool.True AndAlso Not areConfigured(lRequest.RT, lRequest.RT_VERSION, aInfoProfiles) Then
        Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("InfoProfileNotConfigured"))
      End If

      Dim lAvailableAndConfiguredInfoProfiles As List(Of RndvIp) = GetInfoProfiles(aInfoProfiles)
      ' RT and RT_VERSION are read with .Value, so they must be set even when ALLOW_ANY_IP skipped
      ' the template check.
      Dim lInfoProfilesToAdd As List(Of RndvIp) =
          GetFilteredOoAssignedInfoProfiles(lRequest.RQ, lRequest.RT.Value, lRequest.RT_VERSION.Value,
                                            lAvailableAndConfiguredInfoProfiles, aErrors)

      For Each lInfoProfile In lInfoProfilesToAdd
        ' A history entry is written on the request for each profile that passed the filter,
        ' before its stub exists.
        History.AddHistoryToEntity(lRequest, What.IC_ADDED_TO_RQ_MANUALLY.GetDescription(),
                                   String.Format("Info Card from Info Profile '{0}' with version {1} added manually on ",
                                                 lInfoProfile.SHORT_DESC, lInfoProfile.VERSION),
                                   "InfoCard manually added.")
      Next

      Dim lInfoProfileStubs = GetInfoProfileStubs(aInitializer.RequestId.Value, Nothing, aInitializer.ShortDescription,
                                                  aInitializer.Context, lInfoProfilesToAdd)
      Dim lInfoCardStubs As List(Of Stubs.InfoCardStub) =
          InitInfoDetails(lInfoProfileStubs, True, newInfocardTime, ObjectType.InfoCard,
                          aInitializer.RequestId.Value, aModifyFlag).ToList()
      For Each lInfoCardStub In lInfoCardStubs
        ' Every stub returned by this path is flagged as manually added.
        lInfoCardStub.IsManuallyAdded = NullableBool.True
      Next

      Return lInfoCardStubs
    End Function

    ''' <summary>
    ''' Checks if all instances of info profile can be configured in request 
    ''' </summary>
    ''' <param name="aRt">Represents unique identifier of request template</param>
    ''' <param name="aRtVersion">Represents unique identifier of version of request template</param>
    ''' <param name="aInfoProfilesToAdd">Represents info profiles to be checked if they can be configured in request</param>
    Private Function areConfigured(aRt As Decimal?, aRtVersion As Decimal?, aInfoProfilesToAdd As List(Of GenericDTOKeys)) As Boolean
      ' A request with no template or template version counts as not configured. Example: a
      ' template with A (Manual), B (Once) and C (another frequency) gives True for picks A and B
      ' and False for A and C. An empty pick list gives True.
      If Not aRt.HasValue OrElse Not aRtVersion.HasValue Then
        Return False
      End If

      Dim lAvailableInfoProfile = (From x In Session.Context.RndvRtIp
                                   Where x.RT = aRt.Value AndAlso x.VERSION = aRtVersion.Value AndAlso (
                                         x.FREQ_TP = FrequencyType.Manual OrElse
                                         x.FREQ_TP = FrequencyType.Once)).ToList()

      For Each lInfoProfile In aInfoProfilesToAdd
        If Not lAvailableInfoProfile.Where(Function(x) x.IP = lInfoProfile.ID).Any() Then
          Return False
        End If
      Next
      Return True
    End Function

#End Region

#Region "Properties with lazy initializers"

    Private ReadOnly Property History As History.History
      Get
        ' The same lazy pattern is used by every property below: the helper is built from Session
        ' on the first read and reused afterwards.
        If _mHistory Is Nothing Then
          _mHistory = New History.History(Session)
        End If
        Return _mHistory
      End Get
    End Property

    Private ReadOnly Property AccessRights As RequestInfoCardAccessRights
      Get
        If mRequestInfoCardAccessRights Is Nothing Then
          mRequestInfoCardAccessRights = New RequestInfoCardAccessRights(Session)
        End If
        Return mRequestInfoCardAccessRights
      End Get
    End Property

    Private ReadOnly Property Attributes As RequestInfoCardAttributes
      Get
        If mRequestInfoCardAttributes Is Nothing Then
          mRequestInfoCardAttributes = New RequestInfoCardAttributes(Session)
        End If
        Return mRequestInfoCardAttributes
      End Get
    End Property

    Private ReadOnly Property FormulaWorkbench As IFormulaWorkbench
      Get
        If mFormulaWorkbench Is Nothing Then
          ' The container is built only on the first read. Only its FormulaWorkbench is kept; the
          ' factory itself is not stored.
          Dim lFactory As IFWBBusinessObjectFactory = New FWBIoCContainer(Session).Instance
          mFormulaWorkbench = lFactory.FormulaWorkbench
        End If
        Return mFormulaWorkbench
      End Get
    End Property

    Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
      Get
        ' Returns the same lazily built RequestInfoField, so InfoFields and RequestInfoField
        ' always refer to one helper instance.
        Return RequestInfoField
      End Get
    End Property

    Private ReadOnly Property RequestInfoField As RequestInfoField
      Get
        If mRequestInfoFields Is Nothing Then
          mRequestInfoFields = New RequestInfoField(Session)
        End If
        Return mRequestInfoFields
      End Get
    End Property

    Private ReadOnly Property TimeZone As Timezone.TimeZone
      Get
        ' Supplies ClientTimeZoneNow when an initializer has no ReferenceDate.
        If mTimeZone Is Nothing Then
          mTimeZone = New Timezone.TimeZone(Session)
        End If
        Return mTimeZone
      End Get
    End Property

    Private ReadOnly Property SpreadSheetInfoField As RequestSpreadSheetInfoField
      Get
        ' Used by TrySetSpreadSheet to load the spreadsheet of a field.
        If mRequestSpreadSheetInfoField Is Nothing Then
          mRequestSpreadSheetInfoField = New RequestSpreadSheetInfoField(Session)
        End If
        Return mRequestSpreadSheetInfoField
      End Get
    End Property

#End Region

  End Class

End Namespace
