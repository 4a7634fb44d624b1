' Builds read models of a request and changes which samples are linked to it. GetInfoDetails and
' both GetFull overloads map the request header to a RequestFullDTO and then fill it with info
' cards, attributes, location types, access rights, samples and child requests. GetInfoDetails
' maps only sample headers and leaves the children empty, while GetFull loads everything through
' GetDetails. GetHeaderItem passes the lighter GetInfoDetailsLazy result through the pivot header
' layout. AssignSamples resolves the request and its template version before handing off to a
' sampling creator, and UnAssignSamples removes sample links from the request's collection.
Imports AutoMapper
Imports PostSharp.Patterns.Diagnostics
Imports TimeZone = RnD.MultiTimezone.NodaTime.TimeZone
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.PivotTable.Helpers
Imports RnD.BusinessLayer.EF.TaskManagement
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request
    Partial Friend Class Request
        Inherits BusinessObject

        Implements IRequest

        <Log>
        Public Function GetHeaderItem(aRequestId As Decimal) As List(Of RndSuitePivotTableHeaderCellRowsDTO) Implements IRequest.GetHeaderItem

            Dim lRequestFullDTO = GetInfoDetailsLazy(aRequestId)
            ' The layout comes from the session task and the rqlistRqHeaderLy preference, and it
            ' is loaded even when the request is not found.
            Dim lHeaderLayoutIntermediate = Layout.GetHeaderLayout(Session.Task, Preferences.rqlistRqHeaderLy)
            Dim lHeaderItem As List(Of RndSuitePivotTableHeaderCellRowsDTO)

            If lRequestFullDTO IsNot Nothing Then

                lHeaderItem = PivotTableHelper.PivotTableHeaderSource.GetLayoutResult(lRequestFullDTO, lHeaderLayoutIntermediate)

            Else

                ' An unknown request gives an empty list rather than Nothing, so callers can
                ' iterate the result without a null check.
                lHeaderItem = New List(Of RndSuitePivotTableHeaderCellRowsDTO)()

            End If

            Return lHeaderItem

        End Function

        <Log(AttributeExclude:=True)>
        Public Function GetInfoDetails(aRequestId As Decimal?) As RequestFullDTO Implements IRequest.GetInfoDetails

            ' AutoMapper maps a Nothing source to Nothing, so an unknown request returns Nothing
            ' and none of the detail queries run.
            Dim lResultDTO = Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(GetHeader(aRequestId))
            If lResultDTO IsNot Nothing Then

                lResultDTO.InfoCards = InfoCards.GetAll(aRequestId)

                lResultDTO.Attributes = Attributes.GetHeaders(aRequestId)

                lResultDTO.LocationTypes = Locations.GetRequestLocations(aRequestId)

                lResultDTO.AccessRights = AccessRights.GetHeaders(aRequestId)

                ' Child requests are not loaded here, which keeps this cheaper than GetFull. The
                ' list is empty rather than Nothing.
                lResultDTO.ChildRequests = New List(Of RequestFullDTO)

                ' Reading Value requires aRequestId to hold an id. The earlier header lookup does
                ' not check this.
                Dim lListDto = Samples.GetHeaders(aRequestId.Value).ToList()
                ' Each sample header is mapped to a full DTO, so only header fields are filled,
                ' unlike the Sample.GetAll call in GetDetails.
                Dim lSampleList = lListDto.Select(Function(sampleHeaderDto) Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(sampleHeaderDto)).ToList()

                lResultDTO.Samples = lSampleList

            End If

            Return lResultDTO

        End Function

        ''' <summary>
        ''' Get the mandatory info fields related to the request template of the given <paramref name="aRequest"/>
        ''' </summary>
        <Log(AttributeExclude:=True)>
        Friend Function GetMandatoryInfoFields(ByVal aRequest As RequestFullDTO) As IEnumerable(Of InfoFieldFullDTO) Implements IRequest.GetMandatoryInfoFields

            Dim lMandatoryInfoCards As New List(Of InfoFieldFullDTO)
            ' When HasMandatoryInfoFields is false, the result is the empty list and not Nothing.
            ' Otherwise the query flattens the fields of every card and keeps only those marked
            ' ThreeState.Yes.
            If HasMandatoryInfoFields(aRequest) Then _
                lMandatoryInfoCards = (From lIc In aRequest.InfoCards
                                       From lIi In lIc.InfoFields
                                       Where lIi.IsMandatory = ThreeState.Yes
                                       Select lIi).ToList()

            Return lMandatoryInfoCards

        End Function

        ''' <summary>
        ''' Load the request template type description for the given <paramref name="aRequestTemplateType"/>.
        ''' </summary>
        <Log>
        Public Function GetRequestTemplateTypeDescription(ByVal aRequestTemplateType As String) As String Implements IRequest.GetRequestTemplateTypeDescription

            Dim lDescription As String = Nothing

            ' A Nothing template type returns Nothing without querying, and so does a code with no
            ' matching row.
            If aRequestTemplateType IsNot Nothing Then
                ' This matches RT_CL exactly and takes the first matching row's DESCRIPTION.
                Dim lRequestTypeDescription = Session.Context.RndvRtCl.FirstOrDefault(Function(x) x.RT_CL = aRequestTemplateType)
                If lRequestTypeDescription IsNot Nothing Then _
                    lDescription = lRequestTypeDescription.DESCRIPTION
            End If

            Return lDescription

        End Function

        <Log()> Friend Overloads Function GetFull(ByVal aRequestId As Decimal?) As RequestFullDTO Implements IRequest.GetFull

            Dim lResultDTO = Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(GetHeader(aRequestId))

            ' Automatic change detection on the shared context is switched off before the detail
            ' queries run. It is switched off even when the header was not found, and nothing here
            ' turns it back on, so it stays off for later work on Session.Context.
            Session.Context.Configuration.AutoDetectChangesEnabled = False

            If lResultDTO IsNot Nothing Then _
                lResultDTO = GetDetails(lResultDTO)

            Return lResultDTO

        End Function

        ''' <summary>
        ''' This overload works like the id overload but finds the header by short description. Its
        ''' detail loading still uses the ID from the mapped header.
        ''' </summary>
        <Log()> Friend Overloads Function GetFull(ByVal aShortDescription As String) As RequestFullDTO Implements IRequest.GetFull

            Dim lResultDTO = Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(GetHeader(aShortDescription))

            Session.Context.Configuration.AutoDetectChangesEnabled = False

            If lResultDTO IsNot Nothing Then _
                lResultDTO = GetDetails(lResultDTO)

            Return lResultDTO

        End Function

        <Log>
        Private Function GetDetails(aRequest As RequestFullDTO) As RequestFullDTO

            If aRequest IsNot Nothing Then

                aRequest.InfoCards = InfoCards.GetAll(aRequest.ID)

                aRequest.Attributes = Attributes.GetHeaders(aRequest.ID)

                aRequest.LocationTypes = Locations.GetRequestLocations(aRequest.ID)

                aRequest.AccessRights = AccessRights.GetHeaders(aRequest.ID)

                aRequest.Samples = Sample.GetAll(aRequest.ID)

                aRequest.ChildRequests = GetAll(aRequest.ID)

            End If

            Return aRequest

        End Function

        <Log>
        Private Function GetAllChildRequests(lRequest As Decimal, aTaskFactory As TaskFactory) As Task(Of RequestFullDTO)

            Dim lChildRequests As Task(Of RequestFullDTO)

            lChildRequests = aTaskFactory.StartNew(Function() GetFull(lRequest))

            Return lChildRequests

        End Function

        ''' <summary>
        ''' Assign the requested samples to this request.
        ''' If request has a child then samples are assigned to the parent request.
        ''' </summary>
        ''' <param name="aSequential">Only used when the samples to be assigned matches the already assigned samples</param>
        <Log>
        Friend Function AssignSamples(ByVal aRequest As Nullable(Of Decimal), ByVal aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO), Optional aSequential As Boolean = False, Optional aChildSampleShortDescription As String = "") As IEnumerable(Of SampleFullDTO) Implements IRequest.AssignSamples

            Dim lResult As IEnumerable(Of SampleFullDTO)

            Dim lRequest As RndvRq = Session.Context.RndvRq.FindFast(Session.Context, aRequest)

            ' aRequest must hold a value. It is read before the existence check, so a Nothing id
            ' fails here rather than with the BusinessException.
            Dim lRequestId As Decimal = aRequest.Value
            ' A missing request raises a BusinessException tagged RqDoesNotExist, formatted with
            ' the project's culture constant.
            If lRequest Is Nothing Then Throw New BusinessException(String.Format(Constants.CustomConstants.Culture,
                                                                                "Request {0} does not exist!",
                                                                                aRequest),
                                                                    BusinessError.RqDoesNotExist)

            ' Template information is built from the request's RT and RT_VERSION, and both must
            ' have values.
            Dim lRequestTemplateInfo As New RequestTemplate.RequestTemplateInformation(Session, lRequest.RT.Value, lRequest.RT_VERSION.Value)
            ' A template version of -1 makes the method return Nothing without creating any
            ' samples.
            If lRequestTemplateInfo.RequestTemplateVersion = -1 Then
                lResult = Nothing
            ElseIf aSequential Then
                ' Both paths use the client time zone's current time as the reference time for the
                ' new samples. They differ only in the sequential handling.
                lResult = CreateAdditionalSamplingDetailsSequential(lRequestId,
                                                                    lRequestTemplateInfo,
                                                                    TimeZone.ClientTimeZoneNow(),
                                                                    aSampleTypes,
                                                                    aChildSampleShortDescription)
            Else
                lResult = CreateAdditionalSamplingDetails(lRequestId,
                                                          lRequestTemplateInfo,
                                                          TimeZone.ClientTimeZoneNow(),
                                                          aSampleTypes,
                                                          aChildSampleShortDescription)
            End If

            Return lResult

        End Function

        ''' <summary>
        ''' Unassign the requested samples from given request.
        ''' </summary>
        <Log()> Public Sub UnAssignSamples(ByVal aRequest As Nullable(Of Decimal), ByVal aSampleIds As IEnumerable(Of Decimal)) Implements IRequest.UnAssignSamples

            Dim lRequest As RndvRq = Session.Context.RndvRq.FindFast(Session.Context, aRequest)

            For Each lSampleId In aSampleIds

                ' For each id, only the first matching link is removed. Ids not linked to the
                ' request are ignored. The change applies to the request's RndvRqSc collection,
                ' and nothing is saved in this method.
                Dim lRndvRqScToRemove = lRequest.RndvRqSc.FirstOrDefault(Function(reqSample) reqSample.Sc = lSampleId)
                If lRndvRqScToRemove IsNot Nothing Then _
                    lRequest.RndvRqSc.Remove(lRndvRqScToRemove)

            Next

        End Sub

    End Class

End Namespace
