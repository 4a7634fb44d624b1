' Copies a scheduler template (RndvScht) from a source unit of work to a target one, building on
' the versioned generic transfer base. It also carries over the template's history, its attribute
' links and its event-template links. GetReferencedData wraps the linked task in a
' TkTransferObject, and SetSpecificEntityProperties later swaps in that task's target key.
' GetAssociatedTransferObjects wraps the linked attributes and event templates in their own
' transfer objects and sets GetAssociationsInvoked. TransferAssociations needs that flag to be
' set, and it reads each associated object's NewTargetObjectToTransfer, so those objects must have
' been transferred before the link rows are written.
Imports System.Globalization
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
Public Class SchtTransferObject
	Inherits GenericTransferObjectWithversioning(Of RndvScht, RndvSchtHs)

	''' <summary>
	''' Set only by GetAssociatedTransferObjects; TransferAssociations throws a
	''' SynchronizationException while it is still False.
	''' </summary>
	Protected Overrides Property GetAssociationsInvoked As Boolean

	''' <summary>
	''' Filled by GetAssociatedAttributes with one AuTransferObject per distinct attribute
	''' definition; TransferAssociations casts each entry to AuTransferObject.
	''' </summary>
	Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)

	''' <summary>
	''' Filled by GetAssociatedEventTemplates with one EtTransferObject per distinct event template;
	''' TransferAssociations casts each entry to EtTransferObject.
	''' </summary>
	Protected Overridable Property AssociatedEventTemplates As New List(Of ITransferObject)

	''' <summary>
	''' Stays Nothing when the source template's SCH_TK is not positive, and then SCH_TK is copied
	''' unchanged.
	''' </summary>
	Protected Overridable Property ReferencedTask As ITransferObject

	Protected Overridable Property ReferencedData As New List(Of ITransferObject)

	Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvSchtHs)
		Get
			Return TargetUnitOfWork.SchedulerTemplateHistoryRepository
		End Get
	End Property

	Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvScht)
		Get
			Return TargetUnitOfWork.SchedulerTemplateRepository
		End Get
	End Property

	Public Sub New(aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
		MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
	End Sub

	Public Sub New(aEntity As RndvScht, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
		' Builds the identifying DTO from the entity itself, with type SchedulerTemplate and the
		' entity's short description and version.
		MyBase.New(New BusinessLayer.Interfaces.Model.SyncObjectDTO() With {
			.ShortDescription = aEntity.SHORT_DESC,
			.Type = ObjectType.SchedulerTemplate,
			.Version = aEntity.VERSION
			}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
	End Sub

	Public Sub New()
	End Sub

	Protected Overrides Function GetSourceObjectShallowCopy() As RndvScht
		' Copies scalar columns only; the RndvSchtAu and RndvSchtEt collections are left out, and
		' their rows are recreated against target keys in TransferAssociations.
		Return New RndvScht() With {
			.SCHT = ObjectFromSourceDB.SCHT,
			.VERSION = ObjectFromSourceDB.VERSION,
			.SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
			.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
			.EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
			.EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
			.SCH_TK = ObjectFromSourceDB.SCH_TK,
			.LC = ObjectFromSourceDB.LC,
			.LC_VERSION = ObjectFromSourceDB.LC_VERSION,
			.SS = ObjectFromSourceDB.SS,
			.ACTIVE = ObjectFromSourceDB.ACTIVE,
			.ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
			.LOG_HS = ObjectFromSourceDB.LOG_HS,
			.INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
			.SCH_LC = ObjectFromSourceDB.SCH_LC,
			.SCH_LC_VERSION = ObjectFromSourceDB.SCH_LC_VERSION,
			.AR = ObjectFromSourceDB.AR,
			.TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
			}
	End Function

	''' <summary>
	''' Uses the given ID as the new key and replaces the source task key with the TK of the task
	''' created in the target, so the referenced task must already hold its
	''' NewTargetObjectToTransfer.
	''' </summary>
	Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvScht, aID As Decimal)
		'Sync Task
		aTargetEntity.SCHT = aID
		If Me.ReferencedTask IsNot Nothing Then
			aTargetEntity.SCH_TK = DirectCast(ReferencedTask, TkTransferObject).NewTargetObjectToTransfer.TK
		End If
	End Sub

	''' <summary>
	''' Same task remapping as the ID overload, but keeps the source SCHT value as the key.
	''' </summary>
	Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvScht, aSourceEntity As RndvScht)
		'Sync Task
		aTargetEntity.SCHT = aSourceEntity.SCHT
		If Me.ReferencedTask IsNot Nothing Then
			aTargetEntity.SCH_TK = DirectCast(ReferencedTask, TkTransferObject).NewTargetObjectToTransfer.TK
		End If
	End Sub

	''' <summary>
	''' Stamps the history row with the key and version of the target template and the
	''' SchedulerTemplateTransferred description.
	''' </summary>
	Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvScht, aTargetHistoryEntity As RndvSchtHs)
		'Sync SchedulerTemplateHs
		aTargetHistoryEntity.SCHT = aTargetEntity.SCHT
		aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
		aTargetHistoryEntity.WHAT = What.SchedulerTemplateTransferred.GetDescription
	End Sub

	''' <summary>
	''' Appends both lists to the base collection and marks the associations as gathered, which
	''' TransferAssociations requires.
	''' </summary>
	Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
		GetAssociatedAttributes()

		GetAssociatedEventTemplates()

		AssociatedTransferObjects.AddRange(AssociatedAttributes)
		AssociatedTransferObjects.AddRange(AssociatedEventTemplates)

		GetAssociationsInvoked = True

		Return AssociatedTransferObjects
	End Function

	''' <summary>
	''' The task is returned as referenced data rather than as an association, so it is handled
	''' before the template needs its target TK.
	''' </summary>
	Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
		GetAssociatedTask()

		If ReferencedTask IsNot Nothing Then
			ReferencedData.Add(ReferencedTask)
		End If

		Return ReferencedData
	End Function

	Protected Overrides Sub TransferAssociations()
		If Not GetAssociationsInvoked Then
			Logger.Instance.Error("Association transfer can not execute without getting associations.")
			Throw New SynchronizationException("Association transfer can not execute without getting associations.")
		End If

		' Event-template links are written before attribute links; each pass only creates rows in
		' the target unit of work.
		For Each lEventTemplateToTransferTo As EtTransferObject In AssociatedEventTemplates
			TransferSchtEtAssociation(lEventTemplateToTransferTo)
		Next

		For Each lAttributeDefinitionToTransferTo As AuTransferObject In AssociatedAttributes
			'Sync AttributeDefinition
			TransferSchtAuAssociation(lAttributeDefinitionToTransferTo)
		Next
	End Sub

	Protected Overrides Sub TransferRelatedData()
		'Do nothing in this case
		'done in GetReferencedData()
	End Sub

	''' <summary>
	''' Gathers the access rights for this template's SCHT and VERSION into EventDetails, which ends
	''' up as an empty array when none exist.
	''' </summary>
	Protected Overrides Sub GetAccessRights(aSourceEntity As RndvScht)
		Dim lResult As New List(Of CustomKeyValuePair(Of String, Object))

		Dim lSchtAcs As IQueryable(Of RndvSchtAc) = SourceUnitOfWork.SchedulerTemplateAccessRights.Read.Where(Function(x) x.SCHT = aSourceEntity.SCHT AndAlso x.VERSION = aSourceEntity.VERSION)

		If lSchtAcs IsNot Nothing AndAlso lSchtAcs.Count > 0 Then
			lResult = GetAccessRightsFromList(lSchtAcs)
		End If

		EventDetails = lResult.ToArray
	End Sub

	Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
		NewTargetObjectToTransfer = DirectCast(aTransferObject, SchtTransferObject).NewTargetObjectToTransfer
	End Sub

	Protected Overrides Sub OperationalLifecycleExists()
		If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SCH_LC, ObjectFromSourceDB.SCH_LC_VERSION) Then
			' The source life cycle is read only to put its name in the error message.
			Dim lLcInSourceDb As RndvLc = SourceUnitOfWork.LifeCycleRepository.Read.Where(Function(x) x.LC = ObjectFromSourceDB.SCH_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SCH_LC_VERSION.Value).FirstOrDefault
			Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lLcInSourceDb.NAME} and version = {ObjectFromSourceDB.SCH_LC_VERSION} does not exist on the target database.")
			Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lLcInSourceDb.NAME} and version = {ObjectFromSourceDB.SCH_LC_VERSION} does not exist on the target database.")
		End If
	End Sub

	Protected Overrides Sub ResolveOperationalLifecycle(ByRef aTransferObject As RndvScht)
		' Maps SCH_LC and SCH_LC_VERSION to the matching target life cycle, e.g. source 5/2
		' resolved to target LC 9 version 1 becomes 9/1; when nothing resolves, both become 0.
		Dim lLcInTargetDb As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aTransferObject.SCH_LC, aTransferObject.SCH_LC_VERSION)
		aTransferObject.SCH_LC = If(lLcInTargetDb Is Nothing, 0, lLcInTargetDb.LC)
		aTransferObject.SCH_LC_VERSION = If(lLcInTargetDb Is Nothing, 0, lLcInTargetDb.VERSION)
	End Sub

	Private Sub GetAssociatedAttributes()
		Dim lUniqueAttributeDefinitions As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

		For Each lAttributeDefinition As RndvAu In lUniqueAttributeDefinitions
			Dim lAuTransferObject As New AuTransferObject(lAttributeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

			AssociatedAttributes.Add(lAuTransferObject)
		Next
	End Sub

	Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
		' The comparer collapses link rows that point to the same attribute definition, e.g. two
		' RndvSchtAu rows yielding equal RndvAu produce one AuTransferObject.
		Dim lResult = New HashSet(Of RndvAu)(New AttributeDefinitionComparer)

		For Each lCurrSchtAu As RndvSchtAu In ObjectFromSourceDB.RndvSchtAu
			Dim lAttributeDefinitionByAssocIdAndVersion As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lCurrSchtAu.AU, lCurrSchtAu.AU_VERSION)

			lResult.Add(lAttributeDefinitionByAssocIdAndVersion)
		Next

		Return lResult
	End Function

	Private Sub GetAssociatedTask()
		' A positive SCH_TK means a task is linked; 0 or less skips the lookup and leaves
		' ReferencedTask as Nothing.
		If ObjectFromSourceDB.SCH_TK > 0 Then
			' Only an active task is accepted; an inactive or missing one is logged and raises a
			' SynchronizationException.
			Dim lAssociatedTask As RndvTk = SourceUnitOfWork.TaskRepository.Read.Where(Function(x) x.TK = ObjectFromSourceDB.SCH_TK AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault

			If lAssociatedTask IsNot Nothing Then
				ReferencedTask = New TkTransferObject(lAssociatedTask, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
			Else
				Logger.Instance.ErrorFormat("The referenced task with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.SCH_TK, SourceSyncObjectDTO.GetIdentityInformation)
				Throw New SynchronizationException("The referenced task with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.SCH_TK.ToString, SourceSyncObjectDTO.GetIdentityInformation)
			End If
		End If
	End Sub

	Private Sub GetAssociatedEventTemplates()
		' Keeps the event templates already wrapped so that several link rows to one event
		' template produce a single EtTransferObject, compared with EventTemplateComparer.
		Dim lTransferedEtAssocIDs As New List(Of RndvEt)

		For Each lCurrSchtEt As RndvSchtEt In ObjectFromSourceDB.RndvSchtEt
			Dim lEventTemplateByAssocId As RndvEt = SyncCommon.GetEventTemplateByAssocId(SourceUnitOfWork, lCurrSchtEt.ET)

			If Not lTransferedEtAssocIDs.Contains(lEventTemplateByAssocId, New EventTemplateComparer) Then
				Dim lEtToAdd As New EtTransferObject(lEventTemplateByAssocId, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

				AssociatedEventTemplates.Add(lEtToAdd)

				lTransferedEtAssocIDs.Add(lEventTemplateByAssocId)
			End If
		Next
	End Sub

	Private Sub TransferSchtAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
		' Picks every source link row for this attribute, and each one becomes its own target row.
		Dim lCorrespondingSchtAuList As List(Of RndvSchtAu) = ObjectFromSourceDB.RndvSchtAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
																										   x.SCHT = ObjectFromSourceDB.SCHT AndAlso
																										   x.VERSION = ObjectFromSourceDB.VERSION).ToList

		If lCorrespondingSchtAuList IsNot Nothing AndAlso lCorrespondingSchtAuList.Count > 0 Then
			For Each lCurrSchtAu As RndvSchtAu In lCorrespondingSchtAuList
				' A source AU_VERSION of -1 stays -1, and any other value takes the target
				' attribute's version, e.g. 3 becomes 1 when the target attribute is at version 1.
				' IIf evaluates both branches, so the attribute's NewTargetObjectToTransfer must
				' be set even for -1 rows.
				Dim lTargetSchtAuAuVersion As Decimal = Convert.ToDecimal(IIf(lCurrSchtAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
				Dim lTargetSchtAuToTransferTo As New RndvSchtAu With {
					.SCHT = NewTargetObjectToTransfer.SCHT,
					.VERSION = NewTargetObjectToTransfer.VERSION,
					.AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
					.AU_VERSION = lTargetSchtAuAuVersion,
					.AUSEQ = lCurrSchtAu.AUSEQ,
					.VALUE = lCurrSchtAu.VALUE
					}

				' AUSEQ and VALUE are copied as they are, while the three keys come from the
				' target objects.
				TargetUnitOfWork.SchedulerTemplateAttributes.Create(lTargetSchtAuToTransferTo)

				' Language entities are copied per link row, after that row has been created in
				' the target.
				TransferLanguageEntities(lCurrSchtAu, lTargetSchtAuToTransferTo)
			Next
		End If
	End Sub

	Private Sub TransferSchtEtAssociation(aAssociatedEtTransferObject As EtTransferObject)
		' Picks every source link row for this event template, and each one becomes one target row
		' carrying only the three keys.
		Dim lCorrespondingSchtEtList As List(Of RndvSchtEt) = ObjectFromSourceDB.RndvSchtEt.Where(Function(x) x.ET = aAssociatedEtTransferObject.ObjectFromSourceDB.ET AndAlso
																										 x.SCHT = ObjectFromSourceDB.SCHT AndAlso
																										 x.VERSION = ObjectFromSourceDB.VERSION).ToList

		If lCorrespondingSchtEtList IsNot Nothing AndAlso lCorrespondingSchtEtList.Count > 0 Then
			For Each lCurrSchtEt As RndvSchtEt In lCorrespondingSchtEtList
				Dim lTargetSchtEtToTransferTo As New RndvSchtEt With {
					.SCHT = NewTargetObjectToTransfer.SCHT,
					.VERSION = NewTargetObjectToTransfer.VERSION,
					.ET = aAssociatedEtTransferObject.NewTargetObjectToTransfer.ET
					}

				TargetUnitOfWork.SchedulerTemplateEventTemplates.Create(lTargetSchtEtToTransferTo)
			Next
		End If
	End Sub
End Class
End Namespace
