' Reads and updates requests through the EF context held by Session. GetAssignedPlates and the two
' GetHeader overloads read data and map it to DTOs. UpdateRequest compares a new DTO with an old
' one and passes only the changed parts to the attribute, access-right, location, info-card,
' sample, formula and child updaters, recursing into child requests. UpdateRequestInfoDetails runs
' first, so a failed authorization check stops the update before any nested part is touched.
' CreateChildRequest builds child requests from a template's child templates and recurses through
' CreateRequest when a child template has children of its own.
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.BusinessLayer.Interfaces.Session
Imports RnD.BusinessLayer.Interfaces.Infra
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.Validators
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SearchSpec
Imports RnD.BusinessLayer.EF.Common
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Formulation
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Exceptions
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Logger
Imports RnD.Model

Namespace Request
''' <summary>
''' The request's class exposure
''' </summary>
''' <remarks></remarks>
Partial Friend Class Request
    Inherits BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Request.IRequest

    ''' <summary>
    ''' Queries start from the request-to-plate link rows, not the plates, so only plates linked to
    ''' aRequestId are returned. The result is an unexecuted query, so it runs against
    ''' Session.Context only when the caller enumerates it.
    ''' </summary>
    Public Function GetAssignedPlates(ByVal aRequestId As Decimal) As IEnumerable(Of PlateFullDTO) Implements RnD.BusinessLayer.Interfaces.Request.IRequest.GetAssignedPlates

        ' The second Where drops link rows whose plate navigation is Nothing, so the mapper never
        ' receives a missing plate.
        Return Session.Context.RndvRqPl _
            .Include("RndvPl") _
            .Include("RndvRq") _
            .Where(Function(lPlate) lPlate.RQ = aRequestId) _
            .Select(Function(aX) aX.RndvPl) _
            .Where(Function(item) item IsNot Nothing) _
            .Select(CustomMapper.RndvPl_FullDto)

    End Function

    ''' <summary>
    ''' Update a request information
    ''' </summary>
    ''' <param name="aNewRequest">An object containing the modification to apply</param>
    ''' <param name="aOldRequest">An object representing the current state</param>
    ''' <remarks></remarks>
    Friend Sub UpdateRequestInfoDetails(ByVal aNewRequest As RequestFullDTO, ByVal aOldRequest As RequestFullDTO) Implements RnD.BusinessLayer.Interfaces.Request.IRequest.UpdateRequestInfoDetails
        Dim oResult As ComparisonResult
        Dim oAuth As ObjectAuthorization

        'Authorization check     
        oAuth = Session.Authorizer.GetRequestAuthorization(aNewRequest.ID.Value)
        ' An unauthorized caller gets a BusinessException carrying the authorizer's message, and
        ' no comparison or write takes place.
        If Not oAuth.IsAuthorized Then
            Throw New BusinessException(oAuth.AuthorizationResultMessage)
        End If

        'Update info
        oResult = CompareObjectsUtils.GetObjectComparer(GetType(RequestFullDTO)).Compare(aNewRequest, aOldRequest)
        ' UpdateRequestRecord receives the comparison result itself, and it is called only when
        ' the comparer reports at least one difference, so an unchanged request causes no record
        ' update.
        If oResult.Differences.Any() Then
            UpdateRequestRecord(aNewRequest.ID.Value, oResult)
        End If
    End Sub

    ''' <summary>
    ''' Update a request
    ''' </summary>
    ''' <param name="aNewRequest">An object containing the modification to apply</param>
    ''' <param name="aOldRequest">An object representing the current state</param>
    ''' <remarks></remarks>
    Friend Sub UpdateRequest(ByVal aNewRequest As RequestFullDTO, ByVal aOldRequest As RequestFullDTO) Implements RnD.BusinessLayer.Interfaces.Request.IRequest.UpdateRequest
        Dim oOldSample As RnD.BusinessLayer.Interfaces.Model.SampleFullDTO
        Dim oNewSample As RnD.BusinessLayer.Interfaces.Model.SampleFullDTO

        ' Runs first so its authorization check can abort the whole update before any nested
        ' collection is changed.
        UpdateRequestInfoDetails(aNewRequest, aOldRequest)

        'customizations
        Attributes.UpdateAttributes(aNewRequest, aOldRequest)
        AccessRights.UpdateAccessRights(aNewRequest, aOldRequest)
        'locations
        If CheckAndSetNestedProperty(aNewRequest.LocationTypes, aOldRequest.LocationTypes) Then
            ' The update runs only when CheckAndSetNestedProperty returns True and the two
            ' location lists are not both Nothing.
            If Not ((aNewRequest.LocationTypes Is Nothing AndAlso aOldRequest.LocationTypes Is Nothing)) Then
                'Update 
                Locations.Update(aNewRequest.LocationTypes.ToList(),
                                             aOldRequest.LocationTypes.ToList(),
                                             aNewRequest.ObjectType,
                                             aNewRequest.ID,
                                             -1D)

            End If
        End If

        'check info cards
        If CheckAndSetNestedProperty(aNewRequest.InfoCards, aOldRequest.InfoCards) Then
            ' Same gate as for locations; the whole new request is passed as well as its ID.
            If Not (aNewRequest.InfoCards Is Nothing AndAlso aOldRequest.InfoCards Is Nothing) Then
                'Update 
                InfoCards.UpdateInfoCards(aNewRequest.InfoCards.ToList(), aOldRequest.InfoCards.ToList(), aNewRequest.ID, aNewRequest)

            End If
        End If

        'CHECK SAMPLES
        Dim ls_comparer = CompareObjectsUtils.GetObjectComparer(CType(Nothing, Integer?))
        'only for qM or QT
        If Session.Licenses.RnDSuiteQualityManagement OrElse Session.Licenses.RnDSuiteQualityTask Then

            ' Samples are compared only under either quality licence; without one, sample edits in
            ' aNewRequest are ignored here.
            If aNewRequest.Samples IsNot Nothing AndAlso aNewRequest.Samples.Any Then
                ' Samples are paired by index. A new sample with no old sample at its index is
                ' skipped, as UpdateSample needs both.
                For i = 0 To (aNewRequest.Samples.Count - 1)
                    oNewSample = aNewRequest.Samples(i)
                    ' Example: with three new samples and two old ones, index 2 gets Nothing here
                    ' and is skipped by the next line.
                    oOldSample = If(aOldRequest.Samples IsNot Nothing AndAlso i < aOldRequest.Samples.Count, aOldRequest.Samples(i), Nothing)
                    If oOldSample Is Nothing Then Continue For

                    'Treat the difference between specific root objects
                    Dim oDifference = ls_comparer.Compare(oNewSample, oOldSample)

                    'change
                    If oDifference.Differences.Any Then
                        ' Only pairs the comparer finds different are sent to UpdateSample, so
                        ' unchanged samples are not rewritten.
                        Sample.UpdateSample(oNewSample, oOldSample)
                    End If
                Next
            End If

        End If

        'formulation
        If aNewRequest.HasFormulaWorkbench = NullableBool.True Then
            ' Only NullableBool.True triggers the formula update; False or an unset value leaves
            ' the formula workbench untouched.
            FormulaWorkbench.Update(aNewRequest, aOldRequest, True)
        End If

        'request_rq
        If aNewRequest.ChildRequests IsNot Nothing Then
            'Check if list are the same
            For i = 0 To aNewRequest.ChildRequests.Count - 1
                Dim oNewRequest = aNewRequest.ChildRequests(i)
                ' Children are paired by index, like samples, but without a length or Nothing
                ' check on the old list.
                Dim oOldRequest = aOldRequest.ChildRequests(i)

                If ls_comparer.Compare(oNewRequest, oOldRequest).Differences.Any Then
                    ' Each changed child goes through the full UpdateRequest, including its own
                    ' authorization check and its own children, so the recursion follows the depth
                    ' of the request tree.
                    UpdateRequest(oNewRequest, oOldRequest)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Get header requestDTO
    ''' </summary>
    ''' <param name="aRequestId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetHeader(ByVal aRequestId As Decimal?) As RequestHeaderDTO Implements RnD.BusinessLayer.Interfaces.Request.IRequest.GetHeader
        Dim oRequest As RequestRecord
        Dim oResult As RequestHeaderDTO

        ' Looks the request record up by its id; a missing record leads to the translated
        ' RequestNotFound exception below.
        oRequest = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

        If oRequest Is Nothing Then
            Throw New BusinessException(GetTranslatedException("RequestNotFound"))
        End If

        oResult = New RequestHeaderDTO()
        ' Record fields are mapped first so that UserNameLoader can then fill user names into the
        ' same DTO.
        CustomMapper.Map(oRequest, oResult)
        Call (New UserNameLoader(Session)).Load(oResult)

        Return oResult
    End Function

    ''' <summary>
    ''' Get header requestDTO
    ''' </summary>
    ''' <param name="aShortDescription"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetHeader(ByVal aShortDescription As String) As RequestHeaderDTO Implements RnD.BusinessLayer.Interfaces.Request.IRequest.GetHeader
        Dim oResult As RequestHeaderDTO

        ' ToList loads every row with this short description before mapping in memory;
        ' SingleOrDefault returns Nothing when none match and throws InvalidOperationException
        ' when more than one does.
        oResult = Session.Context.RndvRq.Where(Function(lRq) lRq.RQ_VALUE = aShortDescription).ToList().Select(CustomMapper.RndvRq_DtoCompiled).SingleOrDefault()

        If oResult Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("RequestNotFound")))
        End If

        Call (New UserNameLoader(Session)).Load(oResult)

        Return oResult
    End Function

    ''' <summary>
    ''' Create Child Request
    ''' </summary>
    ''' <param name="aFatherRequest"></param>
    ''' <param name="aRequest"></param>
    ''' <param name="aExtendedParameters"></param>
    ''' <param name="aCustomAssignmentContextResolver"></param>
    ''' <param name="aContext"></param>
    ''' <param name="aPreference"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateChildRequest(ByVal aFatherRequest As RequestFullDTO,
                                        ByVal aRequest As RequestTemplateRecord,
                                        ByVal aExtendedParameters As List(Of ExtendedParameter),
                                        ByVal aCustomAssignmentContextResolver As Func(Of IStandardCustomizationObject),
                                        Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing,
                                        Optional ByVal aPreference As RqCreateSc = Nothing) As RequestFullDTO

        ' Replaces any existing ChildRequests with an empty list, so the father ends up holding
        ' only the children created in this call.
        aFatherRequest.ChildRequests = New List(Of RequestFullDTO)
        ' Child templates are processed in POSITION order, which fixes the order children are
        ' added to the father.
        For Each oRequestRequest In aRequest.ChildRequestTemplates.OrderBy(Function(x) x.POSITION)
            If oRequestRequest IsNot Nothing Then
                ' The assignment-frequency result, evaluated at the client time zone's current
                ' time, decides whether this child template produces any requests now.
                Dim oAssignmentResult As Boolean = AssignmentFrequency.GetAssignmentResult(oRequestRequest, ObjectType.RndRequestRequest, TimeZone.ClientTimeZoneNow(), aCustomAssignmentContextResolver, True)

                ' The current AutoDetectChangesEnabled value is saved and put back right after
                ' WHAT is written, so the context's setting is the same afterwards.
                Dim oAutoDetectChangesInitial As Boolean = Session.Context.Configuration.AutoDetectChangesEnabled
                Session.Context.Configuration.AutoDetectChangesEnabled = False
                oRequestRequest.WHAT = What.Origin.GetDescription()
                Session.Context.Configuration.AutoDetectChangesEnabled = oAutoDetectChangesInitial

                If oAssignmentResult Then
                    ' A missing planned count becomes 0, so the loop below runs no times.
                    Dim oPlannedRequests As Decimal = If(Not oRequestRequest.NR_PLANNED_RQ.HasValue, 0D, oRequestRequest.NR_PLANNED_RQ.Value)

                    ' The count goes through its string form: 3D gives "3", and i runs 0 to 2,
                    ' creating three children; a fractional value such as 2.5 gives "2.5", which
                    ' Integer.Parse rejects with a FormatException.
                    For i = 0 To Integer.Parse(oPlannedRequests.ToString()) - 1

                        'Preload myself
                        Dim oChildInitializer As New Stubs.InitializerStub
                        ' Each child gets a fresh id from the sequence before creation, so every
                        ' child in the loop has its own id.
                        oChildInitializer.RequestId = SequenceGenerator. _
                                                        GetSequence(Of RequestRecord)
                        oChildInitializer.Template = oRequestRequest.RT_CHILD

                        oChildInitializer.TemplateVersion = GetRequestTemplateVersion(oRequestRequest)
                        ' CreateRequestInternal may return Nothing; such a child is neither linked
                        ' nor added to the father.
                        Dim oChildRequest = CreateRequestInternal(oChildInitializer, aExtendedParameters, aPreference, aContext, oRequestRequest, aFatherRequest)

                        If oChildRequest IsNot Nothing Then
                            ' The link id counts only link entities tracked locally in the
                            ' context: with four tracked, the new link gets 5.
                            Dim oRequestRequestId As Integer = Session.Context.RndvRqRq.Local.Count + 1
                            AddRequestInRequestSpecificEntities(aFatherRequest, oChildRequest, oRequestRequestId)
                            aFatherRequest.ChildRequests.Add(oChildRequest)
                            'CREATE FIGLI 
                            Dim oChildTemplate = Session.Context.RndvRt.FindFast(Session.Context, oChildRequest.TemplateId, oChildRequest.TemplateVersion)
                            ' A child whose template has its own child templates is passed back to
                            ' CreateRequest as father, building the next level of the tree.
                            If oChildTemplate.ChildRequestTemplates.Any Then
                                CreateRequest(oChildTemplate.RT,
                                                   oChildTemplate.VERSION,
                                                   aPreference,
                                                   oChildRequest,
                                                   Nothing,
                                                   aContext,
                                                   oChildRequest.ShortDescription)

                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' Returns the same father object it received, now holding the created children.
        Return aFatherRequest
    End Function

End Class
End Namespace
