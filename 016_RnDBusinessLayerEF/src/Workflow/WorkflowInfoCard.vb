' Reads, creates and updates the info cards of a workflow by working on RndvWfIc rows and their
' info fields, attributes and access rights through the session's Entity Framework context. The
' inherited base class runs the general flow and calls the overrides here for node numbering,
' adding, updating, authorization and detail setup. New cards come from a workflow template's
' RndvWfTpIp entries: GetInfoCardStubs turns each entry into an InfoCardStub paired with the
' entry, and InitInfoDetails builds the details from those pairs. The helper objects are created
' lazily on first access, and all of them share the one session passed to the constructor.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Base.CRUD
Imports RnD.BusinessLayer.EF.Cache
Imports RnD.BusinessLayer.EF.Entities
Imports RnD.BusinessLayer.EF.Entities.Base
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.MultiTimezone
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports EntityState = System.Data.Entity.EntityState

Namespace Workflow
	''' <summary>
	''' Workflow flavour of the info card logic; each RndvWfIc row is keyed by workflow (WF), info
	''' card/profile (IC) and node number (ICNODE).
	''' </summary>
	Public Class WorkflowInfoCard
		Inherits Base.InfoCardBase
		Implements IWorkflowInfoCards

#Region "Constructors"
		''' <summary>
		''' The session supplies the context, cache and authorizer used by every method and lazy
		''' helper below.
		''' </summary>
		Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub
#End Region
#Region "Overridden methods"

		''' <summary>
		''' Gathers the node numbers already in use for one workflow, so the base class can choose a
		''' new number that does not collide with them.
		''' </summary>
		Protected Overrides Function GetExistingNodeNumbersFromDb(aStub As InfoCardStub) As IEnumerable(Of Decimal)
			' Node numbers that are already in the database view for this workflow.
			Dim lResult = (From lIc In Session.Context.RndvWfIcPk Where lIc.WF = aStub.ParentId).Select(
				Function(lIc) lIc.ICNODE).ToList()
			' Adds the cards the context is tracking, including ones added in this unit of work
			' but not yet stored, so two cards created in one batch cannot get the same node.
			lResult.AddRange((From lIc In Session.Context.RndvWfIc.Local Where lIc.WF = aStub.ParentId).Select(
				Function(lIc)
					Return lIc.ICNODE
				End Function).ToList())
			' A tracked card that also exists in the database would appear twice, so Distinct
			' removes the overlap.
			Return lResult.Distinct()
		End Function

		Protected Overrides Sub UpdateRelatedEntities(aStub As IHasNodeNumber, lNewNodeNr As Decimal)
		End Sub

		''' <summary>
		''' Pairs each stub with the entity that the base class should renumber or finish. Only
		''' stubs that are new in this unit of work are returned.
		''' </summary>
		Protected Overrides Function GetNewlyAddedInstances(aStubs As IEnumerable(Of InfoCardStub)) As List(Of StubEntityPair(Of IHasNodeNumber))
			Dim lResult As List(Of StubEntityPair(Of IHasNodeNumber)) = New List(Of StubEntityPair(Of IHasNodeNumber))
			For Each lStub As InfoCardStub In aStubs
				' A node number of 0 means no node has been assigned yet, so the stub gets a
				' fresh, untracked RndvWfIc.
				If lStub.NodeNumber = 0D Then
					lResult.Add(New StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = New RndvWfIc()})
				Else
					' Find uses the composite key in order: workflow, info card, then node.
					Dim lEntity = Session.Context.RndvWfIc.Find(lStub.ParentId, lStub.ID, lStub.NodeNumber)
					' Keeps only cards that are tracked as Added and not yet stored. Stored or
					' modified cards are not treated as new.
					If lEntity IsNot Nothing AndAlso Session.Context.Entry(lEntity).State = EntityState.Added Then
						lResult.Add(New StubEntityPair(Of IHasNodeNumber)() With {.Stub = lStub, .Entity = lEntity})
					End If
				End If
			Next
			Return lResult
		End Function

		''' <summary>
		''' Authorization is delegated to the session's authorizer. aGetFromParent is passed through
		''' unchanged.
		''' </summary>
		Protected Overrides Function GetAuthorization(aStubToAuthorize As Stubs.InfoCardStub, Optional aGetFromParent As Boolean = False) As Authorization.ObjectAuthorization
			Return Session.Authorizer.GetWorkflowInfoCardAuthorization(aStubToAuthorize, aGetFromParent)
		End Function

		''' <summary>
		''' Copies the editable fields of the stub onto the stored card and returns the mapped DTO.
		''' The short description, IC, IP_VERSION and lifecycle fields are left as they are.
		''' </summary>
		Protected Overrides Function UpdateEntity(aStubToUpdate As InfoCardStub) As InfoCardFullDTO
			Dim lIc = Session.Context.RndvWfIc.FindFast(Session.Context, aStubToUpdate.ParentId, aStubToUpdate.ID,
				aStubToUpdate.NodeNumber)
			' An unknown (WF, IC, node) key is reported as a business error instead of a null
			' reference.
			If lIc Is Nothing Then Throw New BusinessException(BusinessError.NoObject)
			lIc.DESCRIPTION = aStubToUpdate.Description
			lIc.DSP_TITLE = aStubToUpdate.DisplayTitle
			lIc.WINSIZE_X = aStubToUpdate.WinSizeX
			lIc.WINSIZE_Y = aStubToUpdate.WinSizeY
			lIc.EXEC_START_DATE = aStubToUpdate.ExecutionStartDate
			lIc.EXEC_END_DATE = aStubToUpdate.ExecutionEndDate
			lIc.STEP_SS = aStubToUpdate.StepStatus
			lIc.IS_PROTECTED = aStubToUpdate.IsProtected
			lIc.HIDDEN = aStubToUpdate.IsHidden
			lIc.LOG_HS = aStubToUpdate.LogHistory
			lIc.IMG_LINK = aStubToUpdate.ImageLink
			' Every update marks the card as modifiable and records the InfoCardUpdated action in
			' WHAT.
			lIc.ALLOW_MODIFY = AllowModify.Yes
			lIc.WHAT = What.InfoCardUpdated.GetDescription()
			' The DTO is mapped after the field copy, so it reflects the new values. Access rights
			' are read separately from the card's key.
			Dim lDTO As InfoCardFullDTO = InfoCardAssembler.MapToFull(lIc)
			lDTO.AccessRights = AccessRights.GetHeaders(lIc.WF, lIc.IC, lIc.ICNODE)
			' The event carries the card's info profile version as an extra key/value.
			InsertEvent(lIc, EventType.InfoCardUpdated, New CustomKeyValuePair(Of String, Object)("IP_VERSION", lIc.IP_VERSION))
			Return lDTO
		End Function

		''' <summary>
		''' Builds a new active, modifiable card from the stub, including lifecycle and frequency
		''' type, and registers it with the context.
		''' </summary>
		Protected Overrides Function AddEntity(aStubToAdd As InfoCardStub) As InfoCardFullDTO
			Dim lNewInfoCard = New RndvWfIc() With _
			    {.IC_SHORT_DESC = aStubToAdd.ShortDescription, .WF = aStubToAdd.ParentId, .IC = aStubToAdd.ID,
			    .ICNODE = aStubToAdd.NodeNumber, .IP_VERSION = aStubToAdd.InfoProfileVersion,
			    .DESCRIPTION = aStubToAdd.Description, .WINSIZE_X = aStubToAdd.WinSizeX,
			    .WINSIZE_Y = aStubToAdd.WinSizeY, .EXEC_START_DATE = aStubToAdd.ExecutionStartDate,
			    .EXEC_END_DATE = aStubToAdd.ExecutionEndDate, .STEP_SS = aStubToAdd.StepStatus,
			    .IS_PROTECTED = aStubToAdd.IsProtected, .HIDDEN = aStubToAdd.IsHidden, .LOG_HS = aStubToAdd.LogHistory, .SS = 1000000, .ALLOW_MODIFY = AllowModify.Yes, .ACTIVE = NullableBool.True, .LC = aStubToAdd.Lifecycle, .LC_VERSION = aStubToAdd.LifeCycleVersion, .IMG_LINK = aStubToAdd.ImageLink, .WHAT = What.InfoCardCreated.GetDescription(), .DSP_TITLE=aStubToAdd.DisplayTitle, .FREQ_TP = aStubToAdd.FrequencyType, .OverridableParentView = aStubToAdd.OverridableParentView}
			' Add only registers the card as Added in the context. Because of that,
			' GetNewlyAddedInstances and GetExistingNodeNumbersFromDb can see it before it is
			' stored.
			Session.Context.RndvWfIc.Add(lNewInfoCard)
			InsertEvent(lNewInfoCard, EventType.WorkflowInfoCardCreated,
				New CustomKeyValuePair(Of String, Object)("IP_VERSION", lNewInfoCard.IP_VERSION))
			Dim lDTO As InfoCardFullDTO = New InfoCardFullDTO()
			lDTO = InfoCardAssembler.MapToFull(lNewInfoCard)
			' The creator gets Write access and the default access right set, because the new card
			' has no stored rights to read yet.
			lDTO.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
			lDTO.AccessRights = AccessRights.GetDefaultAccessRights()
			Return lDTO
		End Function

		Protected Overrides Function GetEntity(aStubToGet As InfoCardStub) As InfoCardFullDTO
			Throw New NotImplementedException
		End Function

		''' <summary>
		''' The workflow overload ignores aContext. It passes Nothing for the template entries, so
		''' they are loaded from the initializer's template, and it always filters by frequency.
		''' </summary>
		Friend Overrides Function InitializeDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag,
				Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As ICollection(Of InfoCardStub)
			Return InitWorkflowInfoDetails(aInitializer, aModifyFlag, Nothing, True)
		End Function


		''' <summary>
		''' The base class works on info fields through the workflow-specific instance.
		''' </summary>
		Protected Overrides ReadOnly Property InfoFields As InfoFieldBase
			Get
				Return WorkflowInfoFields
			End Get
		End Property

#End Region

#Region "Properties"
		''' <summary>
		''' Created on first use and kept for the life of this object.
		''' </summary>
		Protected ReadOnly Property AccessRights As WorkflowInfoCardAccessRights
			Get
				If _mWorkflowInfoCardAccesRights Is Nothing Then _mWorkflowInfoCardAccesRights = New WorkflowInfoCardAccessRights(Session)
				Return _mWorkflowInfoCardAccesRights
			End Get
		End Property
#End Region

		Public Overrides Sub CheckCommentRequired(aInfoCards As List(Of InfoCardFullDTO), aParentId As Decimal?)
			Throw New NotImplementedException
		End Sub

		''' <summary>
		''' Builds the attribute DTOs of a card from its row and its info profile version.
		''' </summary>
		Protected Overrides Function InitAndSaveInfoCardAttributes(aInfoCardStub As InfoCardStub) As IEnumerable(Of AttributeDTO)
			Dim lIc = Session.Context.RndvWfIc.Find(aInfoCardStub.ParentId, aInfoCardStub.ID, aInfoCardStub.NodeNumber)
			Dim lIcVersion = Session.Context.RndvIp.Find(lIc.IC, lIc.IP_VERSION)
			Dim lFrIpFromInfoProfile As RndvWfTpIp = Nothing
			' A template entry is looked up only when the stub carries a sequence. The lookup key
			' is the workflow's template and template version, the info profile and that sequence.
			' Without a sequence, Nothing is passed on.
			If aInfoCardStub.Sequence.HasValue Then
				Dim lWf = Session.Context.RndvWf.Find(lIc.WF)
				lFrIpFromInfoProfile = Session.Context.RndvWfTpIp.Find(lWf.WF_TP, lWf.WF_TP_VERSION, lIcVersion.IP,
					aInfoCardStub.Sequence.Value)
			End If
			' The last argument is always Nothing here.
			Return WorkflowInfoCardAttributes.PopulateAttributesFor(lIc, lIcVersion, lFrIpFromInfoProfile, Nothing)
		End Function

		''' <summary>
		''' Returns fully populated DTOs for every card of a workflow: info fields, access rights
		''' and value lists. aId must have a value, because .Value is read.
		''' </summary>
		Public Function GetAll(aId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements IWorkflowInfoCards.GetAll
			Dim lResult As List(Of InfoCardFullDTO) = New List(Of InfoCardFullDTO)()
			' Materialized with ToList, so the loop below runs after the query instead of during
			' it.
			Dim lInfoCards = Session.Context.RndvWfIc.Where(Function(spic) spic.WF = aId.Value).Distinct().ToList()
			For Each lIc As RndvWfIc In lInfoCards
				Dim lDTO As InfoCardFullDTO = InfoCardAssembler.MapToFull(lIc)
				' A card without a class is reported as class "WF".
				If lDTO.InfoCardClass Is Nothing Then
					lDTO.InfoCardClass = "WF"
				End If
				' Compares the info profile's effective date with the rendering cut-off held by
				' the base class.
				lDTO.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lDTO.IpEffectiveDateTime)
				lDTO.InfoFields = WorkflowInfoFields.GetInfoFields(lIc, True)
				' Access rights are read per card, using the workflow id and the card's id and
				' node.
				lDTO.AccessRights = AccessRights.GetHeaders(aId, lDTO.ID, lDTO.InfoCardNodeNumber)
				lResult.Add(lDTO)
			Next
			' Runs over the whole list at once, after every DTO has been built.
			PopulateAdditionalProperties(lResult)
			For Each dto In lResult
				FillValueList(dto.InfoFields)
			Next
			Return lResult.AsQueryable()
		End Function

		''' <summary>
		''' Light version of GetAll. It orders cards by node number and gives each one empty field,
		''' access right and attribute lists instead of loading them, so callers can fetch details
		''' later.
		''' </summary>
		Public Function GetLazy(aId As Decimal?) As IQueryable(Of InfoCardFullDTO) Implements IWorkflowInfoCards.GetLazy
			Dim lResult As List(Of InfoCardFullDTO) = New List(Of InfoCardFullDTO)
			' Sorting by ICNODE keeps cards in creation order. For example, nodes 2000000 and
			' 1000000 come back as 1000000, 2000000.
			Dim lInfoCards = Session.Context.RndvWfIc.Where(Function(spic) spic.WF = aId.Value).Distinct().OrderBy(
				Function(x) x.ICNODE).ToList()
			For Each lIc As RndvWfIc In lInfoCards
				Dim lDTO As InfoCardFullDTO = InfoCardAssembler.MapToFull(lIc)
				lDTO.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lDTO.IpEffectiveDateTime)
				' Empty lists rather than Nothing, so callers can enumerate them without null
				' checks.
				lDTO.InfoFields = New List(Of InfoFieldFullDTO)
				lDTO.AccessRights = New List(Of AccessRightDTO)
				lDTO.Attributes = New List(Of AttributeDTO)
				If lDTO.InfoCardClass Is Nothing Then
					lDTO.InfoCardClass = "WF"
				End If
				lResult.Add(lDTO)
			Next
			PopulateAdditionalProperties(lResult)
			Return lResult.AsQueryable()
		End Function

		''' <summary>
		''' Pairs new and old DTOs by list position. The two lists must describe the same cards in
		''' the same order, and the old list must be at least as long as the new one.
		''' </summary>
		Public Sub UpdateInfoCards(aNewInfoCardDTOs As List(Of InfoCardFullDTO), aOldInfoCardDTOs As List(Of InfoCardFullDTO),
				aParentId As Decimal?, aParent As IHasInfoCards) Implements IWorkflowInfoCards.UpdateInfoCards
			Dim lPIcCount = aNewInfoCardDTOs.Count
			' Without an explicit parent, the parent is taken from the first old DTO.
			If aParentId Is Nothing Then
				aParentId = aOldInfoCardDTOs.FirstOrDefault().ParentID
			End If
			' Attributes and access rights are saved here for each card before the base class
			' handles the card fields.
			For i As Integer = 0 To lPIcCount - 1
				Dim lIcToUpdate As RndvWfIc = Session.Context.RndvWfIc.FindFast(Session.Context,
					aNewInfoCardDTOs(i).ParentID, aNewInfoCardDTOs(i).ID, aNewInfoCardDTOs(i).InfoCardNodeNumber)
				' Or evaluates both sides. Attributes are updated only when both the new and the
				' old list are present.
				If Not (aNewInfoCardDTOs(i).Attributes Is Nothing Or aOldInfoCardDTOs(i).Attributes Is Nothing) Then
					WorkflowInfoCardAttributes.Update(aNewInfoCardDTOs(i).Attributes.ToList(), aOldInfoCardDTOs(i).Attributes.ToList(), lIcToUpdate)
				End If
				' When neither side has access rights there is nothing to compare.
				If aNewInfoCardDTOs(i).AccessRights Is Nothing AndAlso aOldInfoCardDTOs(i).AccessRights Is Nothing Then
					'no need to do anything
				Else
					AccessRights.Update(aNewInfoCardDTOs(i).AccessRights.ToList(), aOldInfoCardDTOs(i).AccessRights.ToList(), lIcToUpdate)
				End If
			Next
			' The base class then processes the card-level changes for the whole list.
			MyBase.UpdateInfoCards(aNewInfoCardDTOs, aOldInfoCardDTOs, aParentId, aParent)
		End Sub

		''' <summary>
		''' Lists the info profiles that follow the given card in the workflow's template, in
		''' sequence order.
		''' </summary>
		Protected Overrides Function GetNextInfoProfiles(aInfoCardToAdd As InfoCardStub) As List(Of Decimal)
			Dim lWorkflow = Session.Context.RndvWf.FindFast(Session.Context, aInfoCardToAdd.ParentId)
			' An unknown workflow yields an empty list instead of an error.
			If lWorkflow Is Nothing Then Return New List(Of Decimal)
			Dim lWorkflowTp = lWorkflow.RndvWfTp
			Dim lWorkflowInfoProfiles = Session.Context.RndvWfTpIp.Where(Function(x) x.WF_TP = lWorkflowTp.WF_TP AndAlso x.VERSION = lWorkflowTp.WF_TP_VERSION)
			' When the profile appears more than once, its last (highest) sequence is used.
			Dim lFrQueryResult = lWorkflowInfoProfiles.Where(Function(x) x.IP = aInfoCardToAdd.ID).OrderByDescending(Function(x) x.SEQ).FirstOrDefault()
			If lFrQueryResult IsNot Nothing Then
				' Example: with sequences 10 A, 20 B, 30 A and 40 C, asking for A starts after 30
				' and returns [C]. Asking for C returns an empty list.
				Dim lNextInfoCard = lWorkflowInfoProfiles.Where(Function(x) x.SEQ > lFrQueryResult.SEQ).OrderBy(Function(x) x.SEQ).ToList()
				If lNextInfoCard.Any() Then
					Return lNextInfoCard.Select(Function(x) x.IP).ToList()
				End If
			End If
			
			Return New List(Of Decimal)
		End Function

		''' <summary>
		''' Adds cards picked by hand from info profiles to an existing workflow, recording one
		''' history entry on the workflow for each profile.
		''' </summary>
		Protected Overrides Function CreateAndAddInfoCards(aInitializer As Stubs.InitializerStub,
				aModifyFlag As ModifyFlag, aInfoProfiles As List(Of GenericDTOKeys), ByRef aErrors As List(Of String)) _
			As IEnumerable(Of InfoCardStub)
			' With no reference date given, the current time in the client's time zone is used for
			' frequency evaluation.
			Dim lReferenceDate As DateTimeOffset = If(aInitializer.ReferenceDate Is Nothing,
				TimeZone.ClientTimeZoneNow(), aInitializer.ReferenceDate.Value)
			Dim lWf = Session.Context.RndvWf.FindFast(Session.Context, aInitializer.WorkflowId)
			Dim lInfoProfiles As List(Of RndvIp) = GetInfoProfiles(aInfoProfiles)
			For Each item In lInfoProfiles
				History.AddHistoryToEntity(lWf, What.InfoCardAdded.GetDescription(), $"Info card form Info Profile with Short Description:'{item.SHORT_DESC}' and Version:{item.VERSION} added manually", "InfoCard manually added.")
			Next
			' Stubs are built for parent version 1 of the workflow, paired with their info profile
			' entities.
			Dim lIcStubWithIp As List(Of KeyValuePair(Of InfoCardStub, IEntity)) = GetInfoProfileStubs(
				aInitializer.WorkflowId.Value, 1D, aInitializer.ShortDescription, 0D, lInfoProfiles)
			' True turns on frequency filtering, so only cards that are due at the reference date
			' are initialized.
			Return InitInfoDetails(lIcStubWithIp, True, lReferenceDate, ObjectType.Workflow,
				aInitializer.WorkflowId.Value, aModifyFlag).ToList()
		End Function

		''' <summary>
		''' Applies edited and new info fields to one card and returns the same DTO list, with node
		''' numbers filled in for new fields.
		''' </summary>
		Public Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO), aInfoCardId As Decimal,
				aInfoCardNode As Decimal, aParentId As Decimal) As List(Of InfoFieldDTO) _
			Implements IWorkflowInfoCards.UpdateInfoFields
			Dim lIc = Session.Context.RndvWfIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
			Dim lIcInfoFields As List(Of RndvWfIi) = lIc.RndvWfIis.ToList
			Dim lInfoFieldsCount As Decimal = 0D
			' Numbering continues from the highest existing IINODE. With no fields, it starts from
			' 0.
			If lIcInfoFields.Any() Then
				lInfoFieldsCount = lIcInfoFields.Max(Function(x) x.IINODE)
			End If
			Dim lDeletedInfoFields = New List(Of RndvWfIi)()
			For Each lInfoField As InfoFieldDTO In aInfoFields
				' New fields get the next free node number. Existing fields are updated in place.
				If lInfoField.IsNewEntity Then
					' Each new field advances by 1000000. For example, with a current maximum of
					' 2000000, two new fields get 3000000 and 4000000. A card without fields gives
					' 1000000 and 2000000.
					lInfoFieldsCount = lInfoFieldsCount + 1000000D
					CreateNewInfoField(aParentId, aInfoCardId, aInfoCardNode, lInfoField, lInfoFieldsCount)
					lInfoField.InfoFieldNodeNumber = lInfoFieldsCount
				Else
					' Existing fields need both an ID and a node number; both are read with
					' .Value.
					UpdateInfoField(lInfoField, aParentId, aInfoCardId, aInfoCardNode, lInfoField.InfoFieldNodeNumber.Value)
					Dim lDeletedInfoField = lIcInfoFields.Where(
						Function(x) x.II = lInfoField.ID.Value AndAlso x.IINODE = lInfoField.InfoFieldNodeNumber.Value).FirstOrDefault()
					If lDeletedInfoField IsNot Nothing Then
						lDeletedInfoFields.Add(lDeletedInfoField)
					End If
				End If
			Next
			' One event is raised per call, whatever number of fields changed.
			InsertEvent(lIc, EventType.InfoFieldUpdated)
			Return aInfoFields
		End Function

		''' <summary>
		''' Attaches the stored spreadsheet only to fields displayed as a spreadsheet. The field is
		''' located by its full five-part key: workflow, card, card node, field and field node.
		''' </summary>
		Protected Overrides Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO)
			' Other display types are left untouched.
			If aInfoField.DisplayType = DisplayType.SpreadSheet Then
				Dim lWfIi = Session.Context.RndvWfIi.FindFast(Session.Context, aInfoField.ParentId.Value,
					aInfoField.InfoCard.Value, aInfoField.InfoCardNodeNumber.Value, aInfoField.ID.Value, aInfoField.InfoFieldNodeNumber.Value)
				If lWfIi IsNot Nothing Then
					aInfoField.SpreadSheet = SpreadSheetInfoField.GetSpreadSheet(lWfIi)
				End If
			End If
		End Sub

		''' <summary>
		''' Copies each formula of a source field onto the target workflow. Card, node, field and
		''' identifier are kept, and only the workflow id changes.
		''' </summary>
		Private Sub CopyFormulas(aTargetSpec As WorkflowFullDTO, lSourceInfoField As RndvWfIi)
			Dim lSourceFormulas = Session.Context.RndvWfIiFormula.Where(Function(x) x.WF = lSourceInfoField.WF AndAlso
			                                                                        x.IC = lSourceInfoField.IC AndAlso x.ICNODE = lSourceInfoField.ICNODE AndAlso x.IINODE = lSourceInfoField.IINODE).ToList()
			For Each sourceFormula In lSourceFormulas 'This are the formulas for the source infoField
				' Each copy gets a fresh ID from the sequence generator, because the source
				' formula's ID cannot be reused.
				Dim newFormula = New RndvWfIiFormula() With {.ID = SequenceGenerator.GetSequence(Of RndvWfIiFormula),
					.WF = aTargetSpec.ID.Value,
					.IC = sourceFormula.IC, .ICNODE = sourceFormula.ICNODE, .II = sourceFormula.II,
					.IINODE = sourceFormula.IINODE, .CALC_FORMULA = sourceFormula.CALC_FORMULA, .IDENTIFIER = sourceFormula.IDENTIFIER}
				Session.Context.RndvWfIiFormula.Add(newFormula)
			Next
		End Sub

		''' <summary>
		''' Creates one field on an existing card from a DTO, using the given node number, and
		''' records a history entry on the card.
		''' </summary>
		Private Sub CreateNewInfoField(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal,
				lInfoField As InfoFieldDTO, lInfoFieldNode As Decimal)
			Dim lIc = Session.Context.RndvWfIc.FindFast(Session.Context, aParentId, aInfoCardId, aInfoCardNode)
			' This stub only identifies the card and carries the spreadsheet through to field
			' creation.
			Dim lNewInfoCardStub As New InfoCardStub() With {.ParentId = aParentId, .ID = aInfoCardId,
				.NodeNumber = aInfoCardNode, .SpreadSheet = lInfoField.SpreadSheet}
			Dim lIeVersion As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, lInfoField.ID, lInfoField.ObjectVersion)
			Dim lIpIe As New RndvIpIe() With {.IE = lInfoField.ID.Value, .POS_X = lInfoField.PositionX,
				.POS_Y = lInfoField.PositionY,
				.IS_PROTECTED = lInfoField.IsProtected, .MANDATORY = lInfoField.IsMandatory, .HIDDEN = lInfoField.IsHidden,
				.DSP_TITLE = lInfoField.DisplayTitle,
				.DSP_ROWS = lInfoField.DisplayRows, .DSP_LEN = lInfoField.DisplayLength, .IDENTIFIER = lInfoField.Identifier}
			' The object catalog for info fields comes from the session cache and is handed to
			' CreateInfoField.
			Dim lRndvObjects As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.InfoField, Session.Context)
			InfoFields.CreateInfoField(lNewInfoCardStub, lIeVersion, lIpIe, lInfoFieldNode, lRndvObjects, lInfoField.ObjectVersion.Value)
			History.AddHistoryToEntity(lIc, What.InfoFieldCreated.GetDescription(), $"Info field of Info field definition with SHORT_DESCRIPTION:{lIeVersion.SHORT_DESC} and VERSION:{lIeVersion.VERSION} added manually.", "InfoCard manually added.")


		End Sub

		''' <summary>
		''' Maps the DTO's values onto the stored field found by its full key.
		''' </summary>
		Private Sub UpdateInfoField(aInfoField As InfoFieldDTO, aParentId As Decimal, aInfoCardId As Decimal,
				aInfoCardNode As Decimal, aInfoFieldNodeNumber As Decimal)
			Dim lInfoFieldToUpdate As RndvWfIi = Session.Context.RndvWfIi.FindFast(Session.Context, aParentId,
				aInfoCardId, aInfoCardNode, aInfoField.ID.Value, aInfoFieldNodeNumber)
			WorkflowInfoFieldAssembler.Map(aInfoField, lInfoFieldToUpdate)
		End Sub

		''' <summary>
		''' Convenience overload that packs the workflow id, template, template version and short
		''' description into an InitializerStub.
		''' </summary>
		Private Function CreateAdditionalInfoCards(aSpId As Decimal, aFrId As Decimal, aFrVersion As Decimal,
				  aSpValue As String, aFrIpList As List(Of RndvWfTpIp), aFilterFrequency As Boolean) _
		  As List(Of InfoCardFullDTO)
			Dim aParams As InitializerStub = New InitializerStub()
			aParams.WorkflowId = aSpId
			aParams.Template = aFrId
			aParams.TemplateVersion = aFrVersion
			aParams.ShortDescription = aSpValue
			Return CreateAdditionalInfoCards(aParams, aFrIpList, aFilterFrequency)
		End Function

		''' <summary>
		''' Builds insert stubs from the given template entries and creates their details in one
		''' step.
		''' </summary>
		Public Function CreateAdditionalInfoCards(aParams As InitializerStub, lRndvWfTpIps As List(Of RndvWfTpIp),
				aFilterFrequency As Boolean) As List(Of InfoCardFullDTO)
			Dim lInfoCards = GetWorkflowInfoCardStubs(aParams, lRndvWfTpIps, aFilterFrequency)
			Return CreateDetails(lInfoCards).ToList
		End Function

		''' <summary>
		''' The returned stubs are marked ModifyFlag.Insert.
		''' </summary>
		Private Function GetWorkflowInfoCardStubs(aParams As InitializerStub, lRndvWfTpIps As List(Of RndvWfTpIp),
				aFilterFrequency As Boolean) As List(Of InfoCardStub)
			' The cards are initialized to be inserted with their fields.
			Return InitWorkflowInfoDetails(aParams, ModifyFlag.Insert, lRndvWfTpIps,
				aFilterFrequency)
		End Function

		''' <summary>
		''' The info cards of a workflow from the given template entries, or, without them, from the
		''' info profiles of its template (RndvWfTpIp of aInitializer.Template at TemplateVersion, in
		''' their sequence); with aFilterFrequency only those whose frequency is due.
		''' </summary>
		Private Function InitWorkflowInfoDetails(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aRndvWfTpIps As List(Of RndvWfTpIp),
				aFilterFrequency As Boolean) As List(Of InfoCardStub)
			Dim lTemplate = aInitializer.Template.Value, lTemplateVersion = aInitializer.TemplateVersion.Value
			Dim lProfiles = If(aRndvWfTpIps, Session.Context.RndvWfTpIp.Where(Function(x) x.WF_TP = lTemplate AndAlso x.VERSION = lTemplateVersion).OrderBy(Function(x) x.SEQ).ToList())
			Return InitInfoDetails(GetInfoCardStubs(aInitializer, lProfiles), aFilterFrequency, If(aInitializer.ReferenceDate, TimeZone.ClientTimeZoneNow()),
				ObjectType.Workflow, aInitializer.WorkflowId.Value, aModifyFlag).ToList()
		End Function

		''' <summary>
		''' Turns each template entry into a card stub that carries the workflow as parent and the
		''' entry's frequency, sequence and display settings. The entry is kept as the paired
		''' entity.
		''' </summary>
		Public Function GetInfoCardStubs(aInitializer As InitializerStub, lWorkflowInfoProfiles As List(Of RndvWfTpIp)) _
			As List(Of KeyValuePair(Of InfoCardStub, IEntity))
			Dim lNewWFIc As List(Of KeyValuePair(Of InfoCardStub, IEntity)) = New List(Of KeyValuePair(Of InfoCardStub, IEntity))
			For Each lRndvWfTpIp As RndvWfTpIp In lWorkflowInfoProfiles
				Dim lStub As InfoCardStub = New InfoCardStub()
				lStub.ParentShortDescription = aInitializer.ShortDescription
				lStub.ParentId = aInitializer.WorkflowId.Value
				' Workflows are always treated as parent version 1 here.
				lStub.ParentVersion = 1D
				lStub.ID = lRndvWfTpIp.IP
				lStub.InfoProfileVersion = lRndvWfTpIp.IP_VERSION
				lStub.LastCount = lRndvWfTpIp.LAST_CNT
				lStub.LastScheduled = lRndvWfTpIp.LAST_SCHED
				lStub.LastValue = lRndvWfTpIp.LAST_VAL
				lStub.FrequencyType = lRndvWfTpIp.FREQ_TP
				lStub.FrequencyUnit = lRndvWfTpIp.FREQ_UNIT
				lStub.FrequencyValue = lRndvWfTpIp.FREQ_VAL
				lStub.Sequence = lRndvWfTpIp.SEQ
				lStub.ParentTemplate = aInitializer.Template.Value
				lStub.ParentTemplateVersion = aInitializer.TemplateVersion.Value
				lStub.DisplayTitle = lRndvWfTpIp.DSP_TITLE
				lStub.StepStatus = lRndvWfTpIp.STEP_SS
				' An entry without its own image takes the image of its info profile. If that
				' profile is not found, ImageLink stays unset.
				If lRndvWfTpIp.IMG_LINK Is Nothing Then
					Dim lIpModel = New NavigableRndvWfTpIp(Session, lRndvWfTpIp, True).RndvIp
					If lIpModel IsNot Nothing Then lStub.ImageLink = lIpModel.IMG_LINK
				Else
					lStub.ImageLink = lRndvWfTpIp.IMG_LINK
				End If
				' Order follows the input list, which InitWorkflowInfoDetails sorts by SEQ when it
				' loads the list itself.
				lNewWFIc.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lStub, lRndvWfTpIp))
			Next
			Return lNewWFIc
		End Function

		''' <summary>
		''' Returns the stored fields of one card. The workflow id comes last in the parameter list
		''' but first in the lookup key.
		''' </summary>
		Public Function GetInfoFieldsOfInfoCard(aInfoCardId As Decimal, aInfoCardNode As Decimal, aId As Decimal) _
			As IEnumerable(Of InfoFieldDTO) Implements IWorkflowInfoCards.GetInfoFieldsOfInfoCard
			Dim lInfoCard = Session.Context.RndvWfIc.FindFast(Session.Context, aId, aInfoCardId, aInfoCardNode)
			Return WorkflowInfoFields.GetInfoFields(lInfoCard, True)
		End Function

		Protected Overrides Sub DeleteInfoCard(aInfoCardStub As InfoCardStub)
		End Sub

		''' <summary>
		''' This and the following helper properties are created on first access and share this
		''' object's session.
		''' </summary>
		Public ReadOnly Property SpreadSheetInfoField As WorkflowSpreadSheetInfoField
			Get
				If _mWorkflowSpreadSheetInfoField Is Nothing _
					Then _mWorkflowSpreadSheetInfoField = New WorkflowSpreadSheetInfoField(Session)
				Return _mWorkflowSpreadSheetInfoField
			End Get
		End Property

		''' <summary>
		''' Built with the same session, so its changes go to the same context.
		''' </summary>
		Public ReadOnly Property Workflow As Workflow
			Get
				If _mWorkflow Is Nothing Then _mWorkflow = New Workflow(Session)
				Return _mWorkflow
			End Get
		End Property

		Public ReadOnly Property WorkflowInfoFieldAssembler As WorkflowInfoFieldAssembler
			Get
				If _mWorkflowInfoFieldAssembler Is Nothing Then _mWorkflowInfoFieldAssembler = New WorkflowInfoFieldAssembler()
				Return _mWorkflowInfoFieldAssembler
			End Get
		End Property

		Public ReadOnly Property WorkflowInfoFields As WorkflowInfoField
			Get
				If _mWorkflowInfoFields Is Nothing Then _mWorkflowInfoFields = New WorkflowInfoField(Session)
				Return _mWorkflowInfoFields
			End Get
		End Property

		''' <summary>
		''' Backing field for History, which is used for the manual-add history entries.
		''' </summary>
		Private _mHistory As History.History
		Public ReadOnly Property History As History.History
			Get
				If _mHistory Is Nothing Then _mHistory = New History.History(Session)
				Return _mHistory
			End Get
		End Property

		''' <summary>
		''' Stateless mapper between RndvWfIc rows and InfoCardFullDTO, created without a session.
		''' </summary>
		Public ReadOnly Property InfoCardAssembler As WorkflowInfoCardAssembler
			Get
				If _mInfoCardAssembler Is Nothing Then _mInfoCardAssembler = New WorkflowInfoCardAssembler
				Return _mInfoCardAssembler
			End Get
		End Property

#Region "Private Members"
		''' <summary>
		''' Supplies the client's current time when no reference date is given.
		''' </summary>
		Private _mTimeZone As Timezone.TimeZone
		Private ReadOnly Property TimeZone As Timezone.TimeZone
			Get
				If _mTimeZone Is Nothing Then _mTimeZone = New Timezone.TimeZone(Session)
				Return _mTimeZone
			End Get
		End Property

		''' <summary>
		''' Reads and writes card attributes for UpdateInfoCards and InitAndSaveInfoCardAttributes.
		''' </summary>
		Private ReadOnly Property WorkflowInfoCardAttributes As WorkflowInfoCardAttributes
			Get
				If _mWorkflowInfoCardAttributes Is Nothing Then _mWorkflowInfoCardAttributes = New WorkflowInfoCardAttributes(Session)
				Return _mWorkflowInfoCardAttributes
			End Get
		End Property

		''' <summary>
		''' Backing fields for the lazy properties; a field stays Nothing until its property is
		''' first read.
		''' </summary>
		Private _mInfoCardAssembler As WorkflowInfoCardAssembler = Nothing
		Private _mWorkflowInfoFields As WorkflowInfoField = Nothing
		Private _mWorkflowInfoFieldAssembler As WorkflowInfoFieldAssembler = Nothing
		Private _mWorkflowInfoCardAttributes As WorkflowInfoCardAttributes = Nothing
		Private _mWorkflowInfoCardAccesRights As WorkflowInfoCardAccessRights
		Private _mWorkflow As Workflow = Nothing
		Private _mWorkflowSpreadSheetInfoField As WorkflowSpreadSheetInfoField = Nothing
#End Region

	End Class
End Namespace
