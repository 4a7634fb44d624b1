' Business logic for parameter profiles. A profile row is identified by id, version, context and
' five context keys. GetFull loads one profile row through the compiled mapper and fills its
' parameter definitions and translations. CreateNewVersion builds on GetFull: it copies that
' snapshot under the next free version number, then re-inserts its access rights, attributes,
' parameter definitions and, when versions were skipped, its translations. GetEditableVersion
' finds the modifiable active row. CreateParameterProfile builds an unsaved default profile.
' Helper managers are created lazily from the same session, so all changes share one context.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Verification
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Parameter
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Enums.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.ParameterValue
Imports RnD.Common.Utils
Imports RnD.Model.EF.EntityFramework
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.ODataValidation

Namespace ParameterProfile

    Partial Public Class ParameterProfile : Inherits BusinessObject : Implements IParameterProfile
        ''' <summary>
        ''' Only passes the session to the base object; the lazy helper properties below use this
        ''' session later.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Returns Nothing when no row matches all eight key values exactly. Otherwise the DTO gets
        ''' its parameter definitions, empty access rights and attributes, and translations computed
        ''' from the finished DTO.
        ''' </summary>
        Friend Overloads Function GetFull(ByVal aParameterProfileId As Decimal, ByVal aParameterVersion As Decimal, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, Optional ByVal aOverruleParameterProperties As Boolean = False) As ParameterProfileFullDTO


            Dim lId As Decimal = aParameterProfileId
            Dim lVersion As Decimal = aParameterVersion
            Dim lContext As Decimal = aContext

            ' The header only carries the context keys, so the query and the definitions call read
            ' the same five values.
            Dim lHeader As IHasContextKeys = New ParameterProfileHeaderDTO With {
             .Context = lContext,
             .CONTEXT_KEY1 = aKey1,
             .CONTEXT_KEY2 = aKey2,
             .CONTEXT_KEY3 = aKey3,
             .CONTEXT_KEY4 = aKey4,
             .CONTEXT_KEY5 = aKey5
         }

            ' Includes the RndvContext navigation so the compiled mapper can read it.
            ' FirstOrDefault takes the first match rather than failing on duplicates.
            Dim lResult As ParameterProfileFullDTO = (From lUvpp In Me.Session.Context.RndvPp.Include(RnD.Common.Utils.GetPropertyName(Of RnD.Model.EF.RndvPp, RnD.Model.EF.RndvContext)(Function(x) x.RndvContext))
                                                      Where lUvpp.PP = lId _
                                                      AndAlso lUvpp.VERSION = lVersion _
                                                      AndAlso lUvpp.CONTEXT = lContext _
                                                      AndAlso lUvpp.CONTEXT_KEY1 = lHeader.CONTEXT_KEY1 _
                                                      AndAlso lUvpp.CONTEXT_KEY2 = lHeader.CONTEXT_KEY2 _
                                                      AndAlso lUvpp.CONTEXT_KEY3 = lHeader.CONTEXT_KEY3 _
                                                      AndAlso lUvpp.CONTEXT_KEY4 = lHeader.CONTEXT_KEY4 _
                                                      AndAlso lUvpp.CONTEXT_KEY5 = lHeader.CONTEXT_KEY5).Select(CustomMapper.RndvPp_DtoCompiled).FirstOrDefault()

            ' Without a match, nothing further is loaded and Nothing is returned to the caller.
            If lResult IsNot Nothing Then
                'Dit moeten ALTIJD objecten zijn
                lResult.AccessRights = New List(Of AccessRightDTO)
                ' Passes the overrule flag through; CreateNewVersion always passes False here.
                lResult.ParameterDefinitions = ParameterDefinitions.GetFullRelations(lId, lVersion, lContext, lHeader.CONTEXT_KEY1, lHeader.CONTEXT_KEY2, lHeader.CONTEXT_KEY3, lHeader.CONTEXT_KEY4, lHeader.CONTEXT_KEY5, aOverruleParameterProperties)
                lResult.Attributes = New List(Of AttributeDTO)

                ' Runs after the other members are set, because both MultiLanguage calls receive
                ' the whole DTO.
                lResult.Translations = MultiLanguage.GetTranslations(lResult)
                lResult.LocalizableProperties = MultiLanguage.GetProperties(lResult)
            End If

            Return lResult

        End Function

        ''' <summary>
        ''' Explicit interface implementation that forwards unchanged to the Friend overload.
        ''' </summary>
        Private Function IParameterProfile_GetFull(ByVal aParameterProfileId As Decimal, ByVal aParameterVersion As Decimal, ByVal aContext As Decimal, ByVal aKey1 As String, ByVal aKey2 As String, ByVal aKey3 As String, ByVal aKey4 As String, ByVal aKey5 As String, Optional ByVal aOverruleParameterProperties As Boolean = False) As ParameterProfileFullDTO Implements IParameterProfile.GetFull
            Return GetFull(aParameterProfileId, aParameterVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5, aOverruleParameterProperties)
        End Function

        ''' <summary>
        ''' aId and aVersion must have values, since .Value is read directly and throws
        ''' InvalidOperationException when either is Nothing. The source version is loaded in full
        ''' and inserted again under the next possible version. Then its access rights, attributes,
        ''' parameter definitions and, when the version gap is larger than one, its translations are
        ''' written for the new version. Nothing is saved here; the changes stay in the session
        ''' context.
        ''' </summary>
        Friend Function CreateNewVersion(ByVal aId As Decimal?, ByVal aContext As Decimal, ByVal akey1 As String, ByVal akey2 As String, ByVal akey3 As String, ByVal akey4 As String, ByVal akey5 As String, ByVal aVersion As Decimal?) As ParameterProfileFullDTO

            Dim lHeader = New ParameterProfileHeaderDTO With {
                .CONTEXT_KEY1 = akey1,
                .CONTEXT_KEY2 = akey2,
                .CONTEXT_KEY3 = akey3,
                .CONTEXT_KEY4 = akey4,
                .CONTEXT_KEY5 = akey5
            }

            ' Unlike GetEditableVersion, null keys are not replaced by empty strings here; they go
            ' to the query as given.
            Dim lResult As ParameterProfileFullDTO = Me.GetFull(aId.Value, aVersion.Value, aContext, lHeader.CONTEXT_KEY1, lHeader.CONTEXT_KEY2, lHeader.CONTEXT_KEY3, lHeader.CONTEXT_KEY4, lHeader.CONTEXT_KEY5, False)

            ' A missing source profile stops the copy before anything is added to the context.
            If lResult Is Nothing Then Throw New Exception(GetTranslatedException("GetParameterProfile"))

            ' GetFull leaves these lists empty, so the stored access rights and attributes are
            ' fetched here before the DTO becomes the new version.
            lResult.AccessRights = AccessRights.GetHeaders(aId.Value, aVersion.Value, aContext, lHeader.CONTEXT_KEY1, lHeader.CONTEXT_KEY2, lHeader.CONTEXT_KEY3, lHeader.CONTEXT_KEY4, lHeader.CONTEXT_KEY5)
            lResult.Attributes = Attributes.GetHeaders(aId.Value, aVersion.Value, aContext, lHeader.CONTEXT_KEY1, lHeader.CONTEXT_KEY2, lHeader.CONTEXT_KEY3, lHeader.CONTEXT_KEY4, lHeader.CONTEXT_KEY5)
            ' The new version starts without an effective period.
            lResult.EffectiveFrom = Nothing
            lResult.EffectiveTill = Nothing

            ' Keeps the source version number before ObjectVersion is overwritten;
            ' InsertParameterProfile receives it as the override value.
            Dim lVersionOverride As Decimal? = lResult.ObjectVersion

            ' From here on the DTO carries the new version number, so the later Update and
            ' FindFast calls work on the new row.
            lResult.ObjectVersion = VersionValidator.GetNextPossibleVersionForParameterProfile(aId.Value, aContext, lHeader.CONTEXT_KEY1, lHeader.CONTEXT_KEY2, lHeader.CONTEXT_KEY3, lHeader.CONTEXT_KEY4, lHeader.CONTEXT_KEY5)

            ' A next version below 2 means no valid successor could be determined, and the copy is
            ' aborted.
            If lResult.ObjectVersion < 2 Then Throw New Exception(GetTranslatedException("GetMaxVersionParameterProfile"))

            Dim lManager As New ParameterProfiles(Session)
            ' Adds the new profile row; it must exist before FindFast below can look it up.
            lManager.InsertParameterProfile(lResult, lVersionOverride, Nothing)

            ' An empty old list means every loaded access right is handled as new for the new
            ' version.
            AccessRights.Update(lResult.AccessRights, New List(Of AccessRightDTO), lResult)

            ' Fetches the entity just inserted, using the new ObjectVersion, so attributes are
            ' attached to it rather than to the source row.
            Dim LPP As RnD.Model.EF.RndvPp = Me.Session.Context.RndvPp.FindFast(Me.Session.Context, lResult.ObjectId, lResult.ObjectVersion, lResult.Context, lResult.CONTEXT_KEY1, lResult.CONTEXT_KEY2, lResult.CONTEXT_KEY3, lResult.CONTEXT_KEY4, lResult.CONTEXT_KEY5)

            Me.Attributes.Update(lResult.Attributes.ToList, New List(Of AttributeDTO), LPP)

            ' Each definition DTO still carries the source PP and Version, so the header lookups
            ' below read the source version's specs and attributes.
            For Each lparameterDefinition As RnD.BusinessLayer.Interfaces.Model.ParameterProfileParameterDefinitionFullDTO In lResult.ParameterDefinitions
                Dim lSpecs = lparameterDefinition.Specs.ToList

                ' With exactly one spec loaded, the stored headers after the first are appended.
                ' For example, 1 loaded spec and 3 headers give 1 + 2 = 3 specs. Lists of any
                ' other size are kept as loaded.
                If lSpecs.Count = 1 Then
                    lSpecs.AddRange(ParameterProfileParameterDefinitionSpecs.GetHeaders(lparameterDefinition.PP, lparameterDefinition.Version, lparameterDefinition.Context, lparameterDefinition.CONTEXT_KEY1, lparameterDefinition.CONTEXT_KEY2, lparameterDefinition.CONTEXT_KEY3, lparameterDefinition.CONTEXT_KEY4, lparameterDefinition.CONTEXT_KEY5, lparameterDefinition.PR, lparameterDefinition.Sequence).Skip(1).ToList)
                End If

                lparameterDefinition.Specs = lSpecs
                ' Replaces the definition's attributes with those stored for the source
                ' definition, keyed by PR_Version and Sequence as well.
                lparameterDefinition.Attributes = ParameterProfileParameterDefinitionAttributes.GetHeaders(lparameterDefinition.PP, lparameterDefinition.Version, lparameterDefinition.Context, lparameterDefinition.CONTEXT_KEY1, lparameterDefinition.CONTEXT_KEY2, lparameterDefinition.CONTEXT_KEY3, lparameterDefinition.CONTEXT_KEY4, lparameterDefinition.CONTEXT_KEY5, lparameterDefinition.PR, lparameterDefinition.PR_Version, lparameterDefinition.Sequence)
            Next
            ' As with access rights, the empty old list makes every definition an insert for
            ' lResult.
            ParameterDefinitions.Update(lResult.ParameterDefinitions.ToList, New List(Of ParameterProfileParameterDefinitionFullDTO), lResult)

            ' This is the gap between source and new version. For example, source 3 and new 5 give
            ' 2, so translations are copied; source 4 and new 5 give 1, so they are not.
            Dim lMaxVersion = (lResult.ObjectVersion - aVersion)

            If lMaxVersion > 1 Then
                AddTranslationsToStandardProperties(aId, aVersion, lResult.ObjectVersion)
            End If

            Return lResult

        End Function

        Private Function IParameterProfile_CreateNewVersion(ByVal aId As Decimal?, ByVal aContext As Decimal, ByVal akey1 As String, ByVal akey2 As String, ByVal akey3 As String, ByVal akey4 As String, ByVal akey5 As String, ByVal aVersion As Decimal?) As ParameterProfileFullDTO Implements IParameterProfile.CreateNewVersion
            Return CreateNewVersion(aId, aContext, akey1, akey2, akey3, akey4, akey5, aVersion)
        End Function

        ''' <summary>
        ''' Null keys become empty strings before matching. Version is not part of the filter. Only
        ''' a row with ALLOW_MODIFY Yes and ACTIVE True qualifies.
        ''' </summary>
        Friend Function GetEditableVersion(ByVal aId As Decimal?, ByVal aContext As Decimal, ByVal akey1 As String, ByVal akey2 As String, ByVal akey3 As String, ByVal akey4 As String, ByVal akey5 As String) As ParameterProfileFullDTO

            Dim lHeader = New ParameterProfileHeaderDTO With {
                .Context = aContext,
                .CONTEXT_KEY1 = If(akey1, String.Empty),
                .CONTEXT_KEY2 = If(akey2, String.Empty),
                .CONTEXT_KEY3 = If(akey3, String.Empty),
                .CONTEXT_KEY4 = If(akey4, String.Empty),
                .CONTEXT_KEY5 = If(akey5, String.Empty)
            }

            ' SingleOrDefault throws if more than one row matches, so the combination of key and
            ' both flags must be unique.
            Dim lResult = Me.Session.Context.RndvPp.SingleOrDefault(Function(x) x.PP = aId.Value _
                                 AndAlso x.CONTEXT = lHeader.Context _
                                 AndAlso x.CONTEXT_KEY1 = lHeader.CONTEXT_KEY1 _
                                 AndAlso x.CONTEXT_KEY2 = lHeader.CONTEXT_KEY2 _
                                 AndAlso x.CONTEXT_KEY3 = lHeader.CONTEXT_KEY3 _
                                 AndAlso x.CONTEXT_KEY4 = lHeader.CONTEXT_KEY4 _
                                 AndAlso x.CONTEXT_KEY5 = lHeader.CONTEXT_KEY5 _
                                 AndAlso x.ALLOW_MODIFY = AllowModify.Yes _
                                 AndAlso x.ACTIVE = NullableBool.True)

            Dim lReturnValue As ParameterProfileFullDTO

            ' Copies the entity into a new DTO. Unlike GetFull, no definitions, rights or
            ' translations are loaded.
            If lResult IsNot Nothing Then
                lReturnValue = New ParameterProfileFullDTO
                CustomMapper.Map(lResult, lReturnValue)

            Else
                Return Nothing
            End If

            Return lReturnValue

        End Function

        Private Function IParameterProfile_GetEditableVersion(ByVal aId As Decimal?, ByVal aContext As Decimal, ByVal akey1 As String, ByVal akey2 As String, ByVal akey3 As String, ByVal akey4 As String, ByVal akey5 As String) As ParameterProfileFullDTO Implements IParameterProfile.GetEditableVersion
            Return GetEditableVersion(aId, aContext, akey1, akey2, akey3, akey4, akey5)
        End Function

        ''' <summary>
        ''' Builds a version 1 profile with a newly generated PP from the default life cycle and
        ''' status. The entity is only mapped into the DTO and is not added to the context here. The
        ''' first lookup below reads the objects row with OBJECT 11, whose DEF_LC gives the life
        ''' cycle.
        ''' </summary>
        Public Function CreateParameterProfile() As ParameterProfileFullDTO Implements IParameterProfile.CreateParameterProfile

            'vragen default life cycle op!
            Dim lDEFLIFECYCLE As RnD.Model.EF.RndvObjects = Session.Context.RndvObjects.Where(Function(lDef) CType(lDef.OBJECT, Integer) = 11).Select(Function(lDef) lDef).FirstOrDefault
            ' This objects row with OBJECT 10 is the only lookup allowed to be missing; without it
            ' SC_LC stays Nothing.
            Dim lDefaultLifeCycle As RnD.Model.EF.RndvObjects = Session.Context.RndvObjects.Where(Function(lObject) CType(lObject.OBJECT, Integer) = 10).FirstOrDefault
            ' Picks the transition out of Prototype in the default life cycle; its SS_TO becomes
            ' the initial status. Like the other lookups apart from OBJECT 10, it must find a row,
            ' because its members are read without a check.
            Dim lDefaultStatus As RnD.Model.EF.RndvLcTr = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lDEFLIFECYCLE.DEF_LC AndAlso lSs.SS_FROM = SystemStatus.Prototype).Select(Function(lSs) lSs).FirstOrDefault
            ' The target status row supplies the ACTIVE and ALLOW_MODIFY flags of the new profile.
            Dim lFlags As RnD.Model.EF.RndvSs = Session.Context.RndvSs.Where(Function(lStatus) lStatus.SS = lDefaultStatus.SS_TO).Select(Function(lStatus) lStatus).FirstOrDefault
            ' Only an active life cycle row is used; its VERSION and NAME fill LC_VERSION and the
            ' description.
            Dim lLifeCycle As RnD.Model.EF.RndvLc = Session.Context.RndvLc.Where(Function(lLc) lLc.LC = lDEFLIFECYCLE.DEF_LC _
                                                                                And lLc.ACTIVE = NullableBool.True).Select(Function(lLc) lLc).FirstOrDefault

            Dim lResult As New ParameterProfileFullDTO
            Dim lRNDVPP As New RnD.Model.EF.RndvPp
            ' The id comes from the sequence generator before mapping, so the DTO already carries
            ' it.
            lRNDVPP.PP = SequenceGenerator.GetSequence(Of RnD.Model.EF.RndvPp)()
            lRNDVPP.ACTIVE = lFlags.ACTIVE
            lRNDVPP.AR = RnD.Common.Enums.AccessRight.NoAccess
            lRNDVPP.ALLOW_MODIFY = lFlags.ALLOW_MODIFY
            lRNDVPP.LC = lDEFLIFECYCLE.DEF_LC
            lRNDVPP.LC_VERSION = lLifeCycle.VERSION
            lRNDVPP.LOG_HS = lDEFLIFECYCLE.LOG_HS
            lRNDVPP.SS = lDefaultStatus.SS_TO
            lRNDVPP.VERSION = 1
            lRNDVPP.NEVER_CREATE_METHODS = NullableBool.Undefined
            lRNDVPP.INHERIT_AU = ThreeState.No
            lRNDVPP.SC_LC = If(lDefaultLifeCycle Is Nothing, Nothing, lDefaultLifeCycle.DEF_LC)
            lRNDVPP.ALLOW_ANY_PR = NullableBool.Undefined
            lRNDVPP.CONFIRM_ASSIGN = NullableBool.No

            ' Mapping happens before LifeCycleDescription, AccessRights and Attributes are set, so
            ' the mapper cannot overwrite those three values.
            CustomMapper.Map(lRNDVPP, lResult)

            Dim lManager As New RnD.BusinessLayer.EF.AccessRight.AccessRightsManager(Me.Session)
            lResult.LifeCycleDescription = lLifeCycle.NAME
            ' Access rights start from the initial set for the parameter profile object type,
            ' while attributes start empty.
            lResult.AccessRights = lManager.GetInitialAccessRights(ObjectType.ParameterProfile)
            lResult.Attributes = New List(Of AttributeDTO)

            Return lResult
        End Function

        ''' <summary>
        ''' Duplicates every RndvPpLang row of the parent version under aCurrentVersion, keeping
        ''' language, texts and context keys. The new rows are only added to the context.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)

            Dim lTranslations = From x In Me.Session.Context.RndvPpLang
                                Where x.PP = aParentID.Value _
                                            AndAlso x.VERSION = aParentVersion.Value

            ' A parent version without translations adds nothing.
            For Each translation In lTranslations
                Dim lNewTranslation As New RnD.Model.EF.RndvPpLang With {
                    .PP = translation.PP,
                    .VERSION = aCurrentVersion.Value,
                    .LANG_ID = translation.LANG_ID,
                    .SHORT_DESC = translation.SHORT_DESC,
                    .DESCRIPTION = translation.DESCRIPTION,
                    .CONTEXT = translation.CONTEXT,
                    .CONTEXT_KEY1 = translation.CONTEXT_KEY1,
                    .CONTEXT_KEY2 = translation.CONTEXT_KEY2,
                    .CONTEXT_KEY3 = translation.CONTEXT_KEY3,
                    .CONTEXT_KEY4 = translation.CONTEXT_KEY4,
                    .CONTEXT_KEY5 = translation.CONTEXT_KEY5
                    }

                ' Each copy is added to the session context and is stored when that context is
                ' saved.
                Session.Context.RndvPpLang.Add(lNewTranslation)
            Next

        End Sub

        Private mAttributes As ParameterProfileAttributes
        ''' <summary>
        ''' Created on first access and reused afterwards. All these lazy helpers share the business
        ''' object's session, so their changes land in one context.
        ''' </summary>
        Private ReadOnly Property Attributes As ParameterProfileAttributes
            Get
                If mAttributes Is Nothing Then mAttributes = New ParameterProfileAttributes(Session)
                Return mAttributes
            End Get
        End Property

        Private mParameterDefinitions As ParameterProfileParameterDefinitions
        Private ReadOnly Property ParameterDefinitions As ParameterProfileParameterDefinitions
            Get
                If mParameterDefinitions Is Nothing Then mParameterDefinitions = New ParameterProfileParameterDefinitions(Session)
                Return mParameterDefinitions
            End Get
        End Property

        Private mParameterProfileAccessRights As ParameterProfileAccessRights
        Private ReadOnly Property AccessRights As ParameterProfileAccessRights
            Get
                If mParameterProfileAccessRights Is Nothing Then mParameterProfileAccessRights = New ParameterProfileAccessRights(Session)
                Return mParameterProfileAccessRights
            End Get
        End Property

        Private mParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
        Private ReadOnly Property ParameterProfileParameterDefinitionSpecs As ParameterProfileParameterDefinitionSpecs
            Get
                If mParameterProfileParameterDefinitionSpecs Is Nothing Then mParameterProfileParameterDefinitionSpecs = New ParameterProfileParameterDefinitionSpecs(Session)
                Return mParameterProfileParameterDefinitionSpecs
            End Get
        End Property

        Private mParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes
        Private ReadOnly Property ParameterProfileParameterDefinitionAttributes As ParameterProfileParameterDefinitionAttributes
            Get
                If mParameterProfileParameterDefinitionAttributes Is Nothing Then mParameterProfileParameterDefinitionAttributes = New ParameterProfileParameterDefinitionAttributes(Session)
                Return mParameterProfileParameterDefinitionAttributes
            End Get
        End Property

    End Class

End Namespace
