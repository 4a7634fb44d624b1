' Implements the frame business operations on the RndvFr entity set in Session.Context. These
' include reading headers and full frames, building default new frames, saving edits and creating
' new versions. Reads project rows into DTOs through the frame assembler, then add attributes,
' info profiles, access rights, translations and images through helper objects that are created
' lazily on the same Session. UpdateFrame compares the new DTO with the old one and inserts or
' updates the frame row through UpdateOrAddFrameRecord and InsertFrame. It then realigns child
' keys when the context changed, and UpdateRelatedProperties writes the relation changes last.
' CreateNewVersion reloads a frame with GetFull, takes the next version from
' GetNextPossibleVersion and inserts it together with all its relations; no method here calls
' SaveChanges.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Frame
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports KellermanSoftware.CompareNetObjects
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Layout

Namespace Frame
	Public Class Frame
		Inherits RnD.BusinessLayer.EF.Base.BusinessObject
		Implements IFrame

#Region " Constructors "

		''' <summary>
		''' The base class keeps the session; every helper property below is built from this same
		''' Session, so they all share one context.
		''' </summary>
		Public Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

#End Region

#Region " Private variables "
		''' <summary>
		''' mAssembler backs the public Assembler property and mFrameAssembler backs the private
		''' FrameAssembler property; each is a separate instance created on first use.
		''' </summary>
		Private mAssembler As ModelAssemblers.FrameAssembler = Nothing
        ''' <summary>
        ''' These helper fields stay Nothing until their matching private property first creates
        ''' them from Me.Session.
        ''' </summary>
        Private mDynamicQuery As RnD.BusinessLayer.EF.Common.DynamicQueryHelper
        Private mAttributes As FrameAttributes
        Private mFrameInfoProfiles As FrameInfoProfiles
        Private mFrameAccessRights As FrameAccessRights
		Private mFrameAssembler As ModelAssemblers.FrameAssembler
		Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
#End Region

#Region " Public properties "
		''' <summary>
		''' Creates the assembler on first access and returns that same instance on later calls.
		''' </summary>
		Public ReadOnly Property Assembler() As ModelAssemblers.FrameAssembler
			Get
				If mAssembler Is Nothing Then
					mAssembler = New ModelAssemblers.FrameAssembler()
				End If

				Return mAssembler
			End Get
		End Property
#End Region

#Region " Public methods "

        ''' <summary>
        ''' Matches id and version in any context, so SingleOrDefault throws if the pair exists in
        ''' more than one context; no row raises a BusinessException with the translated
        ''' "FrameHeader" text.
        ''' </summary>
        Public Function GetHeader(aId As Decimal,aVersion As Decimal) As FrameHeaderDTO Implements IFrame.GetHeader
            Dim lFrame As RndvFr = (From f In Session.Context.RndvFr
                    Where f.FR = aId AndAlso f.FR_VERSION = aVersion).SingleOrDefault()

            If lFrame Is Nothing Then
                Throw New BusinessException(GetTranslatedException("FrameHeader"))
            End If
            Return assembler.Map(lFrame)
        End Function

		''' <summary>
		''' A filtered, ordered and paged query in DynamicQueryHelper projects rows to
		''' FrameHeaderDTO and can include a total count. Two layout-dependent fields are then
		''' filled in per row, but only when the layout asks for them.
		''' </summary>
		Public Function GetHeaders(ByVal aTaskFilters As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aLayoutFields As List(Of String) = Nothing, Optional ByVal aIncludeCount As Boolean = False) As ODataWrapper(Of FrameHeaderDTO) Implements IFrame.GetHeaders
			Dim lResult As ODataWrapper(Of FrameHeaderDTO) = DynamicQueryHelper.GetHeaders(Of RndvFr, FrameHeaderDTO)(aTaskFilters,
                                                                                                                       ModelAssemblers.FrameAssembler.RndvFr_HeaderDto,
                                                                                                                       aOrderBy,
																													   aSkip,
																													   aTake,
																													   Nothing,
																													   aIncludeCount,
																													   Nothing,
																													   Nothing)

			' Both flags are worked out once, so the loop below does extra lookups only for the
			' columns the caller's layout actually shows.
			Dim lIsCreatorUserNameRequired As Boolean = LayoutHelpers.IsCreatorUserNameRequired(aLayoutFields)
			Dim lLoadSpecLC As Boolean = LayoutHelpers.ContainsProperty(aLayoutFields, "SpecificationLifeCycleDescription", LayoutColumnType.Response)

			'This is done to avoid the extra call to DB for each creator username
			Dim lUserNameLoader As UserNameLoader = New UserNameLoader(Session)

			For Each lItem As FrameHeaderDTO In lResult.value

				If lIsCreatorUserNameRequired Then
					lUserNameLoader.Load(lItem)
				End If

				' With a stored version, the exact lifecycle row is found with FindFast; without
				' one, the first active row with that id is used. Example: id 5 with version 2
				' loads LC 5 version 2, while id 5 with no version takes any active LC 5 row. If
				' nothing is found, the description keeps its mapped value.
				If lLoadSpecLC AndAlso lItem.SpecificationLifeCycleId.HasValue Then
					Dim lLifeCycle As RndvLc = Nothing
					If lItem.SpecificationLifeCycleVersion.HasValue Then
						lLifeCycle = Session.Context.RndvLc.FindFast(Session.Context, lItem.SpecificationLifeCycleId.Value, lItem.SpecificationLifeCycleVersion.Value)
					Else
						lLifeCycle = Session.Context.RndvLc.FirstOrDefault(Function(x) x.LC = lItem.SpecificationLifeCycleId.Value AndAlso x.ACTIVE = YesNo.Yes)
					End If
					If lLifeCycle IsNot Nothing Then
						lItem.SpecificationLifeCycleDescription = lLifeCycle.DESCRIPTION
					End If
				End If
			Next
			Return lResult
		End Function

        ''' <summary>
        ''' No filter is applied, so every frame in every version and context is returned; the
        ''' include path comes from an expression, so it follows the property name of RndvFrAu.
        ''' </summary>
        Public Function GetFrameHeader() As System.Collections.Generic.List(Of FrameFullDTO) Implements IFrame.GetFrameHeader
            Dim lSqlQuery = (From lUvfr In Session.Context.RndvFr.Include(String.Format("{0}", Utils.GetPropertyName(Of RndvFr, Global.System.Collections.Generic.ICollection(Of RndvFrAu))(Function(x) x.RndvFrAu)))
                             Select lUvfr)

            Return lSqlQuery.Select(ModelAssemblers.FrameAssembler.RndvFr_FullDto).ToList()
        End Function

		''' <summary>
		''' Matches FR_VALUE exactly, whatever the version, context or active flag. It returns
		''' Nothing when absent, and SingleOrDefault throws when the value matches more than one
		''' row.
		''' </summary>
		Public Function GetFrameInfo(ByVal aFrameValue As String) As FrameHeaderDTO Implements IFrame.GetFrameInfo
            Dim lSql As FrameHeaderDTO = (From lFr In Session.Context.RndvFr
                                         Where lFr.FR_VALUE = aFrameValue).Select(ModelAssemblers.FrameAssembler.RndvFr_HeaderDto).SingleOrDefault()

            Return lSql
        End Function

		''' <summary>
		''' Only active rows with this FR_VALUE are used. Each row's context is looked up in
		''' RndvContext, and the specification settings come from the first row.
		''' </summary>
		Public Function GetFrameContexts(ByVal aFrameValue As String) As FrameSelectionDTO Implements IFrame.GetFrameContexts
			Dim lFrameContext As New FrameSelectionDTO
			Dim lContexts As New List(Of ContextDTO)
			Dim lRndvContext As New List(Of RndvContext)

			Dim lResult As List(Of RndvFr) = (From lFr In Session.Context.RndvFr
											  Where lFr.FR_VALUE = aFrameValue And lFr.ACTIVE = YesNo.Yes).ToList

			If Not lResult.Any Then
				Throw New BusinessException(String.Format(GetTranslatedException("FrameNotFound"), aFrameValue))
			End If

			' If any matching row is in context 0, a made-up entry with a single-space description
			' is placed ahead of the looked-up contexts.
			If lResult.Any(Function(x) x.CONTEXT = 0) Then
				Dim lContext As New ContextDTO With {.Context = 0, .Description = " ", .Active = 1}
				lContexts.Add(lContext)
			End If

			' Runs one RndvContext query per frame row; lItem1 copies the loop variable so the
			' query's lambda captures a per-iteration value.
			For Each lItem In lResult
				Dim lItem1 = lItem
				lRndvContext.AddRange((From lContext In Session.Context.RndvContext
									   Where lContext.CONTEXT = lItem1.CONTEXT))
			Next

			' Only the first matching row supplies the specification type and SP_LC, so differing
			' values in other contexts are ignored.
			lFrameContext.SpecificationType = lResult.FirstOrDefault.RndvStype.STYPE
			lFrameContext.SpLifeCycle = lResult.FirstOrDefault.SP_LC

			' Each entity is converted one at a time with the compiled mapper, after the synthetic
			' context 0 entry.
			For Each lContext In lRndvContext.AsQueryable
				lContexts.Add(CustomMapper.RndvContext_DtoCompiled(lContext))
			Next


			lFrameContext.FrameContexts = lContexts.AsEnumerable()


			Return lFrameContext
		End Function

        ''' <summary>
        ''' Works like GetFrameHeader, but the entities are materialized first. This lets each
        ''' attribute link with AU_VERSION = -1 be pointed at the active RndvAu row before mapping.
        ''' </summary>
        Public Function GetFrameHeaderAttribute() As System.Collections.Generic.List(Of FrameFullDTO) Implements IFrame.GetFrameHeaderAttribute
            Dim lFrames As List(Of RndvFr) = (From lUvfr In Session.Context.RndvFr.Include(String.Format("{0}", Utils.GetPropertyName(Of RndvFr, Global.System.Collections.Generic.ICollection(Of RndvFrAu))(Function(x) x.RndvFrAu)))
                                             Select lUvfr).ToList()

            For Each lFrame As RndvFr In lFrames
                For Each lFrameAu As RndvFrAu In lFrame.RndvFrAu
                    If lFrameAu.AU_VERSION = -1 Then
                        Dim lAu As RndvAu

                        'Search in changeset table.
                        lAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lFrameAu.AU AndAlso x.ACTIVE = YesNo.Yes)

                        'If not found search in database
                        If lAu Is Nothing Then
                            ' Only reached when the local change set has no active row with this
                            ' AU; SingleOrDefault throws if more than one active row exists.
                            lAu = (From x In Session.Context.RndvAu
                                  Where x.AU = lFrameAu.AU AndAlso x.ACTIVE = YesNo.Yes).SingleOrDefault
                        End If

                        'Modify assignment for version -1.
                        lFrameAu.RndvAu = lAu
                    End If
                Next
            Next

            ' Uses the compiled mapper because the list is already in memory and the repointed
            ' RndvAu links must be part of the mapping.
            Return (From item In lFrames Select ModelAssemblers.FrameAssembler.RndvFr_FullDtoCompiled(item)).ToList()
        End Function

        ''' <summary>
        ''' The key match on id, version and context gives at most one row. Child collections are
        ''' then loaded by separate helper calls keyed by the DTO's own values. When no row matches,
        ''' Nothing is returned with no children loaded.
        ''' </summary>
        Public Function GetFull(aId As Decimal,aVersion As Decimal,aContext As Decimal) As FrameFullDTO Implements IFrame.GetFull
            Dim lFrame As FrameFullDTO = (From lFr In Session.Context.RndvFr
                                         Where lFr.FR = aId AndAlso lFr.FR_VERSION = aVersion AndAlso lFr.CONTEXT = aContext).Select(ModelAssemblers.FrameAssembler.RndvFr_FullDto).SingleOrDefault()
            If lFrame IsNot Nothing Then
                lFrame.Attributes = Attributes.GetHeaders(lFrame.ID, lFrame.Version, lFrame.FrameContext)
                lFrame.InfoProfiles = InfoProfiles.GetFullRelations(lFrame.ID, lFrame.Version, lFrame.FrameContext)
                lFrame.AccessRights = AccessRights.GetHeaders(lFrame.ID.Value, lFrame.Version, lFrame.FrameContext)
                lFrame.Translations = MultiLanguage.GetTranslations(lFrame)
                lFrame.LocalizableProperties = MultiLanguage.GetProperties(lFrame)

                ' The image is fetched through the frame's ImageLink on the same context.
                lFrame.Image = DocumentHelper.GetImageFastByLink(lFrame.ImageLink, Session.Context)
            End If

            Return lFrame
        End Function
        ''' <summary>
        ''' The order matters. The modify check or new-id assignment comes first, then the header
        ''' row is saved only if the DTOs differ, then child keys are realigned, and the relations
        ''' are updated last.
        ''' </summary>
        Public Sub UpdateFrame(ByVal aNewFrame As FrameFullDTO, ByVal aOldFrame As FrameFullDTO) Implements IFrame.UpdateFrame
            Dim lInsertFrame = False
            Dim ComparerResults As ComparisonResult
            ' The comparer is set up by the utility for FrameFullDTO, so its ignore rules decide
            ' which changes count as differences.
            Dim lObjectComparer As CompareLogic = RnD.BusinessLayer.EF.Utilities.CompareObjectsUtils.GetObjectComparer(GetType(RnD.BusinessLayer.Interfaces.Belmebex.Model.FrameFullDTO))

            'Reset frame logged header and frame logged header relation object counter.
            If aNewFrame.Version = 1 AndAlso aNewFrame.ID.Value = 0 Then
                ' Version 1 with ID 0 marks a brand-new frame. It gets a sequence id and reset
                ' info-profile counters, and lInsertFrame makes UpdateRelatedProperties ignore the
                ' old relation lists.
                aNewFrame.ID = SequenceGenerator.GetSequence(Of RndvFr)()
                ResetAFCounters(aNewFrame)
                lInsertFrame = True
            Else
                ' Only the ALLOW_MODIFY status and the AR access right of the stored old row are
                ' loaded; HasComputedAllowModify derives AllowModify from them.
                Dim lFrame = (From lFr In Session.Context.RndvFr
                            Where lFr.FR = aOldFrame.ID AndAlso lFr.FR_VERSION = aOldFrame.Version AndAlso
                            lFr.CONTEXT = aOldFrame.FrameContext
                            Select New HasComputedAllowModify With {.StatusAllowModify = lFr.ALLOW_MODIFY, .AccessRight = lFr.AR}).SingleOrDefault()

                ' Any value other than AllowModify.Yes blocks the edit; if the old row is missing,
                ' there is no check.
                If lFrame IsNot Nothing AndAlso lFrame.AllowModify <> AllowModify.Yes Then
                    Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                End If
            End If

                'Update only if data was changed
            ComparerResults = lObjectComparer.Compare(aNewFrame, aOldFrame)


            ' The comparison runs after a new id was assigned, so that id takes part in it;
            ' UpdateOrAddFrameRecord receives the differences to check for lifecycle changes.
            If ComparerResults.Differences.Any Then
                UpdateOrAddFrameRecord(aNewFrame, aOldFrame, ComparerResults)
            End If

			'Update only if context was changed.
            If aNewFrame.FrameContext <> aOldFrame.FrameContext AndAlso Not (Session.Context.RndvFr.Any(Function(x) x.FR = aNewFrame.ID.Value AndAlso x.FR_VERSION = aNewFrame.Version AndAlso x.CONTEXT = aNewFrame.FrameContext)) Then
                ' Runs before UpdateRelatedProperties, so the attribute and info-profile DTOs
                ' carry the new context and version when their relations are written.
                SetKeyProperties(aNewFrame)
            End If

            '' Update attributes and info profiles relations and text id's
            UpdateRelatedProperties(aNewFrame, aOldFrame, lInsertFrame)
        End Sub

        ''' <summary>
        ''' Builds an unsaved default frame DTO. The frame and specification defaults come from
        ''' RndvObjects, and the transition from state 1000002 in the default lifecycle gives the
        ''' starting state. That state's RndvSs row supplies the flags, and the active lifecycle row
        ''' supplies the version and name. Only a sequence id is taken; no entity is added to the
        ''' context.
        ''' </summary>
        Public Function CreateFrame() As FrameFullDTO Implements IFrame.CreateFrame
            Dim lNewFrameDto As New FrameFullDTO
            Dim lNewFrameRecord As New RndvFr

            ' All RndvObjects rows are loaded into memory before being filtered by object type.
            Dim lDefaultBaseObj = (From lDef In Session.Context.RndvObjects
                            Select lDef).ToList().Where(Function(item) item.OBJECT = ObjectType.Frame).FirstOrDefault()
            Dim lDefaultFlagLcObj = (From lDef In Session.Context.RndvObjects
                            Select lDef).ToList().Where(Function(item) item.OBJECT = ObjectType.Specification).FirstOrDefault()

            Dim lSpLifeCycleTr = (From lSs In Session.Context.RndvLcTr
                            Where lSs.LC = lDefaultBaseObj.DEF_LC AndAlso lSs.SS_FROM = 1000002
                            Select lSs).FirstOrDefault()

            Dim lDefaultFlagObj = (From lFlags In Session.Context.RndvSs
                                    Where lFlags.SS = lSpLifeCycleTr.SS_TO
                                    Select lFlags).FirstOrDefault()

            Dim lDefaultLifeCycleObj = (From lLifeCycle In Session.Context.RndvLc
                                    Where lLifeCycle.LC = lDefaultBaseObj.DEF_LC And lLifeCycle.ACTIVE = YesNo.Yes
                                    Select lLifeCycle).FirstOrDefault()


            'set default values from DefaultFLAGS and DefaultLFLC tables
            lNewFrameRecord.ACTIVE = lDefaultFlagObj.ACTIVE
            ' A new frame starts with Write access, and INHERIT_AU starts as Yes.
            lNewFrameRecord.AR = RnD.Common.Enums.AccessRight.Write
            lNewFrameRecord.ALLOW_MODIFY = lDefaultFlagObj.ALLOW_MODIFY
            lNewFrameRecord.LC = lDefaultBaseObj.DEF_LC
            lNewFrameRecord.LC_VERSION = lDefaultLifeCycleObj.VERSION
            lNewFrameRecord.LOG_HS = lDefaultBaseObj.LOG_HS
            lNewFrameRecord.SS = lSpLifeCycleTr.SS_TO 'state from DefaultLFLCTR table.
            lNewFrameRecord.INHERIT_AU = ThreeState.Yes
            ' SP_LC stays Nothing when there is no default row for specifications.
            lNewFrameRecord.SP_LC = If(lDefaultFlagLcObj Is Nothing, Nothing, lDefaultFlagLcObj.DEF_LC)

            ' Each call uses up a new sequence value, even if the DTO is never saved.
            lNewFrameRecord.FR = SequenceGenerator.GetSequence(Of RndvFr)()
            lNewFrameRecord.FR_VERSION = 1

            ' The DTO gets initial access rights for frames and empty attribute and translation
            ' lists rather than Nothing.
            lNewFrameDto = FrameAssembler.Map(lNewFrameRecord)
			Dim lAccessRightManager As New RnD.BusinessLayer.EF.AccessRight.AccessRightsManager(Session)
			lNewFrameDto.LifeCycleDescription = lDefaultLifeCycleObj.NAME
			lNewFrameDto.AccessRights = lAccessRightManager.GetInitialAccessRights(ObjectType.Frame)
            lNewFrameDto.Attributes = New List(Of RnD.BusinessLayer.Interfaces.Model.AttributeDTO)()
            lNewFrameDto.Translations = New List(Of TranslationDTO)()
            Return lNewFrameDto
        End Function

		''' <summary>
		''' Copies a stored frame into the next version in the same context. Example: versions 1 to
		''' 3 exist in context 7 and version 2 is copied. The copy becomes version 4, and all
		''' relations are inserted fresh because the old lists are empty. Because 4 - 2 = 2 is
		''' greater than 1, the RndvFrLang rows of version 2 are copied as well; copying version 3
		''' instead gives a difference of 1 and no copy.
		''' </summary>
		Public Function CreateNewVersion(ByVal aId As System.Nullable(Of Decimal), ByVal aVersion As System.Nullable(Of Decimal), ByVal aContext As Decimal) As FrameFullDTO Implements IFrame.CreateNewVersion
			Dim lNewFrame As FrameFullDTO = GetFull(aId, aVersion, aContext)
			Dim lOldFrameVersion As Decimal

			If lNewFrame Is Nothing Then
				Throw New System.Exception(GetTranslatedException("GetFrameFailed"))
			End If

            ' The source version is kept and passed to InsertFrame, which records it in the verf
            ' audit description.
            lOldFrameVersion = lNewFrame.Version
            'Get Last Possible Version from DataBase.
            lNewFrame.Version = GetNextPossibleVersion(aId, aContext)
            ' A next version below 2 is rejected with the translated GetMaxVersionFrameFailed
            ' message.
            If lNewFrame.Version < 2 Then
                Throw New System.Exception(GetTranslatedException("GetMaxVersionFrameFailed"))
            End If

            ' Insert new Frame, attributes and info profile record
            InsertFrame(lNewFrame, lOldFrameVersion)

            'used for bulk insert of attributes.
            'We need to do this query because InsertFrame do not create everytime a new RndvFr row.
            Dim lFrameAttr = Session.Context.RndvFr.FindFast(Session.Context, lNewFrame.ID, lNewFrame.Version, lNewFrame.FrameContext)
            ' Empty old lists make every attribute, info profile and access right of the source
            ' count as new for the new version.
            Attributes.Update(lNewFrame.Attributes.ToList(), New List(Of AttributeDTO), lFrameAttr)
            InfoProfiles.Update(lNewFrame.InfoProfiles.ToList(), New List(Of FrameInfoProfileFullDTO), lNewFrame.ID, lNewFrame.Version, lNewFrame.FrameContext, lNewFrame.FrameValue)
            AccessRights.Update(lNewFrame.AccessRights, New List(Of AccessRightDTO), lNewFrame.ID, lNewFrame.Version, lNewFrame.FrameContext)

            ' If aVersion is Nothing, the difference is Nothing; the comparison then counts as
            ' False and no translations are copied.
            Dim lVersionDiff As System.Nullable(Of Decimal) = lNewFrame.Version - aVersion

			If lVersionDiff > 1 Then
                AddTranslationsToStandardProperties(aId, aVersion, lNewFrame.Version)
            End If

            Return lNewFrame
        End Function

		''' <summary>
		''' Finds the row for this id and context with ALLOW_MODIFY = 2 and ACTIVE false. It returns
		''' Nothing when there is none, and SingleOrDefault throws when there are several; aId must
		''' have a value.
		''' </summary>
		Public Function GetEditableVersion(ByVal aId As System.Nullable(Of Decimal), ByVal aContext As Decimal) As FrameFullDTO Implements IFrame.GetEditableVersion
            Dim lFrame As RndvFr = (From x In Session.Context.RndvFr
                    Where x.FR = aId.Value AndAlso
                    x.CONTEXT = aContext AndAlso
                    x.ALLOW_MODIFY = 2 AndAlso
                    x.ACTIVE = NullableBool.False).SingleOrDefault()
            If lFrame IsNot Nothing Then
                Return FrameAssembler.Map(lFrame)
            Else
                Return Nothing
            End If
		End Function

#End Region

#Region " Private methods "
		''' <summary>
		''' Writes the frame's context and version into every attribute, into every info profile,
		''' and into each info profile's attributes. Info profiles and their attribute lists may be
		''' Nothing; the top-level attribute list is looped without a null check.
		''' </summary>
		Private Sub SetKeyProperties(ByRef aNewFrame As FrameFullDTO)
			Dim lContext As Decimal = aNewFrame.FrameContext
			Dim lVersion As Decimal = aNewFrame.Version

			For Each lItem As RnD.BusinessLayer.Interfaces.Model.AttributeDTO In aNewFrame.Attributes
				lItem.Context = lContext
				lItem.ParentVersion = lVersion
			Next

			If aNewFrame.InfoProfiles Is Nothing Then
				Return
			End If

			For Each lItem As RnD.BusinessLayer.Interfaces.Belmebex.Model.FrameInfoProfileFullDTO In aNewFrame.InfoProfiles
				lItem.FrameContext = lContext
				lItem.Version = lVersion

				If lItem.Attributes Is Nothing Then
					Continue For
				End If

				For Each lAttribute As RnD.BusinessLayer.Interfaces.Model.AttributeDTO In lItem.Attributes
					lAttribute.Context = lContext
					lAttribute.ParentVersion = lVersion
				Next
			Next
        End Sub

        ''' <summary>
        ''' If no row exists for the new id, version and context, the frame is inserted. The old
        ''' access rights are cleared, so UpdateRelatedProperties adds all current access rights as
        ''' new. Otherwise the existing entity is updated in place from the DTO.
        ''' </summary>
        Private Sub UpdateOrAddFrameRecord(ByVal aNewFrame As FrameFullDTO,
                                           ByVal aOldFrame As FrameFullDTO,
                                           ByVal aComparisonResult As ComparisonResult)
            Dim lFrame As RndvFr = Session.Context.RndvFr.FindFast(Session.Context, aNewFrame.ID, aNewFrame.Version, aNewFrame.FrameContext)
            If lFrame Is Nothing Then   'insert a new record into the database
                aOldFrame.AccessRights = New List(Of AccessRightDTO)
                ' With the same id and context, InsertFrame gets no old DTO and records the nwfr
                ' audit. Otherwise it gets the old DTO, and InsertFrame records hdup or nwvr.
                If aNewFrame.ID = aOldFrame.ID AndAlso (aNewFrame.FrameContext = aOldFrame.FrameContext) Then
                    InsertFrame(aNewFrame)
                Else
                    InsertFrame(aNewFrame, Nothing, aOldFrame)
                End If
            Else                    'update the frame record
                ' A changed specification lifecycle id also resets its version to the active
                ' version found by VersionValidator.
                If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals("SpecificationLifeCycleId")) Then
                    Dim lVersion = VersionValidator.GetActiveVersion(Of RndvLc)(aNewFrame.SpecificationLifeCycleId, -1)
                    aNewFrame.SpecificationLifeCycleVersion = lVersion
                End If

                FrameAssembler.MapDto(aNewFrame, lFrame)
                ' An Undefined inherit setting is stored as Yes, the same default InsertFrame
                ' uses.
                lFrame.INHERIT_AU = If(aNewFrame.InheritAttribute = ThreeState.Undefined, ThreeState.Yes, aNewFrame.InheritAttribute)

                ' The WHAT audit code is frmh for an edit in the same context and hdup when the
                ' context changed.
                If aNewFrame.FrameContext = aOldFrame.FrameContext Then
                    lFrame.WHAT = What.frmh.ToString
                Else
                    lFrame.WHAT = What.hdup.ToString
                End If
            End If
        End Sub

        ''' <summary>
        ''' Used an optimized method, because EF is very slow with alot of added childs.
        ''' </summary>
        Private Sub UpdateRelatedProperties(ByVal aNewFrame As FrameFullDTO, ByVal aOldFrame As FrameFullDTO, Optional ByVal aCreateNewObj As Boolean = False)
            ' Loads the frame entity, which may have just been added by InsertFrame, so attribute
            ' updates can be bound to it. Nothing lists become empty lists, and with aCreateNewObj
            ' the old lists are replaced by empty ones so every current relation is inserted.
            ' Translations are updated last.
            Dim lFrame As RndvFr = Session.Context.RndvFr.FindFast(Session.Context, aNewFrame.ID, aNewFrame.Version, aNewFrame.FrameContext)

            'update Attributes relations
            Attributes.Update(If(aNewFrame.Attributes IsNot Nothing, aNewFrame.Attributes.ToList(), New List(Of AttributeDTO)),
                               If(aOldFrame.Attributes IsNot Nothing AndAlso Not aCreateNewObj, aOldFrame.Attributes.ToList(), New List(Of AttributeDTO)),
                               lFrame)
            'update Info profiles relations
            InfoProfiles.Update(If(aNewFrame.InfoProfiles IsNot Nothing, aNewFrame.InfoProfiles.ToList(), New List(Of FrameInfoProfileFullDTO)),
                                If(aOldFrame.InfoProfiles IsNot Nothing AndAlso Not aCreateNewObj, aOldFrame.InfoProfiles.ToList(), New List(Of FrameInfoProfileFullDTO)),
                                aNewFrame.ID, aNewFrame.Version, aNewFrame.FrameContext, aNewFrame.FrameValue)
            'update Access rights relations
            AccessRights.Update(If(aNewFrame.AccessRights IsNot Nothing, aNewFrame.AccessRights, New List(Of AccessRightDTO)),
                                If(aOldFrame.AccessRights IsNot Nothing AndAlso Not aCreateNewObj, aOldFrame.AccessRights, New List(Of AccessRightDTO)),
                                aNewFrame.ID, aNewFrame.Version, aNewFrame.FrameContext)

            'update frame text id(s).
            MultiLanguage.UpdateTranslations(aNewFrame)

        End Sub


        ''' <summary>
        ''' Maps the DTO onto a new RndvFr and adds it to the context. The steps are: a uniqueness
        ''' check of the frame value, the version rule, state flags from a fixed RndvSs row,
        ''' lifecycle versions, an audit WHAT code, and creator fields.
        ''' </summary>
        Private Sub InsertFrame(ByVal aNewFrameDto As FrameFullDTO, Optional ByVal aBaseEntityVersion As System.Nullable(Of Decimal) = Nothing, Optional ByVal aOldFrameDto As FrameFullDTO = Nothing)
            Dim lNewFrameDto As FrameFullDTO = aNewFrameDto
            Dim lNewFrameRecord As New RndvFr()
            Dim lOldFrameRecord As New RndvFr()
            Dim lEntity As RndvFr

            FrameAssembler.MapDto(lNewFrameDto, lNewFrameRecord)

			' The check runs in a separate session created by the factory and disposed at End
			' Using. It compares lower-cased values only against other FR ids in the same context,
			' so versions of the same frame may share the value.
			Using lLocalSession = Factory.SessionFactoryLocator.Factory.Create(Session)
				'enforce unique frame value
				Dim lFrameRndvFr = (From lFr In lLocalSession.Context.RndvFr
										Where (lFr.FR_VALUE.ToLower = lNewFrameRecord.FR_VALUE.ToLower AndAlso lFr.FR <> lNewFrameRecord.FR AndAlso lFr.CONTEXT = lNewFrameRecord.CONTEXT)
												Select lFr)

				If lFrameRndvFr.Any Then
					Throw New BusinessException(GetTranslatedException("SameFrameValue"))
				End If
			End Using

            ' lEntity matches the full key, while lEntityTmp matches the same id and version in
            ' any context.
            lEntity = Session.Context.RndvFr.FindFast(Session.Context, lNewFrameDto.ID, lNewFrameDto.Version, lNewFrameDto.FrameContext)

            Dim lEntityTmp = (From fr In Session.Context.RndvFr
                         Where fr.FR = lNewFrameDto.ID.Value AndAlso fr.FR_VERSION = lNewFrameDto.Version).FirstOrDefault()

            'Enforce rule: In case of NEW version for NEW context frame will get version 1
            If Not aBaseEntityVersion.HasValue AndAlso
                (aOldFrameDto Is Nothing Or If(aOldFrameDto IsNot Nothing AndAlso lNewFrameDto.FrameContext <> aOldFrameDto.FrameContext, True, False)) AndAlso
                lEntity Is Nothing AndAlso (Not lEntityTmp Is Nothing) Then
                ' Example: frame 10 version 3 exists in context 1 and is saved into context 2,
                ' with no base version and no (10, 3, 2) row. The new row then becomes version 1.
                lNewFrameRecord.FR_VERSION = 1
                lNewFrameDto.Version = 1
            End If

            ' Single throws unless exactly one RndvSs row with this SS exists; its flags are used
            ' for the SS value set below.
            Dim lDefaultFlagObj = (From lFlags In Session.Context.RndvSs
                                    Where lFlags.SS = 1000003
                                    Select lFlags).Single()
			lNewFrameRecord.ALLOW_MODIFY = lDefaultFlagObj.ALLOW_MODIFY
			lNewFrameRecord.ACTIVE = lDefaultFlagObj.ACTIVE

			lNewFrameRecord.LOG_HS = YesNo.Yes


            ' The active versions are looked up from the DTO's LC and SP_LC before LC receives its
            ' default on the lines below.
            Dim lFrameLcVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewFrameRecord.LC, -1)
            Dim lFrameLcSpVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvLc)(lNewFrameRecord.SP_LC, -1)

            lNewFrameRecord.LC_VERSION = lFrameLcVersion
            lNewFrameRecord.SP_LC_VERSION = lFrameLcSpVersion

            lNewFrameRecord.LC = If(lNewFrameRecord.LC.HasValue, lNewFrameRecord.LC, 1000002D)
            lNewFrameRecord.LC_VERSION = If(lNewFrameRecord.LC_VERSION.HasValue, lNewFrameRecord.LC_VERSION, 1D)

            ' SS is set to the same fixed state whose ALLOW_MODIFY and ACTIVE flags were copied
            ' above.
            lNewFrameRecord.SS = 1000003D
            lNewFrameRecord.INHERIT_AU = If(Not lNewFrameDto.InheritAttribute = ThreeState.Undefined, lNewFrameDto.InheritAttribute, ThreeState.Yes)

            ' The audit branch works as follows. A base version gives a verf description carrying
            ' BaseEntityVersion, and no old DTO gives nwfr. An old DTO in another context gives
            ' hdup, and one in the same context gives nwvr; both of these also map the old DTO
            ' into a record for the audit description.
            If aBaseEntityVersion.HasValue Then
                'new version from db, will create relation
                Dim lDic As New Dictionary(Of String, Object)
                lDic.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription(), aBaseEntityVersion)
                lNewFrameRecord.SetAuditWhatDescription(What.verf.GetDescription(), Session, Nothing, lDic)

            ElseIf aOldFrameDto Is Nothing Then
                'brand new
                lNewFrameRecord.WHAT = What.nwfr.ToString()
            Else
                'brand new version from another or same context.
                If lNewFrameDto.FrameContext <> aOldFrameDto.FrameContext Then
                    lNewFrameRecord.WHAT = What.hdup.ToString
                    FrameAssembler.MapDto(aOldFrameDto, lOldFrameRecord)
                    lNewFrameRecord.SetAuditWhatDescription(lNewFrameRecord.WHAT, Session, lOldFrameRecord, Nothing)

                Else
                    lNewFrameRecord.WHAT = What.nwvr.ToString
                    FrameAssembler.MapDto(aOldFrameDto, lOldFrameRecord)
                    lNewFrameRecord.SetAuditWhatDescription(lNewFrameRecord.WHAT, Session, lOldFrameRecord, Nothing)
                End If
            End If

            ' The creator comes from the session user and the time from the client time zone, then
            ' the entity is added with AddFast.
            lNewFrameRecord.CREATED_BY = Session.User.UserId
            lNewFrameRecord.CREATED_ON = TimeZone.ClientTimeZoneNow()
            Session.Context.RndvFr.AddFast(Session.Context, lNewFrameRecord)
        End Sub

        ''' <summary>
        ''' Clears LastCount, LastScheduled and LastValue on every info profile, so a new frame's
        ''' info profiles start without carried-over values.
        ''' </summary>
        Private Sub ResetAFCounters(aFrame As FrameFullDTO)

            If aFrame.InfoProfiles IsNot Nothing Then
                For Each lIpro As FrameInfoProfileFullDTO In aFrame.InfoProfiles
                    lIpro.LastCount = 0
                    lIpro.LastScheduled = Nothing
                    lIpro.LastValue = Nothing
                Next
            End If
        End Sub

        ''' <summary>
        ''' Get the next possible version number for adding a new row in RNDVFR table.
        ''' </summary>
        Private Function GetNextPossibleVersion(ByVal aFrameId As Decimal, ByVal aFrameContext As Decimal) As Decimal
            ' Takes the highest FR_VERSION for this id and context and adds 1. Example: versions
            ' 1, 2 and 5 give 6.
            Dim lVersion = (From frame In Session.Context.RndvFr
                                Where frame.FR = aFrameId AndAlso frame.CONTEXT = aFrameContext
                                Select frame.FR_VERSION).Max + 1

            Return lVersion
        End Function

        ''' <summary>
        ''' Copies every RndvFrLang row of the parent version, in all contexts, to the current
        ''' version, keeping FR, language, context and description. The rows are only added to the
        ''' context.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(ByVal aParentID As System.Nullable(Of Decimal), ByVal aParentVersion As System.Nullable(Of Decimal), ByVal aCurrentVersion As System.Nullable(Of Decimal))
            Dim lSql = (From x In Session.Context.RndvFrLang
                        Where x.FR = aParentID.Value AndAlso x.FR_VERSION = aParentVersion.Value)

            For Each langRecord In lSql
                Dim newLangRecord As New RndvFrLang() With {
                    .FR = langRecord.FR,
                    .FR_VERSION = aCurrentVersion,
                    .LANG_ID = langRecord.LANG_ID,
                    .CONTEXT = langRecord.CONTEXT,
                    .DESCRIPTION = langRecord.DESCRIPTION}
				Session.Context.RndvFrLang.Add(newLangRecord)
            Next
		End Sub

#End Region

#Region " Private properties "

		''' <summary>
		''' Created on first use from the session; InsertFrame uses it for CREATED_ON.
		''' </summary>
		Private ReadOnly Property TimeZone() As RnD.BusinessLayer.EF.Timezone.TimeZone
			Get
				If mTimeZone Is Nothing Then
					mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Me.Session)
				End If
				Return mTimeZone
			End Get
		End Property
		''' <summary>
		''' Like the properties after it, creates its helper from Me.Session on first access and
		''' returns that instance afterwards.
		''' </summary>
		Private ReadOnly Property DynamicQueryHelper() As RnD.BusinessLayer.EF.Common.DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New RnD.BusinessLayer.EF.Common.DynamicQueryHelper(Me.Session)
                End If

                Return mDynamicQuery
            End Get
        End Property

        Private ReadOnly Property Attributes() As FrameAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New FrameAttributes(Me.Session)
                End If

                Return mAttributes
            End Get
        End Property

        Private ReadOnly Property InfoProfiles() As FrameInfoProfiles
            Get
                If mFrameInfoProfiles Is Nothing Then
                    mFrameInfoProfiles = New FrameInfoProfiles(Me.Session)
                End If

                Return mFrameInfoProfiles
            End Get
        End Property
        Private ReadOnly Property AccessRights() As FrameAccessRights
            Get
                If mFrameAccessRights Is Nothing Then
                    mFrameAccessRights = New FrameAccessRights(Me.Session)
                End If

                Return mFrameAccessRights
            End Get
        End Property

        ''' <summary>
        ''' This instance is separate from the one behind the public Assembler property; the private
        ''' methods use this one for Map and MapDto.
        ''' </summary>
        Private ReadOnly Property FrameAssembler() As ModelAssemblers.FrameAssembler
            Get
                If mFrameAssembler Is Nothing Then
                    mFrameAssembler = New ModelAssemblers.FrameAssembler
                End If

                Return mFrameAssembler
            End Get
        End Property
#End Region


    End Class
End Namespace
