' Builds, loads, updates and deletes info cards: groups of info fields attached to a parent such
' as a request, plate, sample or specification, each created from a versioned info profile. New
' cards start from profile stubs, go through InitInfoDetails, which resolves the profile version
' and checks the assignment frequency, then through InitInfoCard, which copies the profile
' settings, and are inserted into the parent's existing cards at a position from
' GetInfoCardPosition. Updates compare new and old card DTOs by index, run the card's formulas,
' validate each changed field, save the cards and gather all failures into one AggregateException.
' Subclasses supply the parent-specific info field object, spreadsheet loading, inherited
' attributes and card creation; helper business objects are created lazily and share the session.
Imports System.Globalization
Imports System.reflection
Imports KellermanSoftware.CompareNetObjects
Imports RnD.AntlrFormulaParser.Core.ParseTreeVisitor.CalculationVisitors
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.InfoFieldDefinition
Imports RnD.BusinessLayer.EF.InfoField
Imports RnD.BusinessLayer.EF.InfoFieldValidator
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.MultiColumn
Imports RnD.BusinessLayer.EF.Security
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.InfoCard
Imports RnD.Common.Interfaces
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security

Namespace Base

	Partial Public MustInherit Class InfoCardBase
		Inherits SavableBusinessObject(Of InitializerStub, InfoCardStub, InfoCardFullDTO)

		''' <summary>
		''' Backing fields for the lazily created helper objects below; each is built on first use
		''' with this object's session and reused afterwards.
		''' </summary>
		Private mInfoFieldValueList As InfoFieldDefinitionValueList
		Private mAssignmentFrequency As RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency
		Private mInfoField As RnD.BusinessLayer.EF.InfoField.InfoField
		Private mDocument As Documents.Document
		Private mInfoFieldDefinition As RnD.BusinessLayer.EF.InfoFieldDefinition.InfoFieldDefinition
		Private mInfoFieldLayouts As InfoFieldLayouts
		''' <summary>
		''' Chosen by the owner; GetInfoCardParentObject switches on it to decide which table the
		''' parent is read from.
		''' </summary>
		Private mParentType As HasInfoCardsAndAttributesImplementations
		Private mParentObject As IHasInfocardsAndAttributes

		''' <summary>
		''' The info cards are parented by different object types (requests, specifications).
		''' Since the class is not generic, we use this workaround
		''' </summary>
		''' <remarks></remarks>
		Public Property ParentType As HasInfoCardsAndAttributesImplementations
			Get
				Return mParentType
			End Get
			Set(value As HasInfoCardsAndAttributesImplementations)
				mParentType = value
			End Set
		End Property

		''' <summary>
		''' The parent object that holds this card, stored as given and not filled in by this class.
		''' </summary>
		Public Property ParentObject As IHasInfocardsAndAttributes
			Get
				Return mParentObject
			End Get
			Set(value As IHasInfocardsAndAttributes)
				mParentObject = value
			End Set
		End Property

		Protected Shared ReadOnly Log As LorriVio.Logger.ILog

		Shared Sub New()
			' One logger for every InfoCardBase subclass, created once when the type is first
			' used.
			Log = LorriVio.Logger.LogManager.GetLogger(GetType(InfoCardBase))

		End Sub

		Friend Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		Protected Overrides Sub CheckVersion(aStubToCheck As InfoCardStub)
			' Uses this class's version check as the base class's check: cards being inserted or
			' created must carry an info profile version.
			CheckInfoProfileVersion(aStubToCheck)
		End Sub

		Protected Overrides Sub ValidateValues(aStubToValidate As InfoCardStub)
			' Uses the card-state check, which rejects protected, hidden or manually-added flags
			' left unset.
			ValidateInfoCardValues(aStubToValidate)
		End Sub

		''' <summary>
		''' The info field business object of the parent type.
		''' </summary>
		Protected MustOverride ReadOnly Property InfoFields As InfoFieldBase

		''' <summary>
		''' Loads the spreadsheet of a spreadsheet info field from the parent type's table.
		''' </summary>
		Protected MustOverride Sub TrySetSpreadSheet(aInfoField As InfoFieldDTO)

		''' <summary>
		''' The attributes the card inherits, as they stand in the database.
		''' </summary>
		Protected MustOverride Function InitAndSaveInfoCardAttributes(aInfoCardStub As InfoCardStub) As IEnumerable(Of AttributeDTO)

		''' <summary>
		''' Removes the card from its parent.
		''' </summary>
		Protected Overridable Sub DeleteInfoCard(aInfoCardStub As InfoCardStub)
			' Default for parents whose cards cannot be removed; subclasses that allow deletion
			' override this.
			Throw New NotSupportedException(GetTranslatedException("FeatureNotSupported"))
		End Sub

		''' <summary>
		''' The info profiles that follow the card's profile in the parent's template, in order. None by default.
		''' </summary>
		Protected Overridable Function GetNextInfoProfiles(aInfoCardToAdd As InfoCardStub) As List(Of Decimal)
			' An empty list makes GetInfoCardPosition put an unmatched new card at the end of the
			' list.
			Return New List(Of Decimal)
		End Function

		''' <summary>
		''' The stubs of the cards to add for the given info profiles; problems go to aErrors.
		''' </summary>
		Protected Overridable Function CreateAndAddInfoCards(aInitializer As InitializerStub, aModifyFlag As ModifyFlag, aInfoProfiles As List(Of GenericDTOKeys), ByRef aErrors As List(Of String)) As IEnumerable(Of InfoCardStub)
			' Default for parents that cannot take new cards; CreateInfoCards calls this and so
			' fails with this exception unless a subclass overrides it.
			Throw New NotSupportedException(GetTranslatedException("FeatureNotSupported"))
		End Function

		''' <summary>
		''' The cards the initializer's parent (request, plate or sample) already holds, in node order, with mapped fields only.
		''' </summary>
		Public Overridable Function GetExistingInfoCards(aParams As InitializerStub) As IQueryable(Of InfoCardFullDTO)
			' A request ID takes precedence over a plate ID; only when neither has a value are
			' sample cards returned, using SampleId as given. The query stays deferred until
			' enumerated.
			If aParams.RequestId.HasValue Then
				Dim lRequestId = aParams.RequestId.Value
				Return Session.Context.RndvRqIc.Where(Function(lIc) lIc.RQ = lRequestId).OrderBy(Function(lIc) lIc.ICNODE).Select(CustomMapper.RndvRqIc_FullDTO)
			ElseIf aParams.PlateId.HasValue Then
				Dim lPlateId = aParams.PlateId.Value
				Return Session.Context.RndvPlIc.Where(Function(lIc) lIc.PL = lPlateId).OrderBy(Function(lIc) lIc.ICNODE).Select(CustomMapper.RndvPlIc_FullDTO)
			Else
				Dim lSampleId = aParams.SampleId
				Return Session.Context.RndvScIc.Where(Function(lIc) lIc.SC = lSampleId).OrderBy(Function(lIc) lIc.ICNODE).Select(CustomMapper.RndvScIc_FullDTO)
			End If
		End Function

		''' <summary>
		''' Checks that every info field of the cards that needs a comment has one.
		''' </summary>
		Public Overridable Sub CheckCommentRequired(aInfoCards As List(Of InfoCardFullDTO), aParentId As Decimal?)
			' Cards with no field list are skipped, and the fields of all other cards are
			' flattened into one list so the info field object checks them in a single call.
			Dim lInfoFields = aInfoCards.Where(Function(x) x.InfoFields IsNot Nothing).SelectMany(Function(x) x.InfoFields).ToList()
			InfoFields.CheckCommentRequired(lInfoFields, aParentId)
		End Sub

		Protected Overrides Sub InitAndSaveAttributes(aStubToSave As InfoCardStub, aResult As InfoCardFullDTO)
			'We don't save anything here. We just get a list of inherited attributes that already exist in the database.
			'These become part of the result.
			aResult.Attributes = InitAndSaveInfoCardAttributes(aStubToSave)
		End Sub

		Protected Overrides Sub CreateChildDetails(aStub As InfoCardStub, aResult As InfoCardFullDTO)
			' The info field object builds the field DTOs for the new card from the stub.
			Dim lInfoFields As IEnumerable(Of InfoFieldFullDTO) = InfoFields.CreateInfoCardDetails(aStub)
			Dim lNewlyCreatedInfoCardsList As New List(Of InfoCardFullDTO)
			lNewlyCreatedInfoCardsList.Add(aResult)
			aResult.InfoFields = lInfoFields
			'Fills the ValueList property
			For Each lNewlyCreatedInfoCard As InfoCardFullDTO In lNewlyCreatedInfoCardsList
				For Each lInfoFieldDTO As InfoFieldDTO In lNewlyCreatedInfoCard.InfoFields
					lInfoFieldDTO.ValueList = New ValueList(Of ValueListBaseDTO)
				Next
			Next
		End Sub

		Protected Overrides Function GetEventDetails(aStub As InfoCardStub) As String
			' Example: ParentId 12, NodeNumber 3 and profile version 1 give
			' "rq=12#icnode=3#ip_version=1".
			Return String.Format(CustomConstants.Culture, "rq={0}#icnode={1}#ip_version={2}", aStub.ParentId, aStub.NodeNumber, aStub.InfoProfileVersion)
		End Function

		''' <summary>
		''' Additional properties handling which are only needed on the UI for InfoCards. 
		''' This avoids causing additional SQL query calls raised in a batch. 
		''' Note: Not to be called while CreateABC DetailList is executed to avoid conflict or raising SQL connection error. (This causes the UI to break)
		''' </summary>
		''' <param name="lReturnData"></param>
		Friend Sub PopulateAdditionalProperties(ByRef lReturnData As List(Of InfoCardFullDTO))
			For Each infocard As InfoCardFullDTO In lReturnData
				' Materialises the field sequence once, so the later passes over it do not run the
				' query again.
				infocard.InfoFields = infocard.InfoFields.ToList()
				AttachImage(infocard)
				' Flags whether the card's profile took effect after the rendering change, judged
				' from its effective date.
				infocard.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(infocard.IpEffectiveDateTime)
				' A separate list of the same field objects, so changes made to each field reach
				' the card.
				Dim infoFieldsToBePopulated = infocard.InfoFields.ToList()
				PopulateAdditionalInfofieldProperties(infoFieldsToBePopulated)
			Next

		End Sub

		''' <summary>
		''' Set icons to infocard dtos
		''' </summary>
		''' <param name="aInfoCards">The info card dtos to set the icons to</param>
		Friend Sub PopulateInfoCardIcons(ByRef aInfoCards As List(Of InfoCardFullDTO))
			' Sets only the card image, without the per-field queries done by
			' PopulateAdditionalProperties.
			For Each lInfoCardFullDto In aInfoCards
				AttachImage(lInfoCardFullDto)
			Next
		End Sub

		Friend Sub PopulateAdditionalInfofieldProperties(ByRef infoFieldFullDtos As List(Of InfoFieldFullDTO))
			'Setup the additional information that can be important to show the user on the user interface
			Dim lInfoFieldTabIdx As Integer = 1
			' Fields are numbered in node-number order, not list order: node numbers 30, 10 and 20
			' get tab indexes 3, 1 and 2.
			For Each lInfoFieldDto As InfoFieldFullDTO In infoFieldFullDtos.OrderBy(Function(x) x.InfoFieldNodeNumber)
				' The comment-required flag is kept only under the GMP license; otherwise it is
				' forced to False so the UI never asks for a comment.
				lInfoFieldDto.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lInfoFieldDto.CommentRequired, NullableBool.False)
				AttachDocumentHeaders(lInfoFieldDto)

				lInfoFieldDto.TabIndexNumber = lInfoFieldTabIdx
				lInfoFieldTabIdx += 1

				' One query per field for the definition row with the field's exact ID and
				' version; if none exists the validation, format, lookup and alignment values are
				' left as they were.
				Dim lInfoFieldRecord = Session.Context.RndvIe.Where(Function(lRndvIe) _
				  lRndvIe.IE = lInfoFieldDto.ID AndAlso lRndvIe.VERSION = lInfoFieldDto.ObjectVersion).FirstOrDefault()
				If lInfoFieldRecord IsNot Nothing Then
					lInfoFieldDto.ValidationCF = lInfoFieldRecord.VALID_CF
					lInfoFieldDto.Format = lInfoFieldRecord.FORMAT
					lInfoFieldDto.LookUpPtr = lInfoFieldRecord.LOOK_UP_PTR_IE
					lInfoFieldDto.Align = lInfoFieldRecord.ALIGN

				End If

				' The subclass loads the spreadsheet for spreadsheet fields from its own parent
				' table.
				TrySetSpreadSheet(lInfoFieldDto)

			Next
		End Sub


		Friend Overridable Sub AttachDocumentHeaders(aInfoFieldDto As InfoFieldDTO)
			'Populate the Info field images
			If aInfoFieldDto.DisplayType = DisplayType.DocumentListView Then
				InfoFields.AttachDocuments(aInfoFieldDto, True)

				Dim lLayoutId = InfoFieldLayouts.GetLayoutId(aInfoFieldDto.ID.Value, aInfoFieldDto.ObjectVersion.Value)
				aInfoFieldDto.LayoutDetails = InfoFieldDefinition.GetLayoutDetailsForDocumentListViewInfoField(lLayoutId)
			Else
				aInfoFieldDto.DocumentHeaders = New List(Of DocumentHeaderDTO)
			End If
		End Sub


		''' Get the image for the info card stored as a document
		Friend Overridable Sub AttachImage(aInfoCardDto As InfoCardFullDTO)
			' ImageLink holds a document ID and version joined by '#': "15#2" loads document 15
			' version 2.
			If Not String.IsNullOrEmpty(aInfoCardDto.ImageLink) Then
				Dim lSeparators() As Char = {"#"c}
				Dim lImageLinkArray As String() = aInfoCardDto.ImageLink.Split(lSeparators)
				' A link with any other number of parts, such as "15" or "15#2#1", is ignored and
				' the card gets no image; parts that are not numbers make Convert.ToDecimal throw.
				If lImageLinkArray.Length = 2 Then
					Dim lDocId As Decimal = Convert.ToDecimal(lImageLinkArray(0), CultureInfo.InvariantCulture)
					Dim lDocVersion As Decimal = Convert.ToDecimal(lImageLinkArray(1), CultureInfo.InvariantCulture)
					Dim lImage = Document.GetFull(lDocId, lDocVersion)
					' Only a document whose tooltip starts with "image" is used as the card image;
					' any other document leaves Image as it was.
					If lImage IsNot Nothing AndAlso lImage.ToolTip.StartsWith("image") Then
						aInfoCardDto.Image = lImage
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Update an info card. Note that more than one property which have a picklist associated with it may have changed, but all property values
		''' are always returned
		''' 
		''' Depending on the ip_type used, infocard properties should be editable (if false) or not, they are rendered accordingly.
		''' </summary>
		''' <param name="aNewInfoCardDTOs"></param>
		''' <param name="aOldInfoCardDTOs"></param>
		''' <param name="aParentId"></param>
		''' <param name="aParent"></param>
		Public Sub UpdateInfoCards(aNewInfoCardDTOs As List(Of InfoCardFullDTO),
								   aOldInfoCardDTOs As List(Of InfoCardFullDTO),
								   aParentId As Decimal?,
								   aParent As IHasInfoCards)


			' Field errors are collected here instead of thrown, so one bad field does not stop
			' the other fields and cards from being processed.
			Dim lInfoFieldExceptions As New List(Of Exception)

			Dim lCount As Integer = aNewInfoCardDTOs.Count
			Dim lNewInfoCardStubs As New List(Of InfoCardStub)



			' New and old cards are paired by index, so aOldInfoCardDTOs must hold a matching card
			' at every position of aNewInfoCardDTOs.
			For lInfoCardIdx As Integer = 0 To lCount - 1

				Dim lNewInfoCardStub = New InfoCardStub
				Dim lNewInfoCardDTO = aNewInfoCardDTOs(lInfoCardIdx)
				Dim lOldInfoCardDTO As InfoCardFullDTO = aOldInfoCardDTOs(lInfoCardIdx)

				Dim lInfoFieldsCount As Integer = 0
				If lNewInfoCardDTO.InfoFields IsNot Nothing Then
					lInfoFieldsCount = lNewInfoCardDTO.InfoFields.Count
				End If

				' Cards with no differences from their old copy are skipped entirely: no
				' calculation, no validation and no save.
				Dim lInfoFieldDifferences As IEnumerable(Of Difference) = CompareObjectsUtils.GetObjectComparer(CType(Nothing, Integer?)).Compare(lNewInfoCardDTO, lOldInfoCardDTO).Differences
				If lInfoFieldDifferences.Any Then
					' Runs the formulas and updates the changed fields before the card itself is
					' compared again.
					EvaluateCalculationsAndUpdateInfoFields(aParentId, aParent, lInfoFieldExceptions,
																lNewInfoCardDTO, lOldInfoCardDTO, lInfoFieldsCount)
					' A second comparison, with the comparer for InfoCardFullDTO, decides whether
					' the card record itself needs saving; the field updates above happen either
					' way.
					If Not CompareObjectsUtils.GetObjectComparer(GetType(InfoCardFullDTO)).Compare(lNewInfoCardDTO, lOldInfoCardDTO).AreEqual Then
						'Map to stub
						CustomMapper.Map(lNewInfoCardDTO, lNewInfoCardStub)
						lNewInfoCardStub.ModifyFlag = ModifyFlag.Update
						lNewInfoCardStubs.Add(lNewInfoCardStub)
					End If
				End If
			Next

			' Saves all changed cards in one call, possibly with an empty list.
			Dim lResult = Save(lNewInfoCardStubs)

			' If any card failed to save, field errors and save errors are thrown together, field
			' errors first.
			If Not lResult.IsCompletelySaved Then

				'Get the exceptions raised when saving
				Dim lExceptions As New List(Of Exception)
				lExceptions.AddRange(lInfoFieldExceptions)
				lExceptions.AddRange(lResult.UnsavedItems.Select(Function(lUnsavedItem) lUnsavedItem.ErrorContainer.BusinessException).Cast(Of Exception)())
				Throw New AggregateException(lExceptions)
			End If

			' When every card saved, field errors alone are still raised so the caller learns
			' which values were rejected.
			If lInfoFieldExceptions.Any Then
				Throw New AggregateException(lInfoFieldExceptions)
			End If
		End Sub
		''' <summary>
		''' Updates the info fields. In case one info field is validated and has an error, the list of errors is updated.
		''' Note that if an invalid value was entered then the values will still be position
		''' </summary>
		''' <param name="aParentId"></param>
		''' <param name="aParent"></param>
		''' <param name="lInfoFieldExceptions"></param>
		''' <param name="lNewInfoCard"></param>
		''' <param name="lInfoFieldsCount"></param>
		''' <param name="lOldInfoCard"></param>
		''' <param name="aIgnoreInvalidatedValues">Just during the transition period so that the system can start with invalidated values</param>
		Public Sub EvaluateCalculationsAndUpdateInfoFields(aParentId As System.Nullable(Of Decimal),
														  aParent As IHasInfoCards,
														  lInfoFieldExceptions As List(Of Exception),
														  lNewInfoCard As InfoCardFullDTO,
														  lOldInfoCard As InfoCardFullDTO,
														  lInfoFieldsCount As Integer,
														  Optional aIgnoreInvalidatedValues As Boolean = False)

			'We only receive one info card, but we recalculate the values for the entire aParent
			EvaluateCalculations(lNewInfoCard, aParent)

			' Fields are paired by index with the old card, so the old card must have at least
			' lInfoFieldsCount fields; a position where either DTO is Nothing is skipped.
			For lInfoFieldIdx As Integer = 0 To lInfoFieldsCount - 1

				Dim lNewInfoFieldDTO As InfoFieldFullDTO = lNewInfoCard.InfoFields(lInfoFieldIdx)
				Dim lOldInfoFieldDTO As InfoFieldFullDTO = lOldInfoCard.InfoFields(lInfoFieldIdx)
				If lNewInfoFieldDTO IsNot Nothing Then
					' The parent ID is written to the new field even when its old counterpart is
					' missing and no update follows.
					lNewInfoFieldDTO.ParentId = aParentId
					If lOldInfoFieldDTO IsNot Nothing Then

						'Set the updated parentId to be used from this point on. This might be swapped with
						'version in the new OIV.
						lOldInfoFieldDTO.ParentId = aParentId

						Try
							'We first validate the new values
							ValidateInfoFieldValue(lNewInfoFieldDTO, aParent, aIgnoreInvalidatedValues)

							'Only then we save them
							InfoFields.Update(lNewInfoFieldDTO, lOldInfoFieldDTO)
						Catch lInfoFieldBusinessException As Exception
							' The failing field is recorded and the loop goes on with the next
							' field, so the other fields are still validated and saved.
							lInfoFieldExceptions.Add(lInfoFieldBusinessException)
						End Try
					End If
				End If

			Next
		End Sub

		Friend Sub ValidateInfoFieldValue(aNewInfoField As InfoFieldFullDTO, aParent As IHasInfoCards, Optional ByVal aIgnoreInvalidatedValues As Boolean = False)
			' Validation runs only when the field has a non-blank validation formula and the
			' validation has not been overruled.
			If Not String.IsNullOrEmpty(aNewInfoField.ValidationCF) AndAlso Not String.IsNullOrWhiteSpace(aNewInfoField.ValidationCF) AndAlso Not aNewInfoField.ValidationIsOverruled Then
				Dim lInfoFieldValidationResult = (New InfoFieldValidatorFactory()).GetValidator(InfoFieldBusinessObj, aNewInfoField, aParent).Validate()
				' With aIgnoreInvalidatedValues the validator still runs, but an invalid result is
				' not thrown.
				If Not aIgnoreInvalidatedValues AndAlso Not lInfoFieldValidationResult.IsValid() Then
					Throw New BusinessException(lInfoFieldValidationResult.GetErrorMessage(Me, aNewInfoField))
				End If
			End If
		End Sub

		Friend Sub EvaluateCalculations(lNewInfoCard As InfoCardFullDTO, lInfoCardParent As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards)
			' Calculated cells are the formulas to evaluate; the store maps every field's
			' evaluator ID to an object that supplies that field's value to formulas.
			Dim lCalculatedCells = New List(Of ICalculatedCell)
			Dim lVariableEvaluatorStore = New Dictionary(Of String, IVariableEvaluator)
			Dim lCellValueTypeGetter = New CellValueTypeGetter()

			For Each lInfoFieldDto As InfoFieldFullDTO In lNewInfoCard.InfoFields
				' Calculated, parameter-spec and BOM fields contribute cells to evaluate and also
				' act as variables; spreadsheet and all other fields act only as variables. Two
				' fields with the same evaluator ID make Dictionary.Add throw.
				Select Case lInfoFieldDto.DisplayType
					Case DisplayType.CalculatedField
						Dim calculatedInfoFieldEvaluator = New CalculatedInfoFieldEvaluator(lInfoFieldDto, ValueFormatter, lCellValueTypeGetter)
						lCalculatedCells.Add(calculatedInfoFieldEvaluator)
						lVariableEvaluatorStore.Add(calculatedInfoFieldEvaluator.Id, calculatedInfoFieldEvaluator)
					Case DisplayType.Info_Field_From_Parameter_Spec
						Dim parameterSpecInfoFieldEvaluator = New ParameterSpecInfoFieldEvaluator(lInfoFieldDto, ValueFormatter, lCellValueTypeGetter)
						lCalculatedCells.AddRange(parameterSpecInfoFieldEvaluator.GetCalculatedCells())
						lVariableEvaluatorStore.Add(parameterSpecInfoFieldEvaluator.Id, parameterSpecInfoFieldEvaluator)
					Case DisplayType.Info_Field_From_BOM
						Dim bomInfoFieldEvaluator = New BomInfoFieldEvaluator(lInfoFieldDto, lCellValueTypeGetter)
						lCalculatedCells.AddRange(bomInfoFieldEvaluator.GetCalculatedCells())
						lVariableEvaluatorStore.Add(bomInfoFieldEvaluator.Id, bomInfoFieldEvaluator)
					Case DisplayType.SpreadSheet
						Dim variableInfoFieldEvaluator = New InfoFieldSpreadSheetEvaluator(lInfoFieldDto)
						lVariableEvaluatorStore.Add(variableInfoFieldEvaluator.Id, variableInfoFieldEvaluator)
					Case Else
						Dim variableInfoFieldEvaluator = New VariableInfoFieldEvaluator(lInfoFieldDto, lCellValueTypeGetter)
						lVariableEvaluatorStore.Add(variableInfoFieldEvaluator.Id, variableInfoFieldEvaluator)
				End Select
			Next


			' Custom functions in formulas are resolved against the session, the parent and this
			' card.
			Dim customFunctionResolver = New InfoFieldCustomFunctionResolver(Session, lInfoCardParent, lNewInfoCard)
			Dim variableReplacer = New VariableReplacer(Nothing)
			Dim variableResolver = New VariableResolver(New VariableEvaluatorStore(lVariableEvaluatorStore))
			Dim expandedRangeEvaluator = New RangeExpander(variableResolver)
			' Cells are keyed by ID, so duplicate cell IDs make ToDictionary throw before anything
			' is evaluated.
			Dim sheet = New InfoCardSheet(lCalculatedCells.ToDictionary(Function(x) x.Id, Function(x) x), variableReplacer, variableResolver, expandedRangeEvaluator, customFunctionResolver)
			Dim sheetEvaluator = (New ConcreteFormulaEvaluatorFactory()).GetSheetEvaluator(sheet)
			' Evaluation writes its results back through the evaluators, whose constructors
			' received the field DTOs, before the caller validates and saves them.
			sheetEvaluator.Evaluate(sheet.GetCalculatedCells())
		End Sub

		Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO)
			Dim lInfoCardStub As New InfoCardStub
			' Maps the header DTO to a stub and hands it to the overridable deletion, which throws
			' unless a subclass supports it.
			CustomMapper.Map(aInfoCard, lInfoCardStub)
			DeleteInfoCard(lInfoCardStub)
		End Sub

		Protected Function InitInfoDetails(aInfoProfile As IEnumerable(Of KeyValuePair(Of InfoCardStub, IEntity)),
										   aFilterFrequency As Boolean,
										   aReferenceDate As DateTimeOffset,
										   aMainObjectType As ObjectType,
										   aMainObjectId As Decimal,
										   aModifyFlag As ModifyFlag) As IEnumerable(Of InfoCardStub)
			Dim lInfoCards As New List(Of InfoCardStub)

			' Each pair holds a profile stub and the entity carrying its assignment frequency; a
			' stub whose profile version cannot be used is logged and skipped, not thrown.
			For Each lInfoProfile As KeyValuePair(Of InfoCardStub, IEntity) In aInfoProfile
				Dim lInfoCardStub As InfoCardStub = lInfoProfile.Key
				Dim lFrequencyEntity As IEntity = lInfoProfile.Value
				Dim lHasFrequency As IHasAssignmentFrequency
				Dim lAutoDetectChanges As Boolean

				' A missing version is an error, unlike an inactive one, which only skips the
				' card.
				If Not lInfoCardStub.InfoProfileVersion.HasValue Then
					Throw New BusinessException(String.Format(GetTranslatedException("InfoProfileNoVersion"), lInfoCardStub.ShortDescription))
				End If

				' A negative version asks for the active version; it is looked up once per profile
				' ID and kept in the session cache, and 0 is cached when no active version exists.
				If lInfoCardStub.InfoProfileVersion < 0 Then
					lInfoCardStub.InfoProfileVersion = Session.Cache.InfoProfileVersionCache.GetOrAdd(lInfoCardStub.ID,
						Function()
							Dim lActiveProfileVersion As ObjectVersion = VersionValidator.TryGetActiveVersion(Of RndvIp)(lInfoCardStub.ID, lInfoCardStub.InfoProfileVersion.Value)
							If lActiveProfileVersion Is Nothing Then
								Return 0
							Else
								Return lActiveProfileVersion.Version
							End If
						End Function)
					' 0 means no active version was found: the card is not created and the
					' profile's short description is logged.
					If lInfoCardStub.InfoProfileVersion = 0 Then
						Dim lInfoProfileShortDesc As String = Session.Context.RndvIp.Where(Function(lIp) lIp.IP = lInfoCardStub.ID).Select(Function(lIp) lIp.SHORT_DESC).FirstOrDefault()
						Dim lObjectTypeName As String = aMainObjectType.ToString()
						lObjectTypeName = lObjectTypeName.Replace("InfoCard", "")
						Log.Error(String.Format("There is no active version for Info Profile {0}. Child Info Card cannot be created for {1} {2}.", lInfoProfileShortDesc, lObjectTypeName, lInfoCardStub.ParentShortDescription))
						Continue For
					End If
				Else
					' A given non-negative version must exist and be active, otherwise the card is
					' skipped and logged.
					Dim lActiveVersion As ObjectVersion = VersionValidator.TryGetActiveVersion(Of RndvIp)(lInfoCardStub.ID, lInfoCardStub.InfoProfileVersion.Value)
					If lActiveVersion Is Nothing OrElse Not lActiveVersion.IsActive Then
						Dim lInfoProfileShortDesc As String = Session.Context.RndvIp.Where(Function(lIp) lIp.IP = lInfoCardStub.ID).Select(Function(lIp) lIp.SHORT_DESC).FirstOrDefault()
						Dim lObjectTypeName As String = aMainObjectType.ToString()
						lObjectTypeName = lObjectTypeName.Replace("InfoCard", "")
						Log.Error(String.Format("Version {0} of Info Profile {1} is not active. Child Info Card cannot be created for {2} {3}.", lInfoCardStub.InfoProfileVersion, lInfoProfileShortDesc, lObjectTypeName, lInfoCardStub.ParentShortDescription))
						Continue For
					End If
				End If

				' After the checks above, a profile row with this exact ID and version must exist
				' or the whole call fails.
				If Session.Context.RndvIp.FindFast(Session.Context, New Object() {lInfoCardStub.ID, lInfoCardStub.InfoProfileVersion}) Is Nothing Then
					Throw New BusinessException(String.Format(GetTranslatedException("InfoProfileVersionIdNotFound"), lInfoCardStub.ShortDescription, lInfoCardStub.InfoProfileVersion))
				End If

				lHasFrequency = CType(lFrequencyEntity, IHasAssignmentFrequency)
				' The frequency rules decide, for the main object type and the reference date,
				' whether this card is assigned now; aFilterFrequency is passed through to that
				' decision.
				Dim lIsAssigned As Boolean = AssignmentFrequency.GetAssignmentResult(lHasFrequency, aMainObjectType, aReferenceDate, GetContextResolver(), aFilterFrequency)
				lAutoDetectChanges = Session.Context.Configuration.AutoDetectChangesEnabled
				' The audit text is set with automatic change detection off, and the previous
				' setting is restored right after.
				Session.Context.Configuration.AutoDetectChangesEnabled = False
				CType(lHasFrequency, IAuditable).WHAT = What.InfoCardCreated.GetDescription()
				Session.Context.Configuration.AutoDetectChangesEnabled = lAutoDetectChanges

				If lIsAssigned Then
					' Builds the card from the profile row; only cards whose frequency says they
					' are assigned get this far.
					Dim lNewInfoCard As InfoCardStub = InitInfoCard(lInfoCardStub)
					lNewInfoCard.OverridableParentView = CType(lFrequencyEntity, IHasLanguageEntity)
					If lNewInfoCard IsNot Nothing Then
						lNewInfoCard.ModifyFlag = aModifyFlag
						' Node number 0 marks the card as new; the sequence from the profile stub
						' keeps the caller's order.
						lNewInfoCard.NodeNumber = 0
						lNewInfoCard.Sequence = lInfoCardStub.Sequence
						' The short description is taken from the profile row of the card's
						' resolved version.
						Dim lInfoProfileRecord As RndvIp = Session.Context.RndvIp.FindFast(Session.Context, New Object() {lNewInfoCard.ID, lNewInfoCard.InfoProfileVersion})
						If lInfoProfileRecord Is Nothing Then
							Throw New BusinessException(String.Format(GetTranslatedException("InfoProfileVersionIdNotFound"), lNewInfoCard.ShortDescription, lNewInfoCard.InfoProfileVersion))
						End If
						lNewInfoCard.ShortDescription = lInfoProfileRecord.SHORT_DESC
						lInfoCards.Add(lNewInfoCard)
					End If
				End If
			Next

			Return lInfoCards
		End Function

		Friend Sub FillValueList(aInfoFields As IEnumerable(Of InfoFieldDTO))
			Dim lCurrentInfoField As RndvIe

			For Each lInfoField As InfoFieldDTO In aInfoFields
				' Looks up the definition row for the version from GetCorrectVersion, which may
				' differ from the field's own ObjectVersion.
				lCurrentInfoField = Session.Context.RndvIe.FindFast(Session.Context, New Object() {lInfoField.ID, InfoCardValueList.GetCorrectVersion(Of RndvIe)(lInfoField.ID.Value, lInfoField.ObjectVersion.Value)})
				If lCurrentInfoField Is Nothing Then
					' A missing definition is logged, and that field keeps its current value list
					' and SQL metadata.
					Log.Error(String.Format("Info field {0} with version {1}", lInfoField.ID, lInfoField.ObjectVersion))
				Else
					' Only combo box, radio button and multi combo box fields get real choices,
					' built from the definition, the lookup type and the parent object; every
					' other field gets an empty list.
					lInfoField.ValueList = If(lInfoField.DisplayType = DisplayType.ComboBox Or lInfoField.DisplayType = DisplayType.RadioButton Or lInfoField.DisplayType = DisplayType.MultiComboBox,
											  InfoCardValueList.FillValueList(lCurrentInfoField,
																			  InfoCardValueList.GetValueListType(lInfoField.LookUpPtr),
																			  GetInfoCardParentObject(Convert.ToDecimal(lInfoField.ParentId, CultureInfo.InvariantCulture), Convert.ToDecimal(lInfoField.ParentVersion, CultureInfo.InvariantCulture)),
																			  lCurrentInfoField.FORMAT, False, False),
											  New ValueList(Of ValueListBaseDTO))
					FillSqlMetadata(lInfoField, lCurrentInfoField)
				End If
			Next
		End Sub

		Friend Sub FillSqlMetadata(aInfoField As InfoFieldDTO, Optional aCurrentInfoField As RndvIe = Nothing)
			If aCurrentInfoField Is Nothing Then
				aCurrentInfoField = Session.Context.RndvIe.FindFast(Session.Context, New Object() {aInfoField.ID, InfoCardValueList.GetCorrectVersion(Of RndvIe)(aInfoField.ID.Value, aInfoField.ObjectVersion.Value)})
			End If

			' The SQL value is always cleared; SQL metadata is set only for SQL lookups and
			' otherwise left as it was.
			aInfoField.SqlValue = Nothing
			If aInfoField.LookUpPtr = LookUpPtrIE.Sql Then
				Dim lSqlStatement As String = InfoCardValueList.GetSqlStatement(aCurrentInfoField)
				' A blank statement leaves the metadata untouched; otherwise the columns come from
				' the statement's metadata.
				If Not String.IsNullOrWhiteSpace(lSqlStatement) Then
					Dim lMultiColumnValueList As New MultiColumnValueList(Session)
					aInfoField.SqlMetaData = lMultiColumnValueList.GetFilteredValueListMetadata(lSqlStatement).Columns
				End If
			End If
		End Sub

		Protected Function GetInfoCardPosition(aInfoCards As List(Of InfoCardStub), aInfoCardToAdd As InfoCardStub) As Integer
			' Example: in [A1, A1, B1], a new A with the same class and node number goes after the
			' last A, at index 2.
			Dim lLastMatchingInfoCard As InfoCardStub = aInfoCards.LastOrDefault(Function(x) x.ID = aInfoCardToAdd.ID AndAlso
																						   x.InfoCardClass = aInfoCardToAdd.InfoCardClass AndAlso
																						   x.NodeNumber = aInfoCardToAdd.NodeNumber)
			If lLastMatchingInfoCard IsNot Nothing Then
				Return aInfoCards.IndexOf(lLastMatchingInfoCard) + 1
			Else
				' With no matching card the new card goes before the first existing card, lowest
				' node number first, of the earliest profile listed as following it; if none of
				' those profiles is present it goes at the end.
				Dim lNextInfoProfiles As List(Of Decimal) = GetNextInfoProfiles(aInfoCardToAdd)
				For Each lNextInfoProfile As Decimal In lNextInfoProfiles
					Dim lNextInfoCard As InfoCardStub = aInfoCards.Where(Function(x) x.ID = lNextInfoProfile).OrderBy(Function(x) x.NodeNumber).FirstOrDefault()
					If lNextInfoCard IsNot Nothing Then
						Return aInfoCards.IndexOf(lNextInfoCard)
					End If
				Next
				Return aInfoCards.Count
			End If
		End Function

		Protected Overridable Function GetInfoCardParentObject(aParentId As Decimal, aParentVersion As Decimal) As IHasInfocardsAndAttributes
			' Only request and specification parents can be resolved; both are found by ID alone
			' and aParentVersion is not used. Other parent types give Nothing.
			Select Case mParentType
				Case HasInfoCardsAndAttributesImplementations.Request
					Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, New Object() {aParentId})
					Return CustomMapper.RndvRq_FullDtoCompiled.Invoke(lRequest)
				Case HasInfoCardsAndAttributesImplementations.Specification
					Dim lSpecification As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, New Object() {aParentId})
					Return CustomMapper.RndvSc_FullDtoCompiled.Invoke(lSpecification)
				Case Else
					Return Nothing
			End Select
		End Function

		Public Function CreateInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aParams As InitializerStub) As AssignInfoCardResponseDTO
			Dim lResponse As New AssignInfoCardResponseDTO
			lResponse.Errors = New List(Of String)
			Dim lExistingInfoCards As IQueryable(Of InfoCardFullDTO) = GetExistingInfoCards(aParams)
			Dim lInfoCardStubs As New List(Of InfoCardStub)
			Dim lNewInfoCards As IEnumerable(Of InfoCardStub)
			Dim lInfoCardStub As InfoCardStub

			' Existing cards become stubs first, so new cards can be placed among them.
			For Each lExistingInfoCard As InfoCardFullDTO In lExistingInfoCards
				lInfoCardStub = New InfoCardStub
				CustomMapper.Map(lExistingInfoCard, lInfoCardStub)
				lInfoCardStubs.Add(lInfoCardStub)
			Next

			' Problems that CreateAndAddInfoCards reports go into the response's error list and do
			' not stop the call.
			lNewInfoCards = CreateAndAddInfoCards(aParams, ModifyFlag.Insert, aInfoProfiles, lResponse.Errors)

			For Each lNewInfoCard As InfoCardStub In lNewInfoCards
				' Each new card's position is computed against the list that already includes
				' earlier new cards, so the order of lNewInfoCards affects where later ones land.
				lInfoCardStubs.Insert(GetInfoCardPosition(lInfoCardStubs, lNewInfoCard), lNewInfoCard)
			Next

			' Details are built for the whole list, existing and new cards alike, in their final
			' order.
			lResponse.AssignedItems = CreateDetails(lInfoCardStubs).ToList()
			Return lResponse
		End Function

		Protected Function GetInfoProfiles(aInfoProfiles As List(Of GenericDTOKeys)) As List(Of RndvIp)
			Dim lInfoProfiles As New List(Of RndvIp)

			For Each lInfoProfileKey As GenericDTOKeys In aInfoProfiles
				Dim lAllVersions As IQueryable(Of RndvIp)
				Dim lActiveVersion As RndvIp
				' For each requested profile the first active version is used; a profile with no
				' rows, or with no active row, fails the whole call.
				lAllVersions = Session.Context.RndvIp.Where(Function(x) x.IP = lInfoProfileKey.ID)
				lActiveVersion = lAllVersions.Where(Function(lIp) lIp.ACTIVE = NullableBool.True).FirstOrDefault()

				If Not lAllVersions.Any() Then
					Throw New BusinessException(GetTranslatedException("InfoProfileNull"))
				End If
				If lActiveVersion Is Nothing Then
					Throw New BusinessException(GetTranslatedException("InfoProfileActiveVersionNull"))
				End If

				lInfoProfiles.Add(lActiveVersion)
			Next

			Return lInfoProfiles
		End Function

		Protected Function GetInfoProfileStubs(aParentId As Decimal,
											   aParentVersion As Decimal?,
											   aParentShortDesc As String,
											   aContext As Decimal,
											   aRndvIpList As List(Of RndvIp)) As List(Of KeyValuePair(Of InfoCardStub, IEntity))
			Dim lInfoProfileStubs As New List(Of KeyValuePair(Of InfoCardStub, IEntity))
			Dim lSequence As Integer = 0

			For Each lRndvIp As RndvIp In aRndvIpList
				' Each stub is paired with an in-memory frequency of type Always with zeroed
				' counters, to be handed to the frequency check in InitInfoDetails.
				Dim lFrequency As New RndvFrIp
				lFrequency.FREQ_TP = FrequencyType.Always
				lFrequency.FREQ_UNIT = Nothing
				lFrequency.FREQ_VAL = 0
				lFrequency.LAST_CNT = 0
				lFrequency.LAST_VAL = Nothing

				Dim lInfoCardStub As New InfoCardStub
				lInfoCardStub.ParentShortDescription = aParentShortDesc
				lInfoCardStub.ParentId = aParentId
				If aParentVersion.HasValue Then
					lInfoCardStub.ParentVersion = aParentVersion.Value
				End If
				lInfoCardStub.ID = lRndvIp.IP
				lInfoCardStub.InfoProfileVersion = lRndvIp.VERSION
				lInfoCardStub.LastCount = 0
				lInfoCardStub.LastScheduled = Nothing
				lInfoCardStub.LastValue = ""
				' The card itself gets a manual frequency with empty counters and no parent
				' template.
				lInfoCardStub.FrequencyType = FrequencyType.Manual
				lInfoCardStub.FrequencyUnit = ""
				lInfoCardStub.FrequencyValue = 0
				lInfoCardStub.InvertFrequency = NullableBool.False
				' Sequence numbers 0, 1, 2 and so on follow the order of aRndvIpList.
				lInfoCardStub.Sequence = lSequence
				lInfoCardStub.ParentTemplate = 0
				lInfoCardStub.ParentTemplateVersion = 0
				lInfoCardStub.ImageLink = lRndvIp.IMG_LINK
				lInfoCardStub.ParentContext = aContext
				lInfoCardStub.IsProtected = lRndvIp.IS_PROTECTED

				lInfoProfileStubs.Add(New KeyValuePair(Of InfoCardStub, IEntity)(lInfoCardStub, lFrequency))
				lSequence += 1
			Next

			Return lInfoProfileStubs
		End Function

		Private Function InitInfoCard(aInfoCard As InfoCardStub) As InfoCardStub
			If Not aInfoCard.InfoProfileVersion.HasValue Then
				Throw New BusinessException(String.Format(GetTranslatedException("InfoProfileNoVersion"), aInfoCard.ShortDescription))
			End If

			Dim lInfoProfileVersion As Decimal = aInfoCard.InfoProfileVersion.Value
			' -1 asks for the profile's active version, cached per profile ID in the session; any
			' other value is used as given.
			If lInfoProfileVersion = -1 Then
				lInfoProfileVersion = Session.Cache.InfoProfileVersionCache.GetOrAdd(aInfoCard.ID,
					Function() VersionValidator.GetActiveVersion(Of RndvIp)(aInfoCard.ID, aInfoCard.InfoProfileVersion.Value))
			End If

			' SingleOrDefault throws if more than one profile row has this ID and version.
			Dim lInfoCard As InfoCardStub = Session.Context.RndvIp.Where(Function(lIp) lIp.IP = aInfoCard.ID And lIp.VERSION = lInfoProfileVersion).Select(Function(lIp) New InfoCardStub With {
				.ParentParentId = aInfoCard.ParentParentId,
				.ParentId = aInfoCard.ParentId,
				.ParentContext = aInfoCard.ParentContext,
				.ParentVersion = aInfoCard.ParentVersion,
				.ParentShortDescription = aInfoCard.ParentShortDescription,
				.ID = lIp.IP,
				.InfoProfileVersion = lInfoProfileVersion,
				.Description = lIp.DESCRIPTION,
				.WinSizeX = lIp.WINSIZE_X,
				.WinSizeY = lIp.WINSIZE_Y,
				.IsProtected = If(aInfoCard.IsProtected = ThreeState.NotSpecified, lIp.IS_PROTECTED, If(aInfoCard.IsProtected = ThreeState.NotSet, ThreeState.Yes, aInfoCard.IsProtected)),
				.IsHidden = If(aInfoCard.IsHidden = ThreeState.No, aInfoCard.IsHidden, lIp.HIDDEN),
				.InfoCardClass = lIp.IP_CLASS,
				.Lifecycle = lIp.SC_LC,
				.LifeCycleVersion = lIp.SC_LC_VERSION,
				.LogHistory = lIp.LOG_HS,
				.IsManuallyAdded = NullableBool.False,
				.ImageLink = aInfoCard.ImageLink,
				.NextInfoField = Nothing,
				.AllowModify = lIp.ALLOW_MODIFY,
				.DisplayTitle = lIp.DSP_TITLE,
				.FrequencyType = aInfoCard.FrequencyType,
				.ExecutionStartDate = aInfoCard.ExecutionStartDate,
				.ExecutionEndDate = aInfoCard.ExecutionEndDate,
				.StepStatus = aInfoCard.StepStatus
			}).SingleOrDefault()

			' The title is the caller's, else the profile's display title, else the profile
			' description.
			If aInfoCard.DisplayTitle IsNot Nothing Then
				lInfoCard.DisplayTitle = aInfoCard.DisplayTitle
			End If
			If lInfoCard.DisplayTitle Is Nothing Then
				lInfoCard.DisplayTitle = lInfoCard.Description
			End If

			If lInfoCard Is Nothing Then
				Return Nothing
			End If

			' A card with a lifecycle must name a lifecycle version, which is then replaced by the
			' lifecycle's active version.
			If lInfoCard.Lifecycle.HasValue Then
				If Not lInfoCard.LifeCycleVersion.HasValue Then
					Throw New BusinessException(GetTranslatedException("InfoProfileLifeCycleVersion"))
				End If
				lInfoCard.LifeCycleVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lInfoCard.Lifecycle.Value, -1)
			End If

			Return lInfoCard
		End Function

		Private Shared Sub ValidateInfoCardValues(aInfoCardStub As InfoCardStub)
			' NotSet and Undefined mean the state was never decided, so a card with them cannot be
			' saved.
			If aInfoCardStub.IsProtected = ThreeState.NotSet Then
				Throw New BusinessException(BusinessError.Protected)
			End If
			If aInfoCardStub.IsHidden = ThreeState.NotSet Then
				Throw New BusinessException(BusinessError.Hidden)
			End If
			If aInfoCardStub.IsManuallyAdded = NullableBool.Undefined Then
				Throw New BusinessException(BusinessError.ManuallyAdded)
			End If
		End Sub

		Private Shared Sub CheckInfoProfileVersion(aInfoCardStub As InfoCardStub)
			' Only insert and create flags need a profile version; updates and deletes pass
			' without one.
			If aInfoCardStub.ModifyFlag = ModifyFlag.Create OrElse
			   aInfoCardStub.ModifyFlag = ModifyFlag.InsertAndCreateAttributes OrElse
			   aInfoCardStub.ModifyFlag = ModifyFlag.InsertNodesAndCreateAttributes OrElse
			   aInfoCardStub.ModifyFlag = ModifyFlag.InsertWithNodes OrElse
			   aInfoCardStub.ModifyFlag = ModifyFlag.Insert Then
				If Not aInfoCardStub.InfoProfileVersion.HasValue Then
					Throw New BusinessException(String.Format(CustomConstants.Culture, "Version of the info profile with the Username ""{0}"" is not valid!", aInfoCardStub.ID))
				End If
			End If
		End Sub

		Private ReadOnly Property InfoCardValueList As InfoFieldDefinitionValueList
			Get
				If mInfoFieldValueList Is Nothing Then
					mInfoFieldValueList = New InfoFieldDefinitionValueList(Session)
				End If
				Return mInfoFieldValueList
			End Get
		End Property

		Private ReadOnly Property AssignmentFrequency As RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency
			Get
				If mAssignmentFrequency Is Nothing Then
					mAssignmentFrequency = New RnD.BusinessLayer.EF.AssignmentFrequency.AssignmentFrequency(Session)
				End If
				Return mAssignmentFrequency
			End Get
		End Property

		Private ReadOnly Property InfoFieldBusinessObj As RnD.BusinessLayer.EF.InfoField.InfoField
			Get
				If mInfoField Is Nothing Then
					mInfoField = New RnD.BusinessLayer.EF.InfoField.InfoField(Session)
				End If
				Return mInfoField
			End Get
		End Property

		Private ReadOnly Property Document As Documents.Document
			Get
				If mDocument Is Nothing Then
					mDocument = New Documents.Document(Session)
				End If
				Return mDocument
			End Get
		End Property

		Private ReadOnly Property InfoFieldDefinition As RnD.BusinessLayer.EF.InfoFieldDefinition.InfoFieldDefinition
			Get
				If mInfoFieldDefinition Is Nothing Then
					mInfoFieldDefinition = New RnD.BusinessLayer.EF.InfoFieldDefinition.InfoFieldDefinition(Session)
				End If
				Return mInfoFieldDefinition
			End Get
		End Property

		Private ReadOnly Property InfoFieldLayouts As InfoFieldLayouts
			Get
				If mInfoFieldLayouts Is Nothing Then
					mInfoFieldLayouts = New InfoFieldLayouts(Session)
				End If
				Return mInfoFieldLayouts
			End Get
		End Property

	End Class
End Namespace
