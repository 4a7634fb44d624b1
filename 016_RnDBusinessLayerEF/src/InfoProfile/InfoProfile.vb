' Reads, lists, creates, versions and updates info profile records held in the RndvIp set of the
' session's Entity Framework context, passing them around as header or full DTOs. A full DTO is
' the header plus access rights, attributes, info field definitions and translations. Each of
' these is handled by a child object built on first use over the same Session, so its changes land
' in the same context as the header's. Writes go header first: InsertInfoProfile or
' UpdateInfoProfileRecord stages the RndvIp row, FindFast fetches it back, and only then are the
' child collections diffed against their old lists. Listing methods narrow rows by IP_CLASS
' through shared exclusion expressions picked by a numeric info field type, and return IQueryable
' results that OData options can filter and page further.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Web.Http.OData.Query
Imports KellermanSoftware
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common
Imports RnD.Model.EF.ExtensionMethods

Namespace InfoProfile
    Partial Public Class InfoProfile
        Inherits BusinessObject
        Implements IInfoProfile

#Region "Constructors"
        ''' <summary>
        ''' The session passed here is handed to the base class, and every query and child object in
        ''' this class goes through its Session.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "Public methods"
        ''' <summary>
        ''' Returns Nothing when no header row matches the id and version pair. Otherwise the header
        ''' fields are copied into a full DTO, and each child collection is queried with the same id
        ''' and version. Translations and localizable properties are read from that DTO only after
        ''' its header fields and children are set.
        ''' </summary>
        Friend Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As InfoProfileFullDTO Implements IInfoProfile.GetFull
            Dim infoProfileDTO As InfoProfileHeaderDTO = GetHeaders(aInfoProfileId, aInfoProfileVersion)
            If infoProfileDTO Is Nothing Then Return Nothing
            Dim infoProfile As New InfoProfileFullDTO
            CustomMapper.Map(infoProfileDTO, infoProfile)

            If infoProfileDTO IsNot Nothing Then
                infoProfile.AccessRights = AccessRights.GetHeaders(aInfoProfileId, aInfoProfileVersion)
                infoProfile.Attributes = Attributes.GetHeaders(aInfoProfileId, aInfoProfileVersion)
                infoProfile.InfoFieldDefinitions = InfoFields.GetFullRelations(aInfoProfileId, aInfoProfileVersion)
                infoProfile.Translations = MultiLanguage.GetTranslations(infoProfile)
                infoProfile.LocalizableProperties = MultiLanguage.GetProperties(infoProfile)
            End If
            ' The flag comes from the header's EffectiveFrom value through
            ' IsObjectCreatedAfterFixRendering.
            infoProfile.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(infoProfileDTO.EffectiveFrom)
            Return infoProfile
        End Function

        ''' <summary>
        ''' The IP and VERSION filter and the RndvIp_Dto projection both form part of the query sent
        ''' to the database. FirstOrDefault yields Nothing when no row matches.
        ''' </summary>
        Friend Function GetHeaders(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As InfoProfileHeaderDTO Implements IInfoProfile.GetHeaders
            Return Session.Context.RndvIp.Where(
                    Function(lUvip As Global.RnD.Model.EF.RndvIp) lUvip.IP = aInfoProfileId AndAlso lUvip.VERSION = aInfoProfileVersion).Select(CustomMapper.RndvIp_Dto).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Both arguments must hold values, because .Value on an empty Decimal? throws. The source
        ''' version is loaded in full and its effective dates are cleared. It gets the next free
        ''' version number, the header is staged, and then each child set is copied by passing the
        ''' source lists as "new" against empty "old" lists, so every child counts as added to the
        ''' new version.
        ''' </summary>
        Friend Function CreateNewVersion(aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?) As InfoProfileFullDTO _
            Implements IInfoProfile.CreateNewVersion
            Dim newInfoProfile As InfoProfileFullDTO = GetFull(aInfoProfileId.Value, aInfoProfileVersion.Value)

            If newInfoProfile Is Nothing Then
                Throw New Exception(String.Format(GetTranslatedException("GetInfoProfileFailed")))
            End If

            newInfoProfile.EffectiveFrom = Nothing
            newInfoProfile.EffectiveTill = Nothing

            ' The source version is kept before ObjectVersion is overwritten. InsertInfoProfile
            ' receives it as aBaseEntityVersion and records it in the audit description.
            Dim oldIpVersion As Decimal? = newInfoProfile.ObjectVersion

            newInfoProfile.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RnD.Model.EF.RndvIp)(aInfoProfileId.Value)

            ' Any next version below 2 is rejected with the translated GetMaxVersionInfoProfile
            ' message.
            If newInfoProfile.ObjectVersion < 2 Then
                Throw New Exception(String.Format(GetTranslatedException("GetMaxVersionInfoProfile")))
            End If

            InsertInfoProfile(newInfoProfile, oldIpVersion)

            ' This fetches back the header InsertInfoProfile just staged, using the profile ID and
            ' the new version. Attributes.Update takes this entity, while the other two child
            ' updates take only ID and version.
            Dim lRndvIp As Global.RnD.Model.EF.RndvIp = Session.Context.RndvIp.FindFast(Session.Context, newInfoProfile.ID, newInfoProfile.ObjectVersion)

            Attributes.Update(newInfoProfile.Attributes.ToList, New List(Of AttributeDTO), lRndvIp)
            AccessRights.Update(newInfoProfile.AccessRights, New List(Of AccessRightDTO), newInfoProfile.ID,
                                newInfoProfile.ObjectVersion)
            InfoFields.Update(newInfoProfile.InfoFieldDefinitions.ToList(),
                              New List(Of InfoProfileInfoFieldDefinitionFullDTO), newInfoProfile.ID,
                              newInfoProfile.ObjectVersion)

            'Track missing translations
            If newInfoProfile.ObjectVersion - aInfoProfileVersion > 1 Then
                ' Language rows are copied only when version numbers were skipped. Copying version
                ' 2 when GetNextPossibleVersion returns 4 gives 4 - 2 = 2, so version 2's rows are
                ' added under version 4. Copying version 3 into 4 gives 1, and nothing is copied
                ' here.
                AddTranslationsToStandardProperties(aInfoProfileId, aInfoProfileVersion, newInfoProfile.ObjectVersion)
            End If

            Return newInfoProfile
        End Function

        ''' <summary>
        ''' aId must have a value. The lookup expects at most one inactive version with ALLOW_MODIFY
        ''' = 2 per profile, since SingleOrDefault throws when several match. Only header fields are
        ''' mapped; child collections stay unfilled, and Nothing is returned when no such version
        ''' exists.
        ''' </summary>
        Friend Function GetEditableVersion(aId As Decimal?) As InfoProfileFullDTO Implements IInfoProfile.GetEditableVersion
            Dim foundObject = Session.Context.RndvIp.SingleOrDefault(Function(x) x.IP = aId.Value AndAlso x.ALLOW_MODIFY = 2 AndAlso x.ACTIVE = NullableBool.False)
            If foundObject IsNot Nothing Then
                Dim result As New InfoProfileFullDTO
                CustomMapper.Map(foundObject, result)
                Return result
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' The class exclusion for aInfoFieldType and the DTO projection are composed into one
        ''' query. OData options then add their filter, ordering and paging on top, still as an
        ''' IQueryable. When aOqo is Nothing, the projected query is returned without those steps.
        ''' </summary>
        Friend Function GetAllHeaders(
                aOqo As ODataQueryOptions(Of InfoProfileFullDTO),
                aInfoFieldType As Decimal) As IQueryable(Of InfoProfileFullDTO) Implements IInfoProfile.GetAllHeaders
            Dim query As IQueryable(Of InfoProfileFullDTO) =
                    ExcludeInfoProfilesFromQuery(Session.Context.RndvIp,
                                                 aInfoFieldType).Select(CustomMapper.RndvIp_FullDto)

            If aOqo Is Nothing Then Return query

            Return CType(aOqo.ApplyTo(query), IQueryable(Of InfoProfileFullDTO)).AsNoTracking.AsQueryable
        End Function

        ''' <summary>
        ''' Keeps only active profiles that have no info field shown as a parameter profile grid,
        ''' bill of material, component list or spreadsheet. For example, a profile with a single
        ''' BillOfMaterial field is left out.
        ''' </summary>
        Friend Function GetEtIpHeaders(aOqo As ODataQueryOptions(Of InfoProfileFullDTO)) As IQueryable(Of InfoProfileFullDTO) Implements IInfoProfile.GetEtIpHeaders
            Dim qr As IQueryable(Of InfoProfileFullDTO) =
                Session.Context.RndvIp.Where(Function(ip) _
                    Not CType(ip.RndvIpIe, IEnumerable(Of RnD.Model.EF.RndvIpIe)) _
                        .Any(Function(x) x.DSP_TP = DisplayType.ParameterProfileGrid OrElse x.DSP_TP = DisplayType.BillOfMaterial OrElse x.DSP_TP = DisplayType.ComponentList OrElse x.DSP_TP = DisplayType.SpreadSheet) AndAlso
                          ip.ACTIVE = NullableBool.True).Select(CustomMapper.RndvIp_FullDto)

            If aOqo Is Nothing Then Return qr
            Return CType(aOqo.ApplyTo(qr), IQueryable(Of InfoProfileFullDTO)).AsNoTracking.AsQueryable
        End Function

        ''' <summary>
        ''' Delegates to DynamicQueryHelper with the task filters, the order string, and skip and
        ''' take. It also passes the class exclusion for aInfoFieldType, which is Nothing for codes
        ''' outside 0 to 3 and so applies no class filter. The count is included only when
        ''' aIncludeCount is True.
        ''' </summary>
        Public Function GetHeaders(
            aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer,
            aInfoFieldType As Decimal,
            Optional aIncludeCount As Boolean = False) _
            As ODataWrapper(Of InfoProfileHeaderDTO) Implements IInfoProfile.GetHeaders
            Return DynamicQueryHelper.GetHeaders(Of RnD.Model.EF.RndvIp, InfoProfileHeaderDTO)(aTaskFilters,
                                                                                           CustomMapper.RndvIp_Dto,
                                                                                           aOrderBy, aSkip, aTake,
                                                                                           GetExclusionExpressionForInfoProfile(
                                                                                               aInfoFieldType),
                                                                                           aIncludeCount, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Unlike GetAllHeaders, this loads every matching profile with its attribute links into
        ''' memory before mapping. Links stored with AU_VERSION = -1 are bound to whichever version
        ''' of the attribute is active. The result is a list wrapped with AsQueryable, so any
        ''' further query operators run in memory rather than in the database.
        ''' </summary>
        Friend Function GetAllHeadersAttributes(aInfoFieldType As Decimal) As IQueryable(Of InfoProfileFullDTO) _
            Implements IInfoProfile.GetAllHeadersAttributes

            Dim rndvIps As List(Of Global.RnD.Model.EF.RndvIp) =
                    ExcludeInfoProfilesFromQuery(
                        Session.Context.RndvIp.Include(Function(x) x.RndvIpAu), aInfoFieldType).ToList
            For Each rndvIp As Global.RnD.Model.EF.RndvIp In rndvIps
                For Each lRndvIpAu As Global.RnD.Model.EF.RndvIpAu In rndvIp.RndvIpAu
                    If lRndvIpAu.AU_VERSION = -1 Then
                        ' Already tracked RndvAu entities are searched first, and the database is
                        ' queried only when none matches. If either lookup finds more than one
                        ' active version of the same AU, SingleOrDefault throws. If none is found,
                        ' RndvAu is set to Nothing.
                        Dim lRndvAu As Global.RnD.Model.EF.RndvAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lRndvIpAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        If lRndvAu Is Nothing Then
                            lRndvAu = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lRndvIpAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        End If
                        lRndvIpAu.RndvAu = lRndvAu
                    End If
                Next
            Next
            ' The compiled mapper is used because the rows are already in memory.
            Return rndvIps.Select(CustomMapper.RndvIp_FullDtoCompiled).AsQueryable
        End Function

        ''' <summary>
        ''' Builds default values for a new profile without adding any entity to the context. The
        ''' InfoProfile object definition, a transition leaving status 1000002D in its default
        ''' lifecycle, the status that transition leads to, and the active version of that lifecycle
        ''' must all exist. Each is dereferenced without a check. Only the Sample definition may be
        ''' missing, in which case SC_LC stays Nothing.
        ''' </summary>
        Friend Function CreateInfoProfile() As InfoProfileFullDTO Implements IInfoProfile.CreateInfoProfile
            Dim lInfoProfile As New InfoProfileFullDTO

            Dim lIp As New Global.RnD.Model.EF.RndvIp
            Dim defObj As Global.RnD.Model.EF.RndvObjects = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.InfoProfile) _
                    .Select(Function(lDef) lDef).FirstOrDefault()

            Dim defaultLifeCycle As Global.RnD.Model.EF.RndvObjects =
                    Session.Context.RndvObjects.Where(Function(lDefaultLifeCycle) lDefaultLifeCycle.OBJECT = ObjectType.Sample) _
                        .FirstOrDefault()

            Dim lTransition As Global.RnD.Model.EF.RndvLcTr =
                    Session.Context.RndvLcTr.Where(
                        Function(lTr) lTr.LC = defObj.DEF_LC AndAlso lTr.SS_FROM = 1000002D) _
                        .Select(Function(lTr) lTr).FirstOrDefault()
            Dim flags As Global.RnD.Model.EF.RndvSs =
                Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lTransition.SS_TO) _
                    .Select(Function(lFlags) lFlags).FirstOrDefault()
            Dim lActiveLifeCycle As Global.RnD.Model.EF.RndvLc =
                Session.Context.RndvLc.Where(
                    Function(lLifeCycle) lLifeCycle.LC = defObj.DEF_LC AndAlso lLifeCycle.ACTIVE = NullableBool.True) _
                    .Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()

            ' The ID is drawn from the sequence generator now, so the returned DTO already carries
            ' a non-zero ID with version 1.
            lIp.IP = SequenceGenerator.GetSequence(Of RnD.Model.EF.RndvIp)()

            ' ACTIVE and ALLOW_MODIFY are copied from the status the initial transition leads to,
            ' and SS is set to that same status.
            lIp.ACTIVE = flags.ACTIVE
            lIp.AR = Enums.AccessRight.Owner
            lIp.ALLOW_MODIFY = flags.ALLOW_MODIFY
            lIp.SS = lTransition.SS_TO
            lIp.LC = defObj.DEF_LC
            lIp.LC_VERSION = lActiveLifeCycle.VERSION
            lIp.LOG_HS = defObj.LOG_HS
            lIp.VERSION = 1
            lIp.SC_LC = If(defaultLifeCycle Is Nothing, Nothing, defaultLifeCycle.DEF_LC)
            lIp.INHERIT_AU = ThreeState.Yes
            lIp.IS_PROTECTED = ThreeState.Yes

            ' LifeCycleDescription is set after the mapping, so this mapping cannot overwrite it.
            CustomMapper.Map(lIp, lInfoProfile)

            'get lifeCycleDescription
            lInfoProfile.LifeCycleDescription = lActiveLifeCycle.NAME

            ' Initial access rights come from the access rights manager for the InfoProfile object
            ' type. Attributes start as an empty list rather than Nothing.
            Dim lManager As New AccessRight.AccessRightsManager(Session)
            lInfoProfile.AccessRights = lManager.GetInitialAccessRights(ObjectType.InfoProfile)

            lInfoProfile.Attributes = New List(Of AttributeDTO)
            Return lInfoProfile
        End Function


        ''' <summary>
        ''' Saves a full DTO against the state it was loaded from. Version 1 with ID 0 is treated as
        ''' a brand-new profile: it gets a sequence ID, and all old child lists are treated as empty
        ''' so every child is added. Otherwise the stored row for the old id and version is checked
        ''' for modifiability before the header and child collections are diffed and staged.
        ''' </summary>
        Friend Sub UpdateInfoProfile(
            aNewInfoProfile As InfoProfileFullDTO,
            aOldInfoProfile As InfoProfileFullDTO) Implements IInfoProfile.UpdateInfoProfile

            Dim insertNewRecord As Boolean = False
            Dim objComparer As CompareNetObjects.CompareLogic =
                    Utilities.CompareObjectsUtils.GetObjectComparer(GetType(InfoProfileFullDTO))

            ' insertNewRecord is set only on this path. Below, it replaces each old child list
            ' with an empty one.
            If aNewInfoProfile.ObjectVersion = 1 AndAlso aNewInfoProfile.ID = 0 Then
                aNewInfoProfile.ID = SequenceGenerator.GetSequence(Of RnD.Model.EF.RndvIp)()
                insertNewRecord = True
            Else
                Dim availableToUserInfoProfiles = Session.Context.RndvIp.Where(Function(lIp) _
                    lIp.IP = aOldInfoProfile.ID AndAlso lIp.VERSION = aOldInfoProfile.ObjectVersion) _
                            .Select(Function(lIp) New HasComputedAllowModify With {
                                .StatusAllowModify = lIp.ALLOW_MODIFY,
                                .AccessRight = lIp.AR
                            })

                ' Nothing means the old id and version are not stored. In that case the read-only
                ' check below is skipped and the update goes ahead. AllowModify is read from the
                ' projection object, not from the ALLOW_MODIFY column directly.
                Dim lRndvIpHeader As HasComputedAllowModify = availableToUserInfoProfiles.SingleOrDefault()
                If lRndvIpHeader IsNot Nothing Then
                    If lRndvIpHeader.AllowModify <> AllowModify.Yes Then

                        If lRndvIpHeader.AccessRight = Enums.AccessRight.Owner Then   'change only translations
                            ' Both translation updates run before the test below, so profile and
                            ' field translations are each written when changed. Returning then
                            ' skips the header comparison and all child updates. If neither
                            ' translation set changed, the update is refused.
                            Dim updateKeyTranslations = UpdateTranslationsFor_InfoProfile_IfNeeded(aNewInfoProfile, aOldInfoProfile)
                            Dim updateFieldTranslations = UpdateTranslationsFor_InfoFields_IfNeeded(aNewInfoProfile, aOldInfoProfile)

                            If updateKeyTranslations Or updateFieldTranslations Then
                                Return
                            Else
                                Throw New BusinessException("Item cannot be updated (read-only)!")
                            End If
                        Else
                            Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                        End If
                    End If
                End If
            End If


            Dim differences As CompareNetObjects.ComparisonResult

            ' The comparer comes from CompareObjectsUtils, set up for InfoProfileFullDTO. Only
            ' when it reports at least one difference is the header row inserted or updated.
            differences = objComparer.Compare(aNewInfoProfile, aOldInfoProfile)

            If differences.Differences.Any Then
                UpdateInfoProfileRecord(aNewInfoProfile, differences, aOldInfoProfile)
            End If

            ' For a new record this is the entity InsertInfoProfile just staged; otherwise it is
            ' the existing row.
            Dim lRndvIp As Global.RnD.Model.EF.RndvIp = Session.Context.RndvIp.FindFast(Session.Context, aNewInfoProfile.ID, aNewInfoProfile.ObjectVersion)

            ' A Nothing list on either side is passed as an empty list. For a new record the old
            ' side is always empty, so all new attributes, access rights and info fields are sent
            ' as additions.
            Attributes.Update(If(aNewInfoProfile.Attributes IsNot Nothing, aNewInfoProfile.Attributes.ToList, New List(Of AttributeDTO)),
                              If((aOldInfoProfile.Attributes IsNot Nothing AndAlso Not insertNewRecord), aOldInfoProfile.Attributes.ToList, New List(Of AttributeDTO)),
                              lRndvIp)

            AccessRights.Update(If(aNewInfoProfile.AccessRights IsNot Nothing, aNewInfoProfile.AccessRights, New List(Of AccessRightDTO)),
                                If((aOldInfoProfile.AccessRights IsNot Nothing AndAlso Not insertNewRecord), aOldInfoProfile.AccessRights,
                                New List(Of AccessRightDTO)), aNewInfoProfile.ID, aNewInfoProfile.ObjectVersion)

            InfoFields.Update(If(aNewInfoProfile.InfoFieldDefinitions IsNot Nothing, aNewInfoProfile.InfoFieldDefinitions.ToList, New List(Of InfoProfileInfoFieldDefinitionFullDTO)),
                            If(aOldInfoProfile.InfoFieldDefinitions IsNot Nothing AndAlso Not insertNewRecord, aOldInfoProfile.InfoFieldDefinitions.ToList, New List(Of InfoProfileInfoFieldDefinitionFullDTO)),
                              aNewInfoProfile.ID, aNewInfoProfile.ObjectVersion)

            ' Translations are written last, after the header and all child sets have been staged.
            MultiLanguage.UpdateTranslations(aNewInfoProfile)
        End Sub

#End Region

#Region "Query filters"
        ''' <summary>
        ''' Returns the query unchanged when the type code has no exclusion expression.
        ''' </summary>
        Friend Shared Function ExcludeInfoProfilesFromQuery(
            aExpression As IQueryable(Of Global.RnD.Model.EF.RndvIp), infoFieldType As Decimal) As IQueryable(Of Global.RnD.Model.EF.RndvIp)

            Dim exclusionExpression As Expression(Of Func(Of Global.RnD.Model.EF.RndvIp, Boolean)) =
                GetExclusionExpressionForInfoProfile(infoFieldType)

            If exclusionExpression IsNot Nothing Then
                Return aExpression.Where(exclusionExpression)
            End If

            Return aExpression
        End Function

        ''' <summary>
        ''' Maps a type code to the classes to drop. Code 0 drops Specification, RequestType and
        ''' StandardInfoProfile classes. Code 1 drops only Specification. Code 2 drops Specification
        ''' and RequestType. Code 3 drops RequestType and StandardInfoProfile but keeps
        ''' Specification. Any other code returns Nothing, which callers treat as no filter.
        ''' </summary>
        Friend Shared Function GetExclusionExpressionForInfoProfile(ByVal aInfoFieldType As Decimal) _
            As Expression(Of Func(Of Global.RnD.Model.EF.RndvIp, Boolean))
            Select Case aInfoFieldType
                Case 0D 'StandardIpType
                    Return ExcludingInfoProfilesWithNonStandardInfoFieldsExpression
                Case 1D 'Specification
                    Return ExcludingInfoProfilesWithNonSpecificationInfoFieldsExpression
                Case 2D 'Request
                    Return ExcludingInfoProfilesWithNonRequestTypeInfoFieldsExpression
                Case 3D 'WorkflowTemplate
                    Return ExcludingInfoProfilesWithNonWorkflowTemplateInfoFieldsExpression
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' These expressions are shared, read-only, and compare IP_CLASS with the description text
        ''' of an ObjectType value.
        ''' </summary>
        Friend Shared ReadOnly ExcludingInfoProfilesWithNonSpecificationInfoFieldsExpression _
            As Expression(Of Func(Of Global.RnD.Model.EF.RndvIp, Boolean)) = Function(x) x.IP_CLASS <> ObjectType.Specification.GetDescription()

        Friend Shared ReadOnly ExcludingInfoProfilesWithNonRequestTypeInfoFieldsExpression _
            As Expression(Of Func(Of Global.RnD.Model.EF.RndvIp, Boolean)) =
                Function(x) x.IP_CLASS <> ObjectType.Specification.GetDescription() AndAlso x.IP_CLASS <> ObjectType.RequestType.GetDescription()

        Friend Shared ReadOnly ExcludingInfoProfilesWithNonStandardInfoFieldsExpression _
            As Expression(Of Func(Of Global.RnD.Model.EF.RndvIp, Boolean)) =
                Function(x) x.IP_CLASS <> ObjectType.Specification.GetDescription() AndAlso x.IP_CLASS <> ObjectType.RequestType.GetDescription() _
                    AndAlso x.IP_CLASS <> ObjectType.StandardInfoProfile.GetDescription()

        Friend Shared ReadOnly ExcludingInfoProfilesWithNonWorkflowTemplateInfoFieldsExpression _
            As Expression(Of Func(Of Global.RnD.Model.EF.RndvIp, Boolean)) =
                Function(x) x.IP_CLASS <> ObjectType.RequestType.GetDescription() AndAlso x.IP_CLASS <> ObjectType.StandardInfoProfile.GetDescription()
#End Region


#Region "Private methods"

        ''' <summary>
        ''' When no row exists for the new id and version, one is inserted. Clearing
        ''' aOldInfoProfile.AccessRights makes the caller's later AccessRights.Update treat every
        ''' access right as new for that row. A matching ID means a new version of the same profile;
        ''' a different ID means a copy, and the old DTO is passed so the audit records the source.
        ''' </summary>
        Private Sub UpdateInfoProfileRecord(aInfoProfile As InfoProfileFullDTO, aComparisonResult As CompareNetObjects.ComparisonResult,
                                            aOldInfoProfile As InfoProfileFullDTO)
            Dim lRndvIp As Global.RnD.Model.EF.RndvIp = Session.Context.RndvIp.FindFast(Session.Context, aInfoProfile.ID, aInfoProfile.ObjectVersion)

            If lRndvIp Is Nothing Then

                aOldInfoProfile.AccessRights = New List(Of AccessRightDTO)

                If aInfoProfile.ID = aOldInfoProfile.ID Then
                    Me.InsertInfoProfile(aInfoProfile) ' same id different version
                Else
                    Me.InsertInfoProfile(aInfoProfile, , aOldInfoProfile)     'different ID
                End If

            Else    'update
                ' The stored row is copied into a DTO, and the comparison result is applied to
                ' that DTO with SetObjectDifferenceOnly. The DTO is then mapped back onto the
                ' tracked entity, so changes reach the row through the DTO mapping rather than
                ' straight from aInfoProfile.
                Dim temp As New InfoProfileFullDTO
                CustomMapper.Map(lRndvIp, temp)

                Dim lSampleLifeCycleID = "SampleLifeCycleID"
                '  If lifeCycle is changed get new version of the sample lifecycle id
                If aComparisonResult.Differences.Any(Function(x) x.PropertyName.Equals(lSampleLifeCycleID)) Then
                    ' This runs before the write-back mapping, so the stored sample lifecycle
                    ' version follows the newly chosen lifecycle as resolved by VersionValidator.
                    lRndvIp.SC_LC_VERSION =
                    VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvLc)(aInfoProfile.SampleLifeCycleID, -1D)
                End If

                aComparisonResult.SetObjectDifferenceOnly(temp)

                CustomMapper.Map(temp, lRndvIp)
                ' A value of 0 in the DTO counts as unset and becomes ThreeState.Yes. For example,
                ' IsProtected 0 is stored as Yes, while any non-zero value is stored as given.
                lRndvIp.INHERIT_AU = If(aInfoProfile.InheritAttribute = 0, ThreeState.Yes, aInfoProfile.InheritAttribute)
                lRndvIp.IS_PROTECTED = If(aInfoProfile.IsProtected = 0, ThreeState.Yes, aInfoProfile.IsProtected)

                ' WHAT records the kind of change for the audit.
                lRndvIp.WHAT = What.InfoProfileUpdated.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Builds a new RndvIp entity from the DTO, fills status, flags and lifecycle versions,
        ''' sets the audit fields, and stages it. Nothing is saved here.
        ''' </summary>
        Private Sub InsertInfoProfile(ByVal aNewInfoProfileDto As InfoProfileFullDTO,
                                      Optional ByVal aBaseEntityVersion As Decimal? = Nothing,
                                      Optional ByVal aOldInfoProfileDto As InfoProfileFullDTO = Nothing)
            Dim an_iprecord As New Global.RnD.Model.EF.RndvIp
            Dim oldRecord As New Global.RnD.Model.EF.RndvIp

            CustomMapper.Map(aNewInfoProfileDto, an_iprecord)

            ' check desc exits
            Using lSession As ISession(Of Global.RnD.Model.EF.RnDConnection) = Factory.SessionFactoryLocator.Factory.Create(Session)

                ' The comparison ignores case and skips rows with the same IP. Versions of one
                ' profile may share a short description, but "Abc" is refused when another profile
                ' already uses "ABC". The check runs in a separate session created from the
                ' factory with the current Session.
                If lSession _
                    .Context.RndvIp.Where(
                        Function(lIp) lIp.SHORT_DESC.ToLower() = an_iprecord.SHORT_DESC.ToLower() AndAlso
                        lIp.IP <> an_iprecord.IP).Any Then
                    Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
                End If

            End Using

            ' Single throws if the initial configurational status row is missing or appears more
            ' than once.
            Dim flags As Global.RnD.Model.EF.RndvSs =
                Session.Context.RndvSs.Where(Function(lSs) lSs.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS) _
                    .Single()

            ' set record data
            an_iprecord.ALLOW_MODIFY = flags.ALLOW_MODIFY
            an_iprecord.ACTIVE = flags.ACTIVE
            an_iprecord.SS = RnD.Common.Constant.DBConstants.INITIAL_CONFIGURATIONAL_STATUS
            ' ThreeState.Undefined is treated as unset and defaults to checked, as HIDDEN is below.
            an_iprecord.IS_PROTECTED = If(an_iprecord.IS_PROTECTED = ThreeState.Undefined, ThreeState.Yes,
                                          an_iprecord.IS_PROTECTED)
            an_iprecord.HIDDEN = If(an_iprecord.HIDDEN = ThreeState.Undefined, ThreeState.Yes, an_iprecord.HIDDEN)
            an_iprecord.IS_TEMPLATE = an_iprecord.IS_TEMPLATE
            ' A missing sample lifecycle falls back to the fixed id 1000006.
            an_iprecord.SC_LC = If(an_iprecord.SC_LC Is Nothing, 1000006, an_iprecord.SC_LC)

            ' Both lifecycle versions are always set to the versions active at insert time,
            ' replacing whatever the DTO mapping supplied.
            Dim cur_obj_lc_version As Decimal = VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvLc)(an_iprecord.LC, -1D)
            Dim cur_sc_obj_lc_version As Decimal = VersionValidator.GetActiveVersion(Of RnD.Model.EF.RndvLc)(an_iprecord.SC_LC, -1D)

            an_iprecord.LC_VERSION = cur_obj_lc_version
            an_iprecord.SC_LC_VERSION = cur_sc_obj_lc_version

            an_iprecord.IS_TEMPLATE = an_iprecord.IS_TEMPLATE
            ' This follows the same rule as UpdateInfoProfileRecord: 0 becomes ThreeState.Yes.
            an_iprecord.INHERIT_AU = If(aNewInfoProfileDto.InheritAttribute = 0, ThreeState.Yes, aNewInfoProfileDto.InheritAttribute)

            ' The version-created audit description is set first. The WHAT assignment just below
            ' runs on every path, including this one.
            If aBaseEntityVersion.HasValue Then
                Dim customDescriptionProps As New Dictionary(Of String, Object)
                customDescriptionProps.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
                an_iprecord.SetAuditWhatDescription(What.InfoProfileVersionCreated.GetDescription, Session,
                                                    Nothing, customDescriptionProps)
            End If

            If aOldInfoProfileDto Is Nothing Then
                an_iprecord.WHAT = What.InfoProfileCreated.ToString()
            Else
                an_iprecord.WHAT = What.InfoProfileCopied.ToString()
                CustomMapper.Map(aOldInfoProfileDto, oldRecord)
                an_iprecord.SetAuditWhatDescription(an_iprecord.WHAT, Session, oldRecord, Nothing)
            End If

            ' The entity is only staged in Session.Context, and later FindFast calls in this class
            ' look it up there.
            Session.Context.RndvIp.AddFast(Session.Context, an_iprecord)

        End Sub

        ''' <summary>
        ''' Copies each language row of the parent version, meaning its short description,
        ''' description and display title, to the new version under the same IP.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?,
                                                        aCurrentVersion As Decimal?)
            Dim query = (From lIP In Session.Context.RndvIpLang
                         Where lIP.IP = aParentID.Value AndAlso lIP.VERSION = aParentVersion.Value
                         Select lIP)

            For Each lRndvTemp As Global.RnD.Model.EF.RndvIpLang In query
                Dim an_iprecord As New Global.RnD.Model.EF.RndvIpLang With {
                    .IP = lRndvTemp.IP,
                    .VERSION = aCurrentVersion.Value,
                    .LANG_ID = lRndvTemp.LANG_ID,
                    .SHORT_DESC = lRndvTemp.SHORT_DESC,
                    .DESCRIPTION = lRndvTemp.DESCRIPTION,
                    .DSP_TITLE = lRndvTemp.DSP_TITLE
                }

                Session.Context.RndvIpLang.Add(an_iprecord)
            Next

        End Sub

        ''' <summary>
        ''' Compares only the Translations collections. When any entry differs, all translations of
        ''' the new DTO are written, and True tells the caller something was saved.
        ''' </summary>
        Private Function UpdateTranslationsFor_InfoProfile_IfNeeded(
            aNewInfoProfile As InfoProfileFullDTO,
            aOldInfoProfile As InfoProfileFullDTO) As Boolean

            Dim objComparer As CompareNetObjects.CompareLogic =
                    Utilities.CompareObjectsUtils.GetObjectComparer(GetType(InfoProfileFullDTO))

            If objComparer.Compare(aNewInfoProfile.Translations, aOldInfoProfile.Translations).Differences.Any Then
                MultiLanguage.UpdateTranslations(aNewInfoProfile)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns False without writing when either definition list is Nothing or the two counts
        ''' differ. Definitions are paired by IE, Version and IP, and a new definition with no old
        ''' partner is skipped. For example, if three pairs match and one has changed translations,
        ''' only that one is written and the result is True.
        ''' </summary>
        Private Function UpdateTranslationsFor_InfoFields_IfNeeded(
            aNewInfoProfile As InfoProfileFullDTO,
            aOldInfoProfile As InfoProfileFullDTO) As Boolean

            If aNewInfoProfile.InfoFieldDefinitions IsNot Nothing And aOldInfoProfile.InfoFieldDefinitions IsNot Nothing Then
                ' To avoid comparing a null with an object
                If aNewInfoProfile.InfoFieldDefinitions.Count <> aOldInfoProfile.InfoFieldDefinitions.Count Then
                    Return False
                End If
            Else
                Return False
            End If

            Dim updatedSomeObject As Boolean = False
            Dim aOldInfoFieldDefinitionsList As List(Of InfoProfileInfoFieldDefinitionFullDTO) =
                    aOldInfoProfile.InfoFieldDefinitions.ToList
            Dim aNewInfoFieldDefinitionsList As List(Of InfoProfileInfoFieldDefinitionFullDTO) =
                    aNewInfoProfile.InfoFieldDefinitions.ToList

            Dim objComparer As CompareNetObjects.CompareLogic =
                    Utilities.CompareObjectsUtils.GetObjectComparer(GetType(InfoProfileFullDTO))

            For Each newInfoFieldDefinition In aNewInfoFieldDefinitionsList
                Dim oldInfoFieldDefinition As InfoProfileInfoFieldDefinitionFullDTO =
                        aOldInfoFieldDefinitionsList.FirstOrDefault(
                            Function(findBy) findBy.IE = newInfoFieldDefinition.IE AndAlso
                                              findBy.Version = newInfoFieldDefinition.Version AndAlso
                                              findBy.IP = newInfoFieldDefinition.IP)

                If oldInfoFieldDefinition Is Nothing Then Continue For

                If objComparer.Compare(newInfoFieldDefinition.Translations, oldInfoFieldDefinition.Translations).
                   Differences.Any Then
                    MultiLanguage.UpdateTranslations(newInfoFieldDefinition)
                    updatedSomeObject = True
                End If
            Next

            Return updatedSomeObject
        End Function

#End Region

#Region "Children objects"
        ''' <summary>
        ''' Each backing field is filled on first use by its property below, so all child objects
        ''' share this instance's Session.
        ''' </summary>
        Private mInfoProfileAccessRights As InfoProfileAccessRights
        Private mInfoFields As InfoProfileInfoFields
        Private mAttributes As InfoProfileAttributes

        Private ReadOnly Property AccessRights() As InfoProfileAccessRights
            Get
                If mInfoProfileAccessRights Is Nothing Then
                    mInfoProfileAccessRights = New InfoProfileAccessRights(Session)
                End If
                Return mInfoProfileAccessRights
            End Get
        End Property

        Private ReadOnly Property InfoFields() As InfoProfileInfoFields
            Get
                If mInfoFields Is Nothing Then
                    mInfoFields = New InfoProfileInfoFields(Session)
                End If
                Return mInfoFields
            End Get
        End Property

        Private ReadOnly Property Attributes() As InfoProfileAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New InfoProfileAttributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

        ''' <summary>
        ''' Built on first use with the same Session. The header overload of GetHeaders uses it for
        ''' its filtered, paged queries.
        ''' </summary>
        Private ReadOnly Property DynamicQueryHelper() As Common.DynamicQueryHelper
            Get
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New Common.DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

#End Region

    End Class
End Namespace
