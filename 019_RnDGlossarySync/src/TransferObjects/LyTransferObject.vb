' Synchronizes one layout from a source unit of work into a target unit of work, on top of a
' versioned generic transfer base that supplies ObjectFromSourceDB, ObjectFromTargetDB,
' NewTargetObjectToTransfer and the history handling. The class supplies the layout repositories,
' the scalar shallow copy and the history row fields. For association handling it builds an
' AuTransferObject for each distinct attribute that a layout column references. Related rows then
' follow in a fixed order: columns (insert, update or delete), BOM header columns and preferences.
' Column references stored as "prefix, separator, id" are rewritten from source ids to target ids
' by matching short descriptions, and a definition that cannot be matched raises a
' SynchronizationException.
Imports RnD.Common.DTOs
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
	Public Class LyTransferObject
		Inherits GenericTransferObjectWithversioning(Of RndvLy, RndvLyHs)

#Region "Properties"

		''' <summary>
		''' Starts False and is set to True at the end of GetAssociatedTransferObjects, after the
		''' attribute transfer objects have been added.
		''' </summary>
		Protected Overrides Property GetAssociationsInvoked As Boolean = False
		''' <summary>
		''' Filled by GetAssociatedAttributes and then appended to the inherited
		''' AssociatedTransferObjects list.
		''' </summary>
		Protected Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)

#End Region

#Region "Constructor"

		''' <summary>
		''' Passes everything straight to the base, which identifies the layout from the DTO.
		''' </summary>
		Public Sub New(ByVal aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
			MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
		End Sub

		''' <summary>
		''' Wraps an entity as a sync DTO with Type fixed to Layout and with the entity's short
		''' description, version and layout type. The layout can then be processed like one that
		''' arrived as a DTO.
		''' </summary>
		Public Sub New(ByVal aEntity As RndvLy, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
			MyBase.New(New BusinessLayer.Interfaces.Model.SyncObjectDTO() With {
				.ShortDescription = aEntity.SHORT_DESC,
				.Type = ObjectType.Layout,
				.Version = aEntity.VERSION,
				.LayoutType = aEntity.LY_TP}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
		End Sub

		''' <summary>
		''' Creates an instance with no DTO and no units of work. The members below that read
		''' SourceUnitOfWork, TargetUnitOfWork or ObjectFromSourceDB need those values.
		''' </summary>
		Public Sub New()
		End Sub

#End Region

#Region "Inheritance methods"

#Region "Shallow copy functions"

		''' <summary>
		''' Copies only the scalar columns of the layout. RndvLyDetails and the other child
		''' collections are not set here, because TransferRelatedData writes those rows separately.
		''' </summary>
		Protected Overrides Function GetSourceObjectShallowCopy() As RndvLy
			Return New RndvLy() With {
				.LY = ObjectFromSourceDB.LY,
				.SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
				.LY_TP = ObjectFromSourceDB.LY_TP,
				.VERSION = ObjectFromSourceDB.VERSION,
				.EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
				.EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
				.LOG_HS = ObjectFromSourceDB.LOG_HS,
				.ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
				.ACTIVE = ObjectFromSourceDB.ACTIVE,
				.LC = ObjectFromSourceDB.LC,
				.LC_VERSION = ObjectFromSourceDB.LC_VERSION,
				.SS = ObjectFromSourceDB.SS,
				.TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
			}
		End Function

#End Region

#Region "History data handling"

		Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvLy)
			Get
				Return TargetUnitOfWork.LayoutRepository
			End Get
		End Property

		Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvLyHs)
			Get
				Return TargetUnitOfWork.LayoutHistoryRepository
			End Get
		End Property

		''' <summary>
		''' Stamps a supplied key onto the target layout. The overload below copies the key from a
		''' source entity instead.
		''' </summary>
		Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvLy, ByVal aID As Decimal)
			aTargetEntity.LY = aID
		End Sub

		Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvLy, ByVal aSourceEntity As RndvLy)
			aTargetEntity.LY = aSourceEntity.LY
		End Sub

		''' <summary>
		''' Ties the history row to the target layout by key and version.
		''' </summary>
		Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvLy, ByVal aTargetHistoryEntity As RndvLyHs)
			aTargetHistoryEntity.LY = aTargetEntity.LY
			aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
			' The history row stores the description of What.LayoutTransferred, not the enum value.
			aTargetHistoryEntity.WHAT = EnumExtensions.GetDescription(What.LayoutTransferred)
		End Sub

#End Region

#Region "Association methods"

		''' <summary>
		''' Each call parses the source columns again and appends the resulting attribute transfer
		''' objects to the inherited list before returning that list.
		''' </summary>
		Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
			GetAssociatedAttributes()
			AssociatedTransferObjects.AddRange(AssociatedAttributes)
			GetAssociationsInvoked = True
			Return AssociatedTransferObjects
		End Function

		''' <summary>
		''' Intentionally empty: attributes are handed back as associated transfer objects instead
		''' of being written here.
		''' </summary>
		Protected Overrides Sub TransferAssociations()
		End Sub

#End Region

		''' <summary>
		''' Each of these steps stamps its rows with NewTargetObjectToTransfer.LY, so the target
		''' layout and its key must already be set when this runs.
		''' </summary>
		Protected Overrides Sub TransferRelatedData()
			TransferLyDetails()
			TransferLyBomHeaderDetails()
			TransferLyPref()

		End Sub

		''' <summary>
		''' The source entity is not read. EventDetails always ends up as an empty array.
		''' </summary>
		Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvLy)
			Dim listOfEvents As New List(Of CustomKeyValuePair(Of String, Object))
			EventDetails = listOfEvents.ToArray()
		End Sub

		''' <summary>
		''' DirectCast throws InvalidCastException if the argument is not a LyTransferObject.
		''' </summary>
		Protected Overrides Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
			NewTargetObjectToTransfer = DirectCast(aTransferObject, LyTransferObject).NewTargetObjectToTransfer
		End Sub

		''' <summary>
		''' Layouts need no operational lifecycle check, so this override and the next do nothing.
		''' </summary>
		Protected Overrides Sub OperationalLifecycleExists()
		End Sub

		Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvLy)
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' GetSetOfAssociatedRndvAu has already removed duplicates, so each attribute yields one
		''' transfer object.
		''' </summary>
		Private Sub GetAssociatedAttributes()
			Dim associatedAttributesSet = GetSetOfAssociatedRndvAu()

			For Each attributeAssociated In associatedAttributesSet
				' Create attribute transfer object
				AssociatedAttributes _
					.Add(
						New AuTransferObject(attributeAssociated, SourceUnitOfWork, TargetUnitOfWork, SyncCommon,
											StatusModifierApi, LanguageEntityTransferer))
			Next
		End Sub

		''' <summary>
		''' Only COL_TP is examined. A column qualifies when it splits into exactly two parts, the
		''' first part equals the Attribute description, and the second part parses as a decimal.
		''' For example, a second part of "42" triggers a lookup of 42 with version -1. The comparer
		''' removes duplicates, so three columns that point at the same attribute add it once.
		''' </summary>
		Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
			Dim colList As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
			Dim layoutColumnList = ObjectFromSourceDB.RndvLyDetails

			For Each rndvLyDetail In layoutColumnList

				' CChar keeps only the first character of the description, so that single
				' character is the separator. Values with no separator, or with more than one,
				' give a count other than 2 and are skipped.
				Dim split = rndvLyDetail.COL_TP.Split(CChar(EnumExtensions.GetDescription(DisplayFormat.StringifiedEnum)))
				If split.Count = 2 Then
					Dim returnValue = -1D
					If split(0).Equals(EnumExtensions.GetDescription(LayoutColumnType.Attribute)) AndAlso Decimal.TryParse(split(1), returnValue) Then
						Dim attributeDefinition = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, returnValue, -1D)
						colList.Add(attributeDefinition)
					End If
				End If
			Next
			Return colList
		End Function

#Region "Get related entities"

		''' <summary>
		''' Rows are matched by VERSION and SEQ. A source row with no target match is inserted, and
		''' a matched row is updated only when it differs. Afterwards, target rows that have no
		''' source match are deleted.
		''' </summary>
		Private Sub TransferLyDetails()

			If ObjectFromSourceDB.RndvLyDetails IsNot Nothing AndAlso ObjectFromSourceDB.RndvLyDetails.Count > 0 Then
				For Each rndvLyDetail In ObjectFromSourceDB.RndvLyDetails
					' When ObjectFromTargetDB is Nothing, GetLyDetail returns Nothing, so every
					' source column is inserted.
					Dim rndvLyDetailFromTargetDB = GetLyDetail(ObjectFromTargetDB, rndvLyDetail.VERSION, rndvLyDetail.SEQ)
					If (rndvLyDetailFromTargetDB Is Nothing) Then
						Dim rndvLyDetailInsert = GetShallowCopyRndvLyDetails(rndvLyDetail)
						' References are remapped to target ids before Create, so the inserted row
						' never carries source ids. A failed lookup throws before anything is
						' created for this row.
						rndvLyDetailInsert.COL_ID = GetColumnWithUpdatedReferenceId(rndvLyDetailInsert.COL_ID)
						rndvLyDetailInsert.COL_TP = GetColumnWithUpdatedReferenceId(rndvLyDetailInsert.COL_TP)
						rndvLyDetailInsert.LY = NewTargetObjectToTransfer.LY

						TargetUnitOfWork.LayoutDetailsRepository.Create(rndvLyDetailInsert)

						TransferLanguageEntities(rndvLyDetail, rndvLyDetailInsert)
					Else
						' The row to update is fetched again from the target repository by layout
						' key, VERSION and SEQ, and the changes are applied to that instance.
						Dim rndvLyDetailsFromDestinationDB = (TargetUnitOfWork.LayoutDetailsRepository.Read().Where(Function(x) x.LY = ObjectFromTargetDB.LY AndAlso x.VERSION = rndvLyDetailFromTargetDB.VERSION AndAlso x.SEQ = rndvLyDetailFromTargetDB.SEQ)).FirstOrDefault()

						' CompareLyDetails remaps the source references first, so a column that
						' differs only in id numbering between the two databases counts as equal
						' and is not updated.
						If Not CompareLyDetails(rndvLyDetail, rndvLyDetailsFromDestinationDB) Then
							UpdateRndvLyDetails(rndvLyDetail, rndvLyDetailsFromDestinationDB)

							TargetUnitOfWork.LayoutDetailsRepository.Update(rndvLyDetailsFromDestinationDB)
						End If
					End If
				Next
			End If


			'Delete

			If ObjectFromTargetDB IsNot Nothing AndAlso ObjectFromTargetDB.RndvLyDetails IsNot Nothing AndAlso ObjectFromTargetDB.RndvLyDetails.Count > 0 Then
				' Counting down keeps the remaining indices valid if Delete also removes the row
				' from the RndvLyDetails collection. Rows inserted above have a source match, so
				' they are never deleted here.
				For index = ObjectFromTargetDB.RndvLyDetails.Count - 1 To 0 Step -1
					Dim rndvLyDetailColumn = ObjectFromTargetDB.RndvLyDetails.ElementAtOrDefault(index)

					Dim rndvLyDetail = GetLyDetail(ObjectFromSourceDB, rndvLyDetailColumn.VERSION, rndvLyDetailColumn.SEQ)
					If rndvLyDetail Is Nothing Then
						TargetUnitOfWork.LayoutDetailsRepository.Delete(rndvLyDetailColumn)
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Unlike the columns, BOM header rows are never matched against the target. Every source
		''' row is created again, and existing target rows are neither updated nor deleted.
		''' </summary>
		Private Sub TransferLyBomHeaderDetails()

			If ObjectFromSourceDB.RndvLyBomHeaderDetails IsNot Nothing AndAlso ObjectFromSourceDB.RndvLyBomHeaderDetails.Count > 0 Then
				For Each rndvLyBomHeaderDetails In ObjectFromSourceDB.RndvLyBomHeaderDetails
					Dim rndvLyBomHeaderDetailsInsert = GetShallowCopyRndvLyBomHeaderDetails(rndvLyBomHeaderDetails)
					rndvLyBomHeaderDetailsInsert.COL_ID = GetColumnWithUpdatedReferenceId(rndvLyBomHeaderDetailsInsert.COL_ID)
					rndvLyBomHeaderDetailsInsert.COL_TP = GetColumnWithUpdatedReferenceId(rndvLyBomHeaderDetailsInsert.COL_TP)
					' The copy still carries the source layout key, so it is replaced with the
					' target key before Create.
					rndvLyBomHeaderDetailsInsert.LY = NewTargetObjectToTransfer.LY

					TargetUnitOfWork.LayoutBomHeaderDetailsRepository.Create(rndvLyBomHeaderDetailsInsert)

					TransferLanguageEntities(rndvLyBomHeaderDetails, rndvLyBomHeaderDetailsInsert)
				Next
			End If

		End Sub

		''' <summary>
		''' Preferences are queried from the source repository by layout key and version rather than
		''' taken from a navigation collection. Each one is created in the target without checking
		''' for an existing row.
		''' </summary>
		Private Sub TransferLyPref()

			Dim lyPrefFromSourceDb = SourceUnitOfWork.LayoutPreferencesRepository.Read().Where(Function(x) x.LY = ObjectFromSourceDB.LY AndAlso x.VERSION = ObjectFromSourceDB.VERSION)

			If lyPrefFromSourceDb IsNot Nothing AndAlso lyPrefFromSourceDb.Any() Then
				For Each rndvLyPref In lyPrefFromSourceDb
					Dim rndvLyPrefInsert = GetShallowCopyRndvLyPref(rndvLyPref)
					rndvLyPrefInsert.LY = NewTargetObjectToTransfer.LY

					TargetUnitOfWork.LayoutPreferencesRepository.Create(rndvLyPrefInsert)
				Next
			End If

		End Sub

		''' <summary>
		''' Returns the first detail with the given VERSION and SEQ. It returns Nothing when the
		''' layout is Nothing, when its collection is Nothing or empty, or when no detail matches.
		''' </summary>
		Private Function GetLyDetail(ByVal aObjectFromDB As RndvLy, ByVal aVersion As Decimal, ByVal aSeq As Decimal) As Model.EF.RndvLyDetails
			If aObjectFromDB IsNot Nothing AndAlso aObjectFromDB.RndvLyDetails IsNot Nothing AndAlso aObjectFromDB.RndvLyDetails.Count > 0 Then
				Dim rndvLyDetailsList = aObjectFromDB.RndvLyDetails.Where(Function(x) x.VERSION = aVersion AndAlso x.SEQ = aSeq)
				If rndvLyDetailsList IsNot Nothing AndAlso rndvLyDetailsList.Count > 0 Then
					Return rndvLyDetailsList.First()
				End If
			End If

			Return Nothing
		End Function

#End Region

#Region "Get shallow copy"

		''' <summary>
		''' Also copies the source LY and the unmapped COL_ID and COL_TP, which the callers
		''' overwrite.
		''' </summary>
		Private Function GetShallowCopyRndvLyDetails(ByVal aRndvLyDetails As RndvLyDetails) As RndvLyDetails
			Return New RndvLyDetails With {
			.LY = aRndvLyDetails.LY,
			.VERSION = aRndvLyDetails.VERSION,
			.SEQ = aRndvLyDetails.SEQ,
			.COL_AGGREGATE = aRndvLyDetails.COL_AGGREGATE,
			.COL_ID = aRndvLyDetails.COL_ID,
			.COL_TP = aRndvLyDetails.COL_TP,
			.COL_LEN = aRndvLyDetails.COL_LEN,
			.DISP_TITLE = aRndvLyDetails.DISP_TITLE,
			.DISP_STYLE = aRndvLyDetails.DISP_STYLE,
			.DSP_TP = aRndvLyDetails.DSP_TP,
			.DISP_WIDTH = aRndvLyDetails.DISP_WIDTH,
			.DISP_FORMAT = aRndvLyDetails.DISP_FORMAT,
			.COL_ORDER = aRndvLyDetails.COL_ORDER,
			.COL_ASC = aRndvLyDetails.COL_ASC,
			.COL_ALIGNMENT_HEADER = aRndvLyDetails.COL_ALIGNMENT_HEADER,
			.COL_ALIGNMENT = aRndvLyDetails.COL_ALIGNMENT,
			.COL_HIDDEN = aRndvLyDetails.COL_HIDDEN,
			.COL_PROTECTED = aRndvLyDetails.COL_PROTECTED,
			.COL_FROZEN = aRndvLyDetails.COL_FROZEN,
			.COL_RESIZABLE = aRndvLyDetails.COL_RESIZABLE,
			.COL_FILTER = aRndvLyDetails.COL_FILTER
			}
		End Function

		''' <summary>
		''' Same field-by-field copy for BOM header columns, including their POS_X and POS_Y
		''' position.
		''' </summary>
		Private Function GetShallowCopyRndvLyBomHeaderDetails(ByVal aRndvLyBomHeaderDetails As RndvLyBomHeaderDetails) As RndvLyBomHeaderDetails
			Return New RndvLyBomHeaderDetails With {
			.LY = aRndvLyBomHeaderDetails.LY,
			.VERSION = aRndvLyBomHeaderDetails.VERSION,
			.SEQ = aRndvLyBomHeaderDetails.SEQ,
			.COL_ID = aRndvLyBomHeaderDetails.COL_ID,
			.COL_TP = aRndvLyBomHeaderDetails.COL_TP,
			.COL_LEN = aRndvLyBomHeaderDetails.COL_LEN,
			.DISP_TITLE = aRndvLyBomHeaderDetails.DISP_TITLE,
			.DISP_STYLE = aRndvLyBomHeaderDetails.DISP_STYLE,
			.DSP_TP = aRndvLyBomHeaderDetails.DSP_TP,
			.DISP_WIDTH = aRndvLyBomHeaderDetails.DISP_WIDTH,
			.DISP_FORMAT = aRndvLyBomHeaderDetails.DISP_FORMAT,
			.COL_ORDER = aRndvLyBomHeaderDetails.COL_ORDER,
			.COL_ASC = aRndvLyBomHeaderDetails.COL_ASC,
			.COL_ALIGNMENT_HEADER = aRndvLyBomHeaderDetails.COL_ALIGNMENT_HEADER,
			.COL_ALIGNMENT = aRndvLyBomHeaderDetails.COL_ALIGNMENT,
			.COL_HIDDEN = aRndvLyBomHeaderDetails.COL_HIDDEN,
			.COL_PROTECTED = aRndvLyBomHeaderDetails.COL_PROTECTED,
			.COL_FROZEN = aRndvLyBomHeaderDetails.COL_FROZEN,
			.COL_RESIZABLE = aRndvLyBomHeaderDetails.COL_RESIZABLE,
			.COL_FILTER = aRndvLyBomHeaderDetails.COL_FILTER,
			.COL_AGGREGATE = aRndvLyBomHeaderDetails.COL_AGGREGATE,
			.POS_X = aRndvLyBomHeaderDetails.POS_X,
			.POS_Y = aRndvLyBomHeaderDetails.POS_Y
			}
		End Function

		''' <summary>
		''' The source LY is copied as well, and TransferLyPref replaces it with the target key.
		''' </summary>
		Private Function GetShallowCopyRndvLyPref(ByVal aRndvLyPref As RndvLyPref) As RndvLyPref
			Return New RndvLyPref With {
			.LY = aRndvLyPref.LY,
			.VERSION = aRndvLyPref.VERSION,
			.PREF_NAME = aRndvLyPref.PREF_NAME,
			.SEQ = aRndvLyPref.SEQ,
			.PREF_VALUE = aRndvLyPref.PREF_VALUE
			}
		End Function

#End Region

		''' <summary>
		''' Writes exactly the fields that CompareLyDetails checks. LY, VERSION and SEQ are left
		''' alone because they identify the matched row.
		''' </summary>
		Private Sub UpdateRndvLyDetails(ByVal aRndvLyDetails As RndvLyDetails, ByRef aRndvLyDetailsToUpdate As RndvLyDetails)
			aRndvLyDetailsToUpdate.COL_ID = GetColumnWithUpdatedReferenceId(aRndvLyDetails.COL_ID)
			aRndvLyDetailsToUpdate.COL_TP = GetColumnWithUpdatedReferenceId(aRndvLyDetails.COL_TP)
			aRndvLyDetailsToUpdate.COL_LEN = aRndvLyDetails.COL_LEN
			aRndvLyDetailsToUpdate.DISP_TITLE = aRndvLyDetails.DISP_TITLE
			aRndvLyDetailsToUpdate.DISP_STYLE = aRndvLyDetails.DISP_STYLE
			aRndvLyDetailsToUpdate.DSP_TP = aRndvLyDetails.DSP_TP
			aRndvLyDetailsToUpdate.DISP_WIDTH = aRndvLyDetails.DISP_WIDTH
			aRndvLyDetailsToUpdate.DISP_FORMAT = aRndvLyDetails.DISP_FORMAT
			aRndvLyDetailsToUpdate.COL_ORDER = aRndvLyDetails.COL_ORDER
			aRndvLyDetailsToUpdate.COL_ASC = aRndvLyDetails.COL_ASC
			aRndvLyDetailsToUpdate.COL_ALIGNMENT_HEADER = aRndvLyDetails.COL_ALIGNMENT_HEADER
			aRndvLyDetailsToUpdate.COL_ALIGNMENT = aRndvLyDetails.COL_ALIGNMENT
			aRndvLyDetailsToUpdate.COL_HIDDEN = aRndvLyDetails.COL_HIDDEN
			aRndvLyDetailsToUpdate.COL_PROTECTED = aRndvLyDetails.COL_PROTECTED
			aRndvLyDetailsToUpdate.COL_FROZEN = aRndvLyDetails.COL_FROZEN
			aRndvLyDetailsToUpdate.COL_RESIZABLE = aRndvLyDetails.COL_RESIZABLE
			aRndvLyDetailsToUpdate.COL_FILTER = aRndvLyDetails.COL_FILTER
			aRndvLyDetailsToUpdate.COL_AGGREGATE = aRndvLyDetails.COL_AGGREGATE
		End Sub

		''' <summary>
		''' Null or empty values, values that do not split into exactly two parts, non-numeric ids
		''' and unknown prefixes are all returned unchanged. Example: if the first part equals the
		''' MeTp description and the id is 7, method definition 7 is read from the source. If the
		''' target holds a definition with the same short description and MT 12, the result is the
		''' same prefix, the separator and "12".
		''' </summary>
		Private Function GetColumnWithUpdatedReferenceId(ByVal aColumn As String) As String
			Dim returnColumn = aColumn

			If Not String.IsNullOrEmpty(aColumn) Then
				Dim splitColumnIdentifier = aColumn.Split(CChar(EnumExtensions.GetDescription(DisplayFormat.StringifiedEnum)))
				If splitColumnIdentifier.Count = 2 Then
					Dim referenceId As Decimal = -1
					If Decimal.TryParse(splitColumnIdentifier(1), referenceId) Then
						Dim newReferenceId As Decimal = -1
						' MeTp comes from LayoutColumnId, while the other two prefixes come from
						' LayoutColumnType. This one function therefore serves both COL_ID and
						' COL_TP.
						If splitColumnIdentifier(0).Equals(EnumExtensions.GetDescription(LayoutColumnId.MeTp)) Then
							newReferenceId = GetReferencedMethodDefinitionIdFromTarget(referenceId)
						ElseIf splitColumnIdentifier(0).Equals(EnumExtensions.GetDescription(LayoutColumnType.Attribute)) Then
							newReferenceId = GetReferencedAttributeDefinitionIdFromTarget(referenceId)
						ElseIf splitColumnIdentifier(0).Equals(EnumExtensions.GetDescription(LayoutColumnType.InfoField)) Then
							newReferenceId = GetReferencedInfoFieldDefinitionIdFromTarget(referenceId)
						End If

						' Each resolver either returns the target id or throws, so -1 remains here
						' only when the prefix was not recognised.
						If (newReferenceId > -1) Then
							returnColumn = String.Concat(splitColumnIdentifier(0), CChar(EnumExtensions.GetDescription(DisplayFormat.StringifiedEnum)), newReferenceId.ToString())
						End If
					End If
				End If
			End If
			Return returnColumn

		End Function

		''' <summary>
		''' Maps a source MT to the target MT of the first target definition with an equal
		''' SHORT_DESC. It logs and throws SynchronizationException if the id is missing in the
		''' source or the short description is missing in the target.
		''' </summary>
		Private Function GetReferencedMethodDefinitionIdFromTarget(ByVal aId As Decimal) As Decimal
			Dim returnValue As Decimal = -1

			Dim methodDefinitionWithGivenIdFromSourceDB = (SourceUnitOfWork.MethodDefinitionRepository.Read().Where(Function(x) x.MT = aId)).FirstOrDefault
			If methodDefinitionWithGivenIdFromSourceDB IsNot Nothing Then
				Dim methodDefinitionFromTargetDB = (TargetUnitOfWork.MethodDefinitionRepository.Read().Where(Function(x) x.SHORT_DESC.Equals(methodDefinitionWithGivenIdFromSourceDB.SHORT_DESC))).FirstOrDefault()
				If methodDefinitionFromTargetDB IsNot Nothing Then
					returnValue = methodDefinitionFromTargetDB.MT
				Else
					Logger.Instance.InfoFormat("Referenced method definition with short description ""{0}"" of ""{1}"" was not found in target database", methodDefinitionWithGivenIdFromSourceDB.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
					Throw New SynchronizationException("Referenced method definition with short description ""{0}"" of ""{1}"" was not found in target database", methodDefinitionWithGivenIdFromSourceDB.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
				End If
			Else
				Logger.Instance.InfoFormat("Referenced method definition with id ""{0}"" of ""{1}"" was not found in source database", aId, SourceSyncObjectDTO.GetIdentityInformation)
				Throw New SynchronizationException("Referenced method definition with id ""{0}"" of ""{1}"" was not found in source database", aId.ToString(), SourceSyncObjectDTO.GetIdentityInformation)
			End If

			Return returnValue
		End Function

		''' <summary>
		''' Works like the method definition lookup, except that the target is searched through
		''' ReadLocal first and through Read only when ReadLocal finds no match.
		''' </summary>
		Private Function GetReferencedAttributeDefinitionIdFromTarget(ByVal aId As Decimal) As Decimal
			Dim returnValue As Decimal = -1

			Dim attributeDefinitionWithGivenIdFromSourceDB = (SourceUnitOfWork.AttributeDefinitionRepository.Read().Where(Function(x) x.AU = aId)).FirstOrDefault
			If attributeDefinitionWithGivenIdFromSourceDB IsNot Nothing Then
				Dim attributeDefinitionFromTargetDB = (TargetUnitOfWork.AttributeDefinitionRepository.ReadLocal().Where(Function(x) x.SHORT_DESC.Equals(attributeDefinitionWithGivenIdFromSourceDB.SHORT_DESC))).FirstOrDefault()
				If attributeDefinitionFromTargetDB Is Nothing Then
					attributeDefinitionFromTargetDB = (TargetUnitOfWork.AttributeDefinitionRepository.Read().Where(Function(x) x.SHORT_DESC.Equals(attributeDefinitionWithGivenIdFromSourceDB.SHORT_DESC))).FirstOrDefault()
				End If
				If attributeDefinitionFromTargetDB IsNot Nothing Then
					returnValue = attributeDefinitionFromTargetDB.AU
				Else
					Logger.Instance.InfoFormat("Referenced attribute definition with short description ""{0}"" of ""{1}"" was not found in target database", attributeDefinitionWithGivenIdFromSourceDB.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
					Throw New SynchronizationException("Referenced attribute definition with short description ""{0}"" of ""{1}"" was not found in target database", attributeDefinitionWithGivenIdFromSourceDB.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
				End If
			Else
				Logger.Instance.InfoFormat("Referenced attribute definition with id ""{0}"" of ""{1}"" was not found in source database", aId, SourceSyncObjectDTO.GetIdentityInformation)
				Throw New SynchronizationException("Referenced attribute definition with id ""{0}"" of ""{1}"" was not found in source database", aId.ToString(), SourceSyncObjectDTO.GetIdentityInformation)
			End If

			Return returnValue
		End Function

		''' <summary>
		''' Same mapping for info fields: the source IE is matched to a target IE through
		''' SHORT_DESC, and it throws when either side is missing.
		''' </summary>
		Private Function GetReferencedInfoFieldDefinitionIdFromTarget(ByVal aId As Decimal) As Decimal
			Dim returnValue As Decimal = -1

			Dim infofieldDefinitionWithGivenIdFromSourceDB = (SourceUnitOfWork.InfoFieldDefinitionRepository.Read().Where(Function(x) x.IE = aId)).FirstOrDefault()
			If infofieldDefinitionWithGivenIdFromSourceDB IsNot Nothing Then
				Dim infoFieldDefinitionFromTargetDB = (TargetUnitOfWork.InfoFieldDefinitionRepository.Read().Where(Function(x) x.SHORT_DESC.Equals(infofieldDefinitionWithGivenIdFromSourceDB.SHORT_DESC))).FirstOrDefault()
				If infoFieldDefinitionFromTargetDB IsNot Nothing Then
					returnValue = infoFieldDefinitionFromTargetDB.IE
				Else
					Logger.Instance.InfoFormat("Referenced info field definition with short description ""{0}"" of ""{1}"" was not found in target database", infofieldDefinitionWithGivenIdFromSourceDB.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
					Throw New SynchronizationException("Referenced info field definition with short description ""{0}"" of ""{1}"" was not found in target database", infofieldDefinitionWithGivenIdFromSourceDB.SHORT_DESC, SourceSyncObjectDTO.GetIdentityInformation)
				End If
			Else
				Logger.Instance.InfoFormat("Referenced info field definition with id ""{0}"" of ""{1}"" was not found in source database", aId, SourceSyncObjectDTO.GetIdentityInformation)
				Throw New SynchronizationException("Referenced info field definition with id ""{0}"" of ""{1}"" was not found in source database", aId.ToString(), SourceSyncObjectDTO.GetIdentityInformation)
			End If

			Return returnValue
		End Function

		''' <summary>
		''' Returns True when every field that UpdateRndvLyDetails writes already matches, with the
		''' source COL_ID and COL_TP remapped first. Because of that remapping, this comparison can
		''' throw the same SynchronizationException as the lookups. DISP_STYLE is compared with
		''' Nullable.Equals and COL_AGGREGATE with Object.Equals, while the remaining fields use =.
		''' </summary>
		Private Function CompareLyDetails(ByVal aSourceLyDetails As RndvLyDetails, ByVal aDestinationLyDetails As RndvLyDetails) As Boolean
			Return GetColumnWithUpdatedReferenceId(aSourceLyDetails.COL_ID) = aDestinationLyDetails.COL_ID AndAlso
				GetColumnWithUpdatedReferenceId(aSourceLyDetails.COL_TP) = aDestinationLyDetails.COL_TP AndAlso
				aSourceLyDetails.COL_LEN = aDestinationLyDetails.COL_LEN AndAlso
				aSourceLyDetails.DISP_TITLE = aDestinationLyDetails.DISP_TITLE AndAlso Nullable.Equals(aSourceLyDetails.DISP_STYLE, aDestinationLyDetails.DISP_STYLE) AndAlso
				aSourceLyDetails.DSP_TP = aDestinationLyDetails.DSP_TP AndAlso aSourceLyDetails.DISP_WIDTH = aDestinationLyDetails.DISP_WIDTH AndAlso
				aSourceLyDetails.DISP_FORMAT = aDestinationLyDetails.DISP_FORMAT AndAlso aSourceLyDetails.COL_ORDER = aDestinationLyDetails.COL_ORDER AndAlso
				aSourceLyDetails.COL_ASC = aDestinationLyDetails.COL_ASC AndAlso aSourceLyDetails.COL_ALIGNMENT_HEADER = aDestinationLyDetails.COL_ALIGNMENT_HEADER AndAlso
				aSourceLyDetails.COL_ALIGNMENT = aDestinationLyDetails.COL_ALIGNMENT AndAlso aSourceLyDetails.COL_HIDDEN = aDestinationLyDetails.COL_HIDDEN AndAlso
				aSourceLyDetails.COL_PROTECTED = aDestinationLyDetails.COL_PROTECTED AndAlso aSourceLyDetails.COL_FROZEN = aDestinationLyDetails.COL_FROZEN AndAlso
				aSourceLyDetails.COL_RESIZABLE = aDestinationLyDetails.COL_RESIZABLE AndAlso aSourceLyDetails.COL_FILTER = aDestinationLyDetails.COL_FILTER AndAlso
				Object.Equals(aSourceLyDetails.COL_AGGREGATE, aDestinationLyDetails.COL_AGGREGATE)
		End Function

#End Region

	End Class
End Namespace
