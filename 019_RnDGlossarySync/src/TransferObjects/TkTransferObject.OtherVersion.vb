' Copies one task definition (RndvTk) and its dependent rows from the source unit of work to the
' target one, rewriting ids that point at other objects so they point at the target copies.
' GetAssociatedTransferObjects must run first. It builds transfer objects for the attributes, info
' fields, layouts and task definitions that the task's detail and preference rows reference, and
' it sets GetAssociationsInvoked. TransferRelatedData then writes detail rows, their SQL rows and
' preferences under the new target TK and VERSION. It looks each referenced id up in those
' associated lists and reads the target id from their ObjectFromTargetLocal. Users are matched
' between the two databases by username, not by id.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
	Public Class TkTransferObject
		Inherits GenericTransferObjectWithversioning(Of RndvTk, RndvTkHs)

		#Region " Protected Properties "

		''' <summary>
		''' Flat list returned by GetAssociatedTransferObjects, filled in the order attributes, info
		''' fields, layouts, task definitions.
		''' </summary>
		Protected Overridable Property Associations As New List(Of ITransferObject)

		''' <summary>
		''' The four typed lists below are searched by source id when detail and preference values
		''' are rewritten, so each entry's ObjectFromTargetLocal must be set before
		''' TransferRelatedData runs.
		''' </summary>
		Protected Overridable Property AssociatedAttributes As New List(Of AuTransferObject)

		Protected Overridable Property AssociatedInfoFields As New List(Of IeTransferObject)

		Protected Overridable Property AssociatedLayouts As New List(Of LyTransferObject)

		Protected Overridable Property AssociatedTaskDefinitions As New List(Of TkTransferObject)

		''' <summary>
		''' Set only by GetAssociatedTransferObjects; TransferAssociations throws while it is still
		''' False.
		''' </summary>
		Protected Overrides Property GetAssociationsInvoked() As Boolean = False

		#End Region

		#Region " Constructor "

		''' <summary>
		''' Builds the task from a sync DTO. Every constructor fills _UserNameProperties with the
		''' same names.
		''' </summary>
		Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO,
					aSourceUoW As IUnitOfWork,
					aTargetUoW As IUnitOfWork,
					aSyncCommon As ISyncCommon,
					aStatusModifierApi As IStatusModifierApi,
					aLanguageEntityTransferer As ILanguageEntityTransferer)
			MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
			' Detail COL_ID values whose DEF_VAL holds a numeric user id that
			' SetReferencedIdsForTaskDetails remaps to the target user.
			_UserNameProperties = New List(Of String) From {
				"PLANNED_EXECUTOR",
				"WHO",
				"EXECUTOR",
				"ASSIGNED_BY",
				"CREATED_BY"
			}
		End Sub

		''' <summary>
		''' Builds the DTO from an already loaded entity: short description, type Task and TK_TP. No
		''' Version is set here, unlike the DTOs built in GetAssociatedTaskDefinitions.
		''' </summary>
		Public Sub New(aEntity As RndvTk,
					aSourceUoW As IUnitOfWork,
					aTargetUow As IUnitOfWork,
					aSyncCommon As ISyncCommon,
					aStatusModifierApi As IStatusModifierApi,
					aLanguageEntityTransferer As ILanguageEntityTransferer)
			MyBase.New(New SyncObjectDTO With {
					.ShortDescription = aEntity.SHORT_DESC,
					.Type = ObjectType.Task,
					.TaskType = aEntity.TK_TP
				},
				aSourceUoW,
				aTargetUow,
				aSyncCommon,
				aStatusModifierApi,
				aLanguageEntityTransferer)
			_UserNameProperties = New List(Of String) From {
				"PLANNED_EXECUTOR",
				"WHO",
				"EXECUTOR",
				"ASSIGNED_BY",
				"CREATED_BY"
			}
		End Sub

		''' <summary>
		''' Sets only the user-name list; no units of work or DTO are passed to the base class.
		''' </summary>
		Public Sub New()
			_UserNameProperties = New List(Of String) From {
				"PLANNED_EXECUTOR",
				"WHO",
				"EXECUTOR",
				"ASSIGNED_BY",
				"CREATED_BY"
			}
		End Sub

		#End Region

		#Region " Protected Methods "

		''' <summary>
		''' History rows for the task are written through the target unit of work's task history
		''' repository.
		''' </summary>
		Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvTkHs)
			Get
				Return TargetUnitOfWork.TaskHistoryRepository
			End Get
		End Property

		''' <summary>
		''' New task rows are created through the target unit of work's task repository.
		''' </summary>
		Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvTk)
			Get
				Return TargetUnitOfWork.TaskRepository
			End Get
		End Property

		''' <summary>
		''' Empty override, so the base class's access-rights step does nothing for tasks.
		''' </summary>
		Protected Overrides Sub GetAccessRights(aSourceEntity As RndvTk)
		End Sub

		''' <summary>
		''' Empty override, so the lifecycle check and lifecycle resolution do nothing for tasks.
		''' </summary>
		Protected Overrides Sub OperationalLifecycleExists()
		End Sub

		Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvTk)
		End Sub

		''' <summary>
		''' Takes the target object from another TkTransferObject; DirectCast throws
		''' InvalidCastException if aTransferObject is any other type.
		''' </summary>
		Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
			NewTargetObjectToTransfer = DirectCast(aTransferObject, TkTransferObject).NewTargetObjectToTransfer
		End Sub

		''' <summary>
		''' Used when the target row gets a new id: the given aID becomes TK, then the owning user
		''' is remapped.
		''' </summary>
		Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvTk, aID As Decimal)
			aTargetEntity.TK = aID
			SetUserProperty(aTargetEntity)
		End Sub

		''' <summary>
		''' Used when the target keeps the source id: TK is copied from the source row, then the
		''' owning user is remapped.
		''' </summary>
		Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvTk, aSourceEntity As RndvTk)
			aTargetEntity.TK = aSourceEntity.TK
			SetUserProperty(aTargetEntity)
		End Sub

		''' <summary>
		''' The history row takes the key and version of the target task, and its WHAT text comes
		''' from the enum value's description.
		''' </summary>
		Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvTk, aTargetHistoryEntity As RndvTkHs)
			aTargetHistoryEntity.TK = aTargetEntity.TK
			aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
			aTargetHistoryEntity.WHAT = What.BAC_TkCreate.GetDescription()
		End Sub

		''' <summary>
		''' Copies only scalar columns. TK and US are left out because SetSpecificEntityProperties
		''' sets them, and child collections are left out because TransferRelatedData writes them as
		''' separate rows.
		''' </summary>
		Protected Overrides Function GetSourceObjectShallowCopy() As RndvTk
			Return New RndvTk With {
				.ACTIVE = ObjectFromSourceDB.ACTIVE,
				.TK_TP = ObjectFromSourceDB.TK_TP,
				.ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
				.EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
				.EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
				.LC = ObjectFromSourceDB.LC,
				.LC_VERSION = ObjectFromSourceDB.LC_VERSION,
				.LOG_HS = ObjectFromSourceDB.LOG_HS,
				.SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
				.SS = ObjectFromSourceDB.SS,
				.VERSION = ObjectFromSourceDB.VERSION,
				.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
				.LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
				.SQLTEXT = ObjectFromSourceDB.SQLTEXT
			}
		End Function

		''' <summary>
		''' Details go first, because each detail also writes its SQL row keyed by the remapped
		''' COL_ID; preferences follow.
		''' </summary>
		Protected Overrides Sub TransferRelatedData()
			TransferTkDetails()
			TransferTkPref()
		End Sub

		#End Region

		#Region " Private Methods "

		''' <summary>
		''' For each source detail: copy it, re-key it to the new target TK and VERSION, remap
		''' referenced ids, and create it. Then its language entities and its SQL row are
		''' transferred. A null collection transfers nothing.
		''' </summary>
		Private Sub TransferTkDetails()
			If ObjectFromSourceDB.RndvTkDetails Is Nothing Then Return
			For Each lItem As RndvTkDetails In ObjectFromSourceDB.RndvTkDetails
				Dim lRndvTkDetails As RndvTkDetails = Me.GetShallowCopyRndvTkDetails(lItem)
				lRndvTkDetails.TK = NewTargetObjectToTransfer.TK
				lRndvTkDetails.VERSION = NewTargetObjectToTransfer.VERSION
				SetReferencedIdsForTaskDetails(lRndvTkDetails)
				TargetUnitOfWork.TaskDetailsRepository.Create(lRndvTkDetails)
				TransferLanguageEntities(lItem, lRndvTkDetails)
				' Passes the remapped COL_ID so the SQL row matches its detail in the target; for
				' example, source "12.MAIN" becomes "40.MAIN" if attribute 12 maps to 40.
				TransferTkDetailsSql(lItem, lRndvTkDetails.COL_ID)
			Next
		End Sub

		' Moved create operation for single RndvTkDetailsSql entity to new method

		Private Sub TransferTkDetailsSql(aTkDetail As RndvTkDetails, aColIdTarget As String)
			' At most one SQL row exists per detail; a detail without one is skipped.
			If aTkDetail.RndvTkDetailsSql Is Nothing Then Return
			Dim lTkDetailsSql As RndvTkDetailsSql = Me.GetShallowCopyRndvTkDetailsSql(aTkDetail.RndvTkDetailsSql)
			lTkDetailsSql.TK = NewTargetObjectToTransfer.TK
			lTkDetailsSql.VERSION = NewTargetObjectToTransfer.VERSION
			' Overwrites the copied source COL_ID with the remapped one so the key agrees with the
			' created detail row.
			lTkDetailsSql.COL_ID = aColIdTarget
			TargetUnitOfWork.TaskDetailsSqlRepository.Create(lTkDetailsSql)
		End Sub

		Private Sub TransferTkPref()
			' Preferences are queried from the source repository by the source TK and VERSION, not
			' taken from a navigation property.
			For Each lItem As RndvTkPref In (From x In SourceUnitOfWork.TaskPreferences.Read() Where x.TK = ObjectFromSourceDB.TK AndAlso x.VERSION = ObjectFromSourceDB.VERSION)
				Dim lRndvTkPref As RndvTkPref = Me.GetShallowCopyRndvTkPref(lItem)
				' Remapping changes only PREF_VALUE, so doing it before re-keying TK and VERSION
				' has the same result as doing it after.
				SetReferencedIdsForPreference(lRndvTkPref)
				lRndvTkPref.TK = NewTargetObjectToTransfer.TK
				lRndvTkPref.VERSION = NewTargetObjectToTransfer.VERSION
				TargetUnitOfWork.TaskPreferences.Create(lRndvTkPref)
			Next
		End Sub

		''' <summary>
		''' TK and VERSION are copied here but are replaced with the target values by
		''' TransferTkDetails.
		''' </summary>
		Private Function GetShallowCopyRndvTkDetails(aRndvTkDetails As RndvTkDetails) As RndvTkDetails
			Return New RndvTkDetails With {
				.TK = aRndvTkDetails.TK,
				.VERSION = aRndvTkDetails.VERSION,
				.SEQ = aRndvTkDetails.SEQ,
				.ORDER_NR = aRndvTkDetails.ORDER_NR,
				.COL_ID = aRndvTkDetails.COL_ID,
				.COL_TP = aRndvTkDetails.COL_TP,
				.OPERAT = aRndvTkDetails.OPERAT,
				.DSP_TITLE = aRndvTkDetails.DSP_TITLE,
				.DEF_VAL = aRndvTkDetails.DEF_VAL,
				.HIDDEN = aRndvTkDetails.HIDDEN,
				.IS_PROTECTED = aRndvTkDetails.IS_PROTECTED,
				.MANDATORY = aRndvTkDetails.MANDATORY,
				.DSP_LEN = aRndvTkDetails.DSP_LEN,
				.VALUE_LIST_TP = aRndvTkDetails.VALUE_LIST_TP,
				.OPERAT_PROTECT = aRndvTkDetails.OPERAT_PROTECT,
				.DSP_TP = aRndvTkDetails.DSP_TP,
				.MIN_NR_CHAR = aRndvTkDetails.MIN_NR_CHAR,
				.COL_ASC = aRndvTkDetails.COL_ASC,
				.USE_MULTI_LANG = aRndvTkDetails.USE_MULTI_LANG
			}
		End Function

		''' <summary>
		''' TK is not copied; TransferTkDetailsSql sets TK, VERSION and COL_ID afterwards.
		''' </summary>
		Private Function GetShallowCopyRndvTkDetailsSql(aRndvTkDetailsSql As RndvTkDetailsSql) As RndvTkDetailsSql
			Return New RndvTkDetailsSql With {
				.VERSION = aRndvTkDetailsSql.VERSION,
				.COL_ID = aRndvTkDetailsSql.COL_ID,
				.SEQ = aRndvTkDetailsSql.SEQ,
				.SQLTEXT = aRndvTkDetailsSql.SQLTEXT,
				.LY = aRndvTkDetailsSql.LY,
				.LY_VERSION = aRndvTkDetailsSql.LY_VERSION
			}
		End Function

		''' <summary>
		''' TK is not copied; TransferTkPref sets TK and VERSION from the new target object.
		''' </summary>
		Private Function GetShallowCopyRndvTkPref(aRndvTkPref As RndvTkPref) As RndvTkPref
			Return New RndvTkPref With {
				.VERSION = aRndvTkPref.VERSION,
				.PREF_VALUE = aRndvTkPref.PREF_VALUE,
				.SEQ = aRndvTkPref.SEQ,
				.PREF_NAME = aRndvTkPref.PREF_NAME
			}
		End Function

		''' <summary>
		''' Only checks the order of calls: it logs and throws a SynchronizationException if
		''' GetAssociatedTransferObjects has not run yet.
		''' </summary>
		Protected Overrides Sub TransferAssociations()
			If Not GetAssociationsInvoked Then
				Logger.Instance.Error("Association transfer can not execute without getting associations.")
				Throw New Exceptions.SynchronizationException("Association transfer can not execute without getting associations.")
			End If
		End Sub

		''' <summary>
		''' Rewrites source ids held in a detail row into target ids, chosen by COL_TP. For "Au" and
		''' "Ii" rows, a ".MAIN" suffix is removed, the numeric COL_ID is looked up in the matching
		''' associated list, and the suffix is added back. Example: COL_ID "12.MAIN" becomes "12",
		''' then the attribute whose source AU is 12 gives target AU 40, giving "40.MAIN". A
		''' non-numeric COL_ID is left as it is.
		''' </summary>
		Private Sub SetReferencedIdsForTaskDetails(aRndvTkDetailTarget As RndvTkDetails)
			Dim lIsMain As Boolean = False

			' In task details we need to look for Au, Ii or Us. Those need to be converted
			' to proper reference Ids in TARGET database.
			If aRndvTkDetailTarget.COL_TP.EndsWith("Au") Then
				' Make sure we handle additional fields correctly, if any are present
				If aRndvTkDetailTarget.COL_ID.Contains(".MAIN") Then
					lIsMain = True
					aRndvTkDetailTarget.COL_ID = aRndvTkDetailTarget.COL_ID.Replace(".MAIN", "")
				End If
				Dim lId As Decimal
				Dim lIsId As Boolean = Decimal.TryParse(aRndvTkDetailTarget.COL_ID, lId)
				If lIsId Then
					' Col_Id is a number
					Dim lAuTransferObject = (From x In AssociatedAttributes
						Where x.ObjectFromSourceDB.AU = lId).SingleOrDefault()
					aRndvTkDetailTarget.COL_ID = lAuTransferObject.ObjectFromTargetLocal.AU.ToString()
				End If
				If lIsMain Then
					aRndvTkDetailTarget.COL_ID = String.Concat(aRndvTkDetailTarget.COL_ID, ".MAIN")
				End If
			ElseIf aRndvTkDetailTarget.COL_TP.EndsWith("Ii") Then
				' Make sure we handle additional fields correctly, if any are present
				If aRndvTkDetailTarget.COL_ID.Contains(".MAIN") Then
					lIsMain = True
					aRndvTkDetailTarget.COL_ID = aRndvTkDetailTarget.COL_ID.Replace(".MAIN", "")
				End If
				Dim lId As Decimal
				Dim lIsId As Boolean = Decimal.TryParse(aRndvTkDetailTarget.COL_ID, lId)
				If lIsId Then
					' Col_Id is a number
					Dim lIeTransferObject = (From x In AssociatedInfoFields
						Where x.ObjectFromSourceDB.IE = lId).SingleOrDefault()
					aRndvTkDetailTarget.COL_ID = lIeTransferObject.ObjectFromTargetLocal.IE.ToString()
				End If
				If lIsMain Then
					aRndvTkDetailTarget.COL_ID = String.Concat(aRndvTkDetailTarget.COL_ID, ".MAIN")
				End If
			ElseIf _UserNameProperties.Contains(aRndvTkDetailTarget.COL_ID) AndAlso Not String.IsNullOrEmpty(aRndvTkDetailTarget.DEF_VAL) Then
				Dim lId As Decimal
				If Decimal.TryParse(aRndvTkDetailTarget.DEF_VAL, lId) Then
					aRndvTkDetailTarget.DEF_VAL = GetUserIdFromTargetDatabase(aRndvTkDetailTarget.DEF_VAL).ToString()
				End If
			End If
		End Sub

		''' <summary>
		''' Returns -1 for non-numeric input and returns the source id unchanged when no source user
		''' has it. When the source user exists but the target has no user with that USERNAME, it
		''' logs and throws a SynchronizationException.
		''' </summary>
		Private Function GetUserIdFromTargetDatabase(aUserId As String) As Decimal
			Dim lTempUserId As Decimal = -1
			If Not Decimal.TryParse(aUserId, lTempUserId) Then
				Return lTempUserId
			End If
			Dim lSourceUser = SourceUnitOfWork.UserRepository.Read().Where(Function(x) x.US = lTempUserId).FirstOrDefault()
			If lSourceUser Is Nothing Then
				Return lTempUserId
			End If
			Dim lTargetUser = TargetUnitOfWork.UserRepository.Read().Where(Function(x) x.USERNAME = lSourceUser.USERNAME).FirstOrDefault()
			If Not lTargetUser Is Nothing Then
				Return lTargetUser.US
			End If

			Logger.Instance.InfoFormat("Referenced user with username ""{0}"" was not found in target database", lSourceUser.USERNAME)
			Throw New Exceptions.SynchronizationException("Referenced user with username ""{0}"" was not found in target database", lSourceUser.USERNAME)
		End Function

		''' <summary>
		''' Rewrites preference values in the same way: names ending "Ly" are looked up in
		''' AssociatedLayouts by LY, and names ending "Tk" in AssociatedTaskDefinitions by TK.
		''' Non-numeric values are left unchanged.
		''' </summary>
		Private Sub SetReferencedIdsForPreference(aRndvTkPrefTarget As RndvTkPref)
			' In preferences we need to look for Ly or Tk. Those need to be converted
			' to proper reference Ids in TARGET database.
			If aRndvTkPrefTarget.PREF_NAME.EndsWith("Ly") Then
				Dim lId As Decimal
				Dim lIsId As Boolean = Decimal.TryParse(aRndvTkPrefTarget.PREF_VALUE, lId)
				If lIsId Then
					Dim lLyTransferObject = (From x In AssociatedLayouts
						Where x.ObjectFromSourceDB.LY = lId).SingleOrDefault()
					aRndvTkPrefTarget.PREF_VALUE = lLyTransferObject.ObjectFromTargetLocal.LY.ToString()
				End If
			ElseIf aRndvTkPrefTarget.PREF_NAME.EndsWith("Tk") Then
				Dim lId As Decimal
				Dim lIsId As Boolean = Decimal.TryParse(aRndvTkPrefTarget.PREF_VALUE, lId)
				If lIsId Then
					Dim lTkTransferObject = (From x In AssociatedTaskDefinitions
						Where x.ObjectFromSourceDB.TK = lId).SingleOrDefault()
					aRndvTkPrefTarget.PREF_VALUE = lTkTransferObject.ObjectFromTargetLocal.TK.ToString()
				End If
			End If
		End Sub

		''' <summary>
		''' Fills the four typed lists, merges them into Associations and sets the flag. Any
		''' referenced id without an active source row stops the process with a
		''' SynchronizationException before the flag is set.
		''' </summary>
		Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
			GetAssociatedAttributes()
			GetAssociatedInfoField()
			GetAssociatedLayouts()
			GetAssociatedTaskDefinitions()
			Associations.AddRange(AssociatedAttributes)
			Associations.AddRange(AssociatedInfoFields)
			Associations.AddRange(AssociatedLayouts)
			Associations.AddRange(AssociatedTaskDefinitions)
			GetAssociationsInvoked = True

			Return Associations
		End Function

		''' <summary>
		''' Ids come from detail rows whose COL_TP ends in "Au", with ".MAIN" removed, non-numeric
		''' values dropped and duplicates removed.
		''' </summary>
		Private Sub GetAssociatedAttributes()
			Dim lAttributeDefinitionIds As IEnumerable(Of Decimal) = GetDecimalIds((From tkDetail In ObjectFromSourceDB.RndvTkDetails
				Where tkDetail.COL_TP.EndsWith("Au")
				Select tkDetail.COL_ID.Replace(".MAIN", "")))

			For Each lAttributeDefinitionId As Decimal In lAttributeDefinitionIds
				' Needs a source row with ACTIVE = True; if several match, the first one is used.
				' Its short description and version identify the attribute to sync.
				Dim lRndvAu As RndvAu = (From aRndvAu In SourceUnitOfWork.AttributeDefinitionRepository.Read()
					Where lAttributeDefinitionId = aRndvAu.AU AndAlso aRndvAu.ACTIVE = NullableBool.True).FirstOrDefault()
				If Not lRndvAu Is Nothing Then
					AssociatedAttributes.Add(New AuTransferObject(New SyncObjectDTO With {
						.ShortDescription = lRndvAu.SHORT_DESC,
						.Version = lRndvAu.VERSION,
						.Type = ObjectType.Attribute
					}, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
				Else
					Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
						ObjectType.Attribute.ToString(), lAttributeDefinitionId.ToString())
				End If
			Next
		End Sub

		''' <summary>
		''' Same process as GetAssociatedAttributes, using detail rows ending in "Ii" and active
		''' info field definitions.
		''' </summary>
		Private Sub GetAssociatedInfoField()
			Dim lInfoFieldDefinitionIds As IEnumerable(Of Decimal) = GetDecimalIds((From tkDetail In ObjectFromSourceDB.RndvTkDetails
				Where tkDetail.COL_TP.EndsWith("Ii")
				Select tkDetail.COL_ID.Replace(".MAIN", "")))

			For Each lInfoFieldDefinitionId As Decimal In lInfoFieldDefinitionIds
				Dim lRndvIe As RndvIe = (From aRndvIe In SourceUnitOfWork.InfoFieldDefinitionRepository.Read()
					Where lInfoFieldDefinitionId = aRndvIe.IE AndAlso aRndvIe.ACTIVE = NullableBool.True).FirstOrDefault()
				If Not lRndvIe Is Nothing Then
					AssociatedInfoFields.Add(New IeTransferObject(New SyncObjectDTO With {
						.ShortDescription = lRndvIe.SHORT_DESC,
						.Version = lRndvIe.VERSION,
						.Type = ObjectType.InfoField
					}, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
				Else
					Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
						ObjectType.InfoField.ToString(), lInfoFieldDefinitionId.ToString())
				End If
			Next
		End Sub

		''' <summary>
		''' Layout ids come from the task's preferences whose PREF_NAME ends in "Ly"; the DTO also
		''' carries the layout's LY_TP.
		''' </summary>
		Private Sub GetAssociatedLayouts()
			Dim lLayoutIds = GetDecimalIds((From lRndvTkPref As RndvTkPref In SourceUnitOfWork.TaskPreferences.Read()
							   Where lRndvTkPref.TK = ObjectFromSourceDB.TK AndAlso lRndvTkPref.VERSION = ObjectFromSourceDB.VERSION AndAlso lRndvTkPref.PREF_NAME.EndsWith("Ly")
							   Select lRndvTkPref.PREF_VALUE).ToList())

			For Each lLayoutId As Decimal In lLayoutIds
				Dim lRndvLy As RndvLy = (From aRndvLy As RndvLy In SourceUnitOfWork.LayoutRepository.Read()
							 Where aRndvLy.LY = lLayoutId AndAlso aRndvLy.ACTIVE = NullableBool.True).FirstOrDefault()
				If Not lRndvLy Is Nothing Then
					AssociatedLayouts.Add(New LyTransferObject(New SyncObjectDTO With {
						.ShortDescription = lRndvLy.SHORT_DESC,
						.Version = lRndvLy.VERSION,
						.Type = ObjectType.Layout,
						.LayoutType = lRndvLy.LY_TP
					}, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
				Else
					Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
					ObjectType.Layout.ToString(), lLayoutId.ToString())
				End If
			Next
		End Sub

		''' <summary>
		''' Task ids come from preferences ending in "Tk"; each referenced active task gets its own
		''' nested TkTransferObject.
		''' </summary>
		Private Sub GetAssociatedTaskDefinitions()
			Dim lTaskDefinitionIds = GetDecimalIds((From lRndvTkPref As RndvTkPref In SourceUnitOfWork.TaskPreferences.Read()
							   Where lRndvTkPref.TK = ObjectFromSourceDB.TK AndAlso lRndvTkPref.VERSION = ObjectFromSourceDB.VERSION AndAlso lRndvTkPref.PREF_NAME.EndsWith("Tk")
							   Select lRndvTkPref.PREF_VALUE).ToList())
			For Each lId As Decimal In lTaskDefinitionIds
				Dim lRndvTk As RndvTk = (From aRndvTk As RndvTk In SourceUnitOfWork.TaskRepository.Read()
							 Where aRndvTk.TK = lId AndAlso aRndvTk.ACTIVE = NullableBool.True).FirstOrDefault()
				If Not lRndvTk Is Nothing Then
					AssociatedTaskDefinitions.Add(New TkTransferObject(New SyncObjectDTO With {
						.ShortDescription = lRndvTk.SHORT_DESC,
						.Version = lRndvTk.VERSION,
						.Type = ObjectType.Task,
						.TaskType = lRndvTk.TK_TP
					}, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
				Else
					Throw New Exceptions.SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""",
					ObjectType.Task.ToString(), lId.ToString())
				End If
			Next
		End Sub

		''' <summary>
		''' Parses each string and drops those that fail, then removes duplicates; for example
		''' {"12", "abc", "12", "5"} gives {12, 5}.
		''' </summary>
		Private Function GetDecimalIds(aStringIds As IEnumerable(Of String)) As IEnumerable(Of Decimal)
			Dim lNullableIds As IEnumerable(Of Decimal?) = aStringIds.Select(Function(x)
																				 Dim lValue As Decimal
																				 Return If(Decimal.TryParse(x, lValue), New Decimal?(lValue), New Decimal?())
																			 End Function)
			Return (From x In lNullableIds
					Where x.HasValue
					Select x.Value).Distinct()
		End Function

		''' <summary>
		''' The owning user is matched by username. A null source US, or a username missing from the
		''' target, leaves the target's US unchanged.
		''' </summary>
		Private Sub SetUserProperty(aTargetEntity As RndvTk)
			If ObjectFromSourceDB.US Is Nothing Then Return
			Dim lUsername As String = SyncCommon.GetUserName(SourceUnitOfWork, ObjectFromSourceDB.US.Value)
			Dim lTargetUser As RndvUs = SyncCommon.GetUserByUsername(TargetUnitOfWork, lUsername)
			If lTargetUser IsNot Nothing Then
				aTargetEntity.US = lTargetUser.US
			End If
		End Sub

		#End Region

	End Class
End Namespace
