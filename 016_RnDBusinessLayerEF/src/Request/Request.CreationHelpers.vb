' Creates a new request from a request template and returns it as a full DTO.
' CreateRequestInternal resolves the template with GetValidatedRequestTemplate and rejects an
' existing request id. GetRequestRecord then builds the record: SetRequestDefaultValues runs
' first, FillRequestWithDefaultData copies the template's data, and a code is assigned last. The
' record is logged, added to Session.Context, and the template's parameter profiles are copied
' under the new id. Attributes, locations and info cards are added while the result DTO is
' assembled, so the record must be added before those calls.
Option Strict Off

Imports System.Data.Entity
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request

    Partial Friend Class Request
        Inherits Base.BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Request.IRequest

#Region "Create new request"

        ''' <summary>
        ''' Creates a request from aParams (its id, template, version, reference date, short
        ''' description and description): the request record with the template's data and a code
        ''' (a child's from its father's template when aFatherRequest is given), the template's
        ''' parameter profiles, attributes (with those of the template link aLink), locations and info
        ''' cards, and the default access rights. Samples are created later (CreateSamplingDetails).
        ''' </summary>
        Friend Function CreateRequestInternal(aParams As Stubs.InitializerStub,
                                              aExtendedParameters As List(Of Common.ExtendedParameter),
                                              aPreference As RqCreateSc,
                                              aContext As List(Of BusinessLayer.Interfaces.Model.ContextKeyDTO),
                                              Optional aLink As RequestTemplateRelation = Nothing,
                                              Optional aFatherRequest As BusinessLayer.Interfaces.Model.RequestHeaderDTO = Nothing) As BusinessLayer.Interfaces.Model.RequestFullDTO
            ' A missing id or version throws inside the helper, while an unresolvable active
            ' version (-1) or a template absent from the context returns Nothing, which is turned
            ' into RequestTemplateNotFound here.
            Dim lTemplate = GetValidatedRequestTemplate(aParams.Template, aParams.TemplateVersion)
            If lTemplate Is Nothing Then Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))
            If Session.Context.RndvRq.FindFast(Session.Context, aParams.RequestId) IsNot Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("RequestExists"), aParams.ShortDescription))
            End If

            Dim lRequest = GetRequestRecord(aParams, lTemplate, aPreference, aFatherRequest)
            lRequest.RT = lTemplate.RT
            lRequest.RT_VERSION = lTemplate.VERSION
            ' The final code, generated or given, is written back to aParams, so
            ' InfoCards.InitializeDetails further down receives the request's actual code.
            aParams.ShortDescription = lRequest.RQ_VALUE
            ' The creation event carries the template version it was built from, and it is
            ' recorded before the record is added to the context.
            InsertEvent(lRequest, EventType.RequestCreated, New CustomKeyValuePair(Of String, Object)("RT_VERSION", lRequest.RT_VERSION))
            Session.Context.RndvRq.AddFast(Session.Context, lRequest)
            ' Profiles are keyed on lRequest.RQ, which GetRequestRecord took from
            ' aParams.RequestId.
            CreateParameterProfilesBasedOnRequestTemplate(lTemplate.RT, lTemplate.VERSION, lRequest.RQ)

            Dim lResult As New BusinessLayer.Interfaces.Model.RequestFullDTO
            Common.CustomMapper.Map(lRequest, lResult)
            ' The creating user always gets Write access on the returned DTO, alongside the
            ' default access-right list.
            lResult.AccessRight = Global.RnD.Common.Enums.AccessRight.Write
            lResult.AccessRights = AccessRights.GetDefaultAccessRights().ToList()
            lResult.Attributes = Attributes.InheritAttributes(lRequest.RQ, lTemplate, aLink, aContext)
            lResult.LocationTypes = Locations.AddRequestLocations(lRequest.RQ, lTemplate, aContext)
            lResult.InfoCards = InfoCards.CreateDetails(InfoCards.InitializeDetails(aParams, ModifyFlag.Insert, aContext)).AsQueryable
            Return lResult
        End Function


#Region "Request creation helper methods"

#Region "Element creation helper methods"

#Region "Parameter profile creation helper methods"
        ''' <summary>
        ''' Copies every parameter-profile row of the given template version into a request
        ''' parameter-profile row for aRequestId, field for field, including context keys, sequence,
        ''' delay and frequency settings. ToList runs the query first, so the new RndvRqPp objects
        ''' are built in memory rather than inside the database query. A template version with no
        ''' profiles adds nothing.
        ''' </summary>
        Private Sub CreateParameterProfilesBasedOnRequestTemplate(aRequestTemplate As Decimal, aRequestTemplateVersion As Decimal, aRequestId As Decimal)


            For Each lRqpp In (From lRtpp In Session.Context.RndvRtPp
                               Where (lRtpp.RT = aRequestTemplate) AndAlso (lRtpp.VERSION = aRequestTemplateVersion)).ToList().Select(
                               Function(lRtpp) New RndvRqPp With {.RQ = aRequestId, .PP = lRtpp.PP, .PP_VERSION = lRtpp.PP_VERSION, .CONTEXT = lRtpp.CONTEXT, .CONTEXT_KEY1 = lRtpp.CONTEXT_KEY1, .CONTEXT_KEY2 = lRtpp.CONTEXT_KEY2, .CONTEXT_KEY3 = lRtpp.CONTEXT_KEY3, .CONTEXT_KEY4 = lRtpp.CONTEXT_KEY4, .CONTEXT_KEY5 = lRtpp.CONTEXT_KEY5, .SEQ = lRtpp.SEQ, .DELAY = lRtpp.DELAY, .DELAY_UNIT = lRtpp.DELAY_UNIT, .FREQ_TP = lRtpp.FREQ_TP, .FREQ_VAL = lRtpp.FREQ_VAL, .FREQ_UNIT = lRtpp.FREQ_UNIT, .INVERT_FREQ = lRtpp.INVERT_FREQ, .INHERIT_AU = lRtpp.INHERIT_AU _
                               })
                Session.Context.RndvRqPp.AddFast(Session.Context, lRqpp)

            Next

        End Sub
#End Region
#Region "Request element creation helper methods"


        ''' <summary>
        ''' Overwrites the defaults from SetRequestDefaultValues with the template's data. Without a
        ''' template, only ALLOW_ANY_ST and ALLOW_NEW_SC are set to "1", and the default life cycle
        ''' is kept.
        ''' </summary>
        Private Function FillRequestWithDefaultData(lRequest As RequestRecord, aRequestTemplate As RequestTemplateRecord) As RequestRecord
            If aRequestTemplate IsNot Nothing Then
                'Fill with data from request template
                With lRequest
                    .RT = aRequestTemplate.RT
                    .RT_VERSION = aRequestTemplate.VERSION
                    .RT_CL = aRequestTemplate.RT_CL
                    .RndvRtCl = aRequestTemplate.RndvRtCl
                    .DESCRIPTION = aRequestTemplate.DESCRIPTION
                    .RT_SHORT_DESC = aRequestTemplate.SHORT_DESC
                    .PRIORITY = aRequestTemplate.PRIORITY
                    .LABEL_FORMAT = aRequestTemplate.LABEL_FORMAT
                    .DESCR_DOC = aRequestTemplate.DESCR_DOC
                    .DESCR_DOC_VERSION = aRequestTemplate.DESCR_DOC_VERSION
                    .CONTEXT = aRequestTemplate.CONTEXT
                    ' The template's life cycle replaces the default one only when set. Its
                    ' version is the life cycle's active version, and because RQ_LC is non-null
                    ' here, the If operator always picks it over lRequest.LC.
                    If aRequestTemplate.RQ_LC IsNot Nothing Then
                        .LC = aRequestTemplate.RQ_LC
                        .LC_VERSION = VersionValidator.GetActiveVersion(Of RndvLc)(If(aRequestTemplate.RQ_LC, lRequest.LC.Value), -1D)
                    End If
                    .ALLOW_ANY_ST = aRequestTemplate.ALLOW_ANY_ST
                    .ALLOW_NEW_SC = aRequestTemplate.ALLOW_NEW_SC
                    .ALLOW_ANY_IP = aRequestTemplate.ALLOW_ANY_IP
                    .HAS_FORMULAWORKBENCH = aRequestTemplate.HAS_FORMULAWORKBENCH
                End With
            Else
                lRequest.ALLOW_ANY_ST = "1"
                lRequest.ALLOW_NEW_SC = "1"
            End If
            ' WHAT is set in both branches, with or without a template.
            lRequest.WHAT = What.Request.GetDescription()

            Return lRequest
        End Function

        ''' <summary>
        ''' Builds the unsaved request record in a fixed order: ids and dates, cached defaults,
        ''' class, template data, then the code. The code comes last because the generators read a
        ''' DTO mapped from the already-filled record.
        ''' </summary>
        Private Function GetRequestRecord(aParams As Stubs.InitializerStub, aRequestTemplate As RequestTemplateRecord, aRequestCreationUserPreference As RqCreateSc, aParentRequest As RnD.BusinessLayer.Interfaces.Model.RequestHeaderDTO) As RequestRecord

            Dim lRequest As New RequestRecord
            Dim lCreationDate = TimeZone.ClientTimeZoneNow()
            lRequest.RQ = aParams.RequestId.Value
            lRequest.RQ_VALUE = Nothing
            lRequest.CREATION_DATE = TimeZone.ClientTimeZoneNow()
            lRequest.CREATED_BY = Session.User.UserId
            ' Without a reference date, the sampling date equals lCreationDate, which comes from a
            ' separate clock call from CREATION_DATE, so the two can differ slightly.
            lRequest.SAMPLING_DATE = If(aParams.ReferenceDate, lCreationDate)
            SetRequestDefaultValues(lRequest)

            ' The ProjectSourceCode preference forces class "1". Otherwise the class comes from
            ' the template, or is Nothing when there is none.
            If aRequestCreationUserPreference = RqCreateSc.ProjectSourceCode Then
                lRequest.RQ_CLASS = "1"
            Else
                If aRequestTemplate IsNot Nothing Then
                    lRequest.RQ_CLASS = aRequestTemplate.RT_CLASS
                Else
                    lRequest.RQ_CLASS = Nothing
                End If
            End If
            Dim lReferenceDate = If(aParams.ReferenceDate, TimeZone.ClientTimeZoneNow())

            lRequest = FillRequestWithDefaultData(lRequest, aRequestTemplate)
            Dim lRequestDTO = New RnD.BusinessLayer.Interfaces.Model.RequestFullDTO
            ' The DTO snapshot is taken while RQ_VALUE is still Nothing, so the code generators
            ' see the template data but no code.
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequest, lRequestDTO)


            ' An explicit short description becomes the code as is, but it must not match the
            ' RQ_VALUE of any existing request in the context.
            If Not String.IsNullOrEmpty(aParams.ShortDescription) Then

                lRequest.RQ_VALUE = aParams.ShortDescription
                If Session.Context.RndvRq.Any(Function(x) x.RQ_VALUE.Equals(lRequest.RQ_VALUE)) Then

                    Throw New BusinessException(String.Format(GetTranslatedException("RequestWithTheSameNameExists"), lRequest.RQ_VALUE))

                End If
            Else

                ' With no parent, or a parent without a code, the ordinary generator is used.
                ' Otherwise the parent's template decides which generator applies.
                If aParentRequest Is Nothing OrElse (aParentRequest IsNot Nothing AndAlso aParentRequest.ShortDescription Is Nothing) Then
                    lRequest.RQ_VALUE = RequestCodeGenerator.Generate(lRequestDTO, aRequestTemplate, lReferenceDate)
                Else
                    Dim lParentRequestTemplate = GetValidatedRequestTemplate(aParentRequest.TemplateId, aParentRequest.TemplateVersion)
                    If lParentRequestTemplate Is Nothing Then
                        Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))
                    End If
                    ' A blank SC_UC on the parent's template falls back to the ordinary generator.
                    ' A non-blank one passes the parent's code through the DTO to the child
                    ' generator along with that SC_UC.
                    If String.IsNullOrWhiteSpace(lParentRequestTemplate.SC_UC) Then
                        lRequest.RQ_VALUE = RequestCodeGenerator.Generate(lRequestDTO, aRequestTemplate, lReferenceDate)
                    Else
                        lRequestDTO.ShortDescription = aParentRequest.ShortDescription
                        lRequest.RQ_VALUE = RequestChildElementCodeGenerator.Generate(aParentRequest, lRequestDTO, lReferenceDate, lParentRequestTemplate.SC_UC)
                    End If
                End If
            End If

            ' An empty or missing description keeps the template's description set in
            ' FillRequestWithDefaultData.
            If Not String.IsNullOrEmpty(aParams.Description) Then
                lRequest.DESCRIPTION = aParams.Description
            End If

            Return lRequest

        End Function

        ''' <summary>
        ''' Takes the default life cycle and LOG_HS from the cached settings for the request object
        ''' type. LC_VERSION is set only when the cache reports a non-zero current version for that
        ''' life cycle, so a zero leaves it unset.
        ''' </summary>
        Private Sub SetRequestDefaultValues(aRequest As RequestRecord)

            Dim lRndvObjects As RndvObjects = Me.Session.Cache.GetRndvObjects(ObjectType.Request, Me.Session.Context)

            aRequest.LC = lRndvObjects.DEF_LC
            aRequest.LOG_HS = lRndvObjects.LOG_HS
            Dim lCurrentLifeCycleVersion = Session.Cache.GetCurrentLifeCycleVersion(aRequest.LC, Session.Context)
            If lCurrentLifeCycleVersion <> Decimal.Zero Then
                aRequest.LC_VERSION = lCurrentLifeCycleVersion
            End If
            aRequest.SS = 1000000D
            aRequest.ALLOW_MODIFY = AllowModify.Inherit
            aRequest.ACTIVE = NullableBool.Null
        End Sub
#End Region

#End Region

        ''' <summary>
        ''' Both arguments are required, or RequestTemplateRequired is thrown. A version of -1 means
        ''' the template's active version, and Nothing is returned when that version is not found or
        ''' not active. For example, id 7 with version -1 and active version 3 looks up (7, 3). Any
        ''' other version is looked up directly, and the lookup itself may return Nothing.
        ''' </summary>
        Private Function GetValidatedRequestTemplate(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?) As RequestTemplateRecord
            If aRequestTemplateId Is Nothing OrElse aRequestTemplateVersion Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestTemplateRequired"))
            End If
            Dim lRequestTemplateVersion As Decimal
            If aRequestTemplateVersion = -1 Then
                Dim lVersion = VersionValidator.TryGetActiveVersion(Of RequestTemplateRecord)(aRequestTemplateId.Value, aRequestTemplateVersion.Value)
                If lVersion Is Nothing OrElse lVersion.IsActive = False Then
                    Return Nothing
                End If
                lRequestTemplateVersion = lVersion.Version
            Else
                lRequestTemplateVersion = CDec(aRequestTemplateVersion)
            End If
            Return Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplateId, lRequestTemplateVersion)
        End Function

        ''' <summary>
        ''' For a template relation whose child version is -1, returns the version of the child
        ''' template marked ACTIVE = 1. If none is active, -1 is returned unchanged. SingleOrDefault
        ''' throws when more than one version is active. Any other child version is returned as
        ''' stored.
        ''' </summary>
        Private Function GetRequestTemplateVersion(rndvRtRt As RequestTemplateRelation) As Decimal?

            With rndvRtRt

                If .RT_CHILD_VERSION = -1 Then
                    Dim lRt = Session.Context.RndvRt.Where(Function(lEntity) lEntity.RT = .RT_CHILD AndAlso CInt(lEntity.ACTIVE) = 1).SingleOrDefault()
                    If lRt Is Nothing Then
                        Return .RT_CHILD_VERSION
                    Else
                        Return lRt.VERSION
                    End If
                Else
                    Return .RT_CHILD_VERSION
                End If

            End With
        End Function

#End Region

#End Region

    End Class
End Namespace
