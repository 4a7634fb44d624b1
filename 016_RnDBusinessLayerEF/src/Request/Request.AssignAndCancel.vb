' Handles request trees: it creates child requests from templates under an existing parent,
' cancels a request with its samples and children, collects sample ids, checks required comments
' recursively and builds a detail view with some parts left empty. AssignRequests reads the parent
' header, finds the next free link sequence, then creates and links one child per template copy.
' Cancel and CheckRequiredComments call themselves for each child request, so their work reaches
' the whole tree. GetSamples and AssignRequests read entities through the shared Session.Context.
Imports PostSharp.Aspects
Imports PostSharp.Extensibility
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Stubs
Imports System.Data.Entity
Imports RnD.Model.EF.ExtensionMethods
Imports System.Linq.Expressions
Imports RnD.Customizations.Logger
Imports AutoMapper

Namespace Request

Partial Friend Class Request
    Inherits BusinessObject
    Implements IRequest

    ''' <summary>
    ''' Create new requests and assign them into the parent request.
    ''' </summary>
    Public Sub AssignRequests(aRequest As Decimal?, aRequestTemplates As IEnumerable(Of AssignedRequestTemplateDTO), Optional aChildRequestShortDescription As String = "") Implements IRequest.AssignRequests

        Dim lRequestDTO As RequestHeaderDTO = GetHeader(aRequest)

        ' An unknown parent id fails here, before any child request is created or linked.
        If lRequestDTO Is Nothing Then
            Throw New BusinessException(String.Format(CustomConstants.Culture, "Request {0} does not exist!", aRequest), BusinessError.RqDoesNotExist)
        End If

        ' Link sequences start at 0 when the parent has no links yet. Otherwise they start one
        ' past the highest stored SEQ, so stored SEQ values 0, 1 and 4 give 5.
        Dim lMaxSeq As Decimal = 0
        Dim lRndvRqQuery = From lRqRq In Session.Context.RndvRqRq
                       Where lRqRq.RQ = lRequestDTO.ID.Value
                       Select lRqRq.SEQ

        ' Checking Any first avoids calling Max on an empty set.
        If lRndvRqQuery.Any() Then
            lMaxSeq = lRndvRqQuery.Max() + 1
        End If

        Dim lRqEntity As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, lRequestDTO.ID)
        ' Context keys are taken once from the parent entity, and every child created below
        ' receives the same keys.
        Dim lContextKeys = ContextKeys.GetContextDetails(lRqEntity)

        For Each lAssignedRequestTemplateDTO As AssignedRequestTemplateDTO In aRequestTemplates
            ' The template is validated once per DTO entry, not once per copy.
            Dim lRTData As RequestTemplateRecord = GetValidatedRequestTemplate(lAssignedRequestTemplateDTO.ID, lAssignedRequestTemplateDTO.Version)

            ' Count copies are created. A Count of 0 or less creates none.
            For lCount As Integer = 1 To lAssignedRequestTemplateDTO.Count
                Dim lChildInitializerStub As New InitializerStub()
                ' Each child gets a new id from the sequence generator before it is created.
                lChildInitializerStub.RequestId = SequenceGenerator.GetSequence(Of RequestRecord)()
                lChildInitializerStub.Template = lAssignedRequestTemplateDTO.ID
                lChildInitializerStub.TemplateVersion = lRTData.VERSION
                lChildInitializerStub.ShortDescription = aChildRequestShortDescription
                Dim lExtendedParameters As New List(Of ExtendedParameter)
                Dim lRequestDTOItem As RequestFullDTO = CreateRequestInternal(lChildInitializerStub, lExtendedParameters, RqCreateSc.Undefined, lContextKeys, Nothing, lRequestDTO)
                ' If creation returns Nothing, the child is not linked and no sequence number is
                ' used up.
                If Not lRequestDTOItem Is Nothing Then
                    AddRequestInRequestSpecificEntities(lRequestDTO, lRequestDTOItem, lMaxSeq)
                    ' Each link takes the current sequence and then advances it. With lMaxSeq at 5
                    ' and three copies, the links get 5, 6 and 7.
                    lMaxSeq += 1
                    ' When the template defines child templates, CreateRequest is called again
                    ' with the new child and the same context keys.
                    If lRTData.ChildRequestTemplates.Any() Then
                        CreateRequest(lRTData.RT, lRTData.VERSION, Nothing, lRequestDTOItem, lContextKeys)
                    End If
                End If
            Next
        Next

    End Sub


    Public Sub Cancel(aRequestId As Decimal?) Implements IRequest.Cancel
        Dim lRequestDTO As RequestFullDTO = GetFull(aRequestId)
        Dim lStatusModifier As New Common.StatusModifier(Session)
        Dim lTimeNowInClientTimeZone As DateTimeOffset = TimeZone.ClientTimeZoneNow()
        ' The request's own status is cancelled first, and the same client-time timestamp is
        ' passed for both time arguments.
        lStatusModifier.Cancel(lRequestDTO, lTimeNowInClientTimeZone, lTimeNowInClientTimeZone)

        ' Failures are collected instead of rethrown at once, so one failing sample or child does
        ' not stop the others from being cancelled.
        Dim lErrors As New List(Of Exception)

        For Each lSample As SampleFullDTO In lRequestDTO.Samples
            Try
                Sample.Cancel(lSample.ID)
            Catch lException As Exception
                lErrors.Add(lException)

            End Try
        Next

        ' The recursive Cancel handles each child's own samples and grandchildren. Its
        ' AggregateException is added here as a single error.
        For Each lRequestDTO In lRequestDTO.ChildRequests
            Try
                Cancel(lRequestDTO.ID)
            Catch lException As Exception
                lErrors.Add(lException)
            End Try
        Next

        ' All collected failures surface together after every sample and child has been attempted.
        If lErrors.Count > 0 Then
            Throw New AggregateException(lErrors)
        End If
    End Sub

    Public Function GetSamples(aRequestId As Decimal?) As IEnumerable(Of Decimal) Implements IRequest.GetSamples
        'If certain samples have been removed from a request in the current context, then query of rnd_v_rq_sc will return additional sample SC
        'of those removed samples. Thus to avoid it a nested query is done
        Dim lRqSc = (From lRndvRqSc As Global.RnD.Model.EF.RndvRqSc In Session.Context.RndvRqSc
                         Where lRndvRqSc.RQ = aRequestId.Value)
        ' These are the sample ids of links already stored for the request.
        Dim lSamples As List(Of Decimal) = lRqSc.Select(Function(x) x.SC).ToList()


        ' Links added to the change tracker but not yet saved are appended, so the result also
        ' reflects unsaved assignments.
        Dim lRqScInContext = From lRqSc1 In Session.Context.ChangeTracker.Entries(Of Global.RnD.Model.EF.RndvRqSc)()
                            Where IsSameRndvRqSc(lRqSc1, aRequestId)
                             Select lRqSc1.Entity.SC

        lSamples.AddRange(lRqScInContext)
        Return lSamples
    End Function

    ''' <summary>
    ''' A link of the request that was added in this context and is not saved yet.
    ''' </summary>
    Private Shared Function IsSameRndvRqSc(aEntry As Infrastructure.DbEntityEntry(Of Global.RnD.Model.EF.RndvRqSc), aRequestId As Decimal?) As Boolean
        Return aEntry.State = EntityState.Added AndAlso aEntry.Entity.RQ = aRequestId
    End Function

    Public Sub CheckRequiredComments(aRequest As RequestFullDTO, aRequestId As Decimal?) Implements IRequest.CheckRequiredComments

        ' Child requests are checked first, each with its own id, so an exception from a child
        ' stops the check before this request's own info cards, attributes and samples.
        If Not aRequest.ChildRequests Is Nothing Then
            For Each lRequest As RequestFullDTO In aRequest.ChildRequests
                CheckRequiredComments(lRequest, lRequest.ID)
            Next
        End If
        If Not aRequest.InfoCards Is Nothing Then
            InfoCards.CheckCommentRequired(aRequest.InfoCards.ToList(), aRequestId)
        End If

        If Not aRequest.Attributes Is Nothing Then
            ' PathIds hold the attribute id, the sequence (0 when absent) and the version.
            Dim lAttributeHelpers As List(Of AttributeHelper) =
                aRequest.Attributes.Select(Function(lAu) New AttributeHelper() With {
                    .AttributeId = lAu.ID.Value,
                    .AttributeVersion = lAu.ObjectVersion.Value,
                    .Comment = lAu.Comment,
                    .Value = lAu.Value,
                    .PathIds = New Decimal() {lAu.ID.Value, If(lAu.Sequence.HasValue, lAu.Sequence.Value, 0D), lAu.ObjectVersion.Value}
                    }).ToList()
            Attributes.CheckCommentRequired(Of RndvRqAu)(lAttributeHelpers, aRequestId)
        End If

        If Not aRequest.Samples Is Nothing Then
            For Each lSmpl As SampleFullDTO In aRequest.Samples
                Sample.CheckRequiredComments(lSmpl, lSmpl.ID)
            Next
        End If

    End Sub

    Public Function GetInfoDetailsLazy(aRequestId As Decimal) As RequestFullDTO Implements IRequest.GetInfoDetailsLazy
        Dim lRq As RequestHeaderDTO = GetHeader(aRequestId)
        ' Assignable request types are set on the header from the templates matching its
        ' TemplateId, before the header is mapped to the full DTO.
        Requests.SetAssignableRequestTypes(lRq, Session.Context.RndvRt.Where(Function(x) lRq.TemplateId.Value = x.RT).ToList())

        Dim lRequestDetail As RequestFullDTO = Mapper.Map(Of RequestHeaderDTO, RequestFullDTO)(lRq)
        If Not lRequestDetail Is Nothing Then
            ' Info cards and child requests start as empty lists here, while attributes,
            ' locations, access rights and sample headers are loaded.
            lRequestDetail.InfoCards = New List(Of InfoCardFullDTO)()
            lRequestDetail.Attributes = Attributes.GetHeaders(aRequestId)
            lRequestDetail.LocationTypes = Locations.GetRequestLocations(aRequestId)
            lRequestDetail.AccessRights = AccessRights.GetHeaders(aRequestId)
            lRequestDetail.ChildRequests = New List(Of RequestFullDTO)()
            Dim lSamples As List(Of SampleFullDTO) = Samples.GetHeaders(aRequestId).ToList()
            Dim lSampleDetail As List(Of SampleFullDTO) = lSamples.Select(Function(sampleHeaderDto) Mapper.Map(Of SampleHeaderDTO, SampleFullDTO)(sampleHeaderDto)).ToList()
            lRequestDetail.Samples = lSampleDetail

            ' The child requests read here are used only to work out the child request class.
            Dim lChildRequestList As List(Of RequestFullDTO) = GetAll(lRequestDetail.ID).ToList()

            If lChildRequestList.Count > 0 Then
                Dim lTempRq As RequestFullDTO = lChildRequestList.First()

                ' Each child is compared with the first one. For classes A, A, B the flag is set
                ' and ChildRqClass becomes empty.
                For Each lChildRq As RequestFullDTO In lChildRequestList
                    If Not lChildRq.RequestClass = lTempRq.RequestClass Then
                        lRequestDetail.HasDistinctChildRqClasses = True
                        lRequestDetail.ChildRqClass = String.Empty
                        Exit For
                    End If
                Next

                ' When every child shares one class, that class is used. With no children, neither
                ' the flag nor ChildRqClass is set here.
                If Not lRequestDetail.HasDistinctChildRqClasses Then
                    lRequestDetail.ChildRqClass = lTempRq.RequestClass
                End If
            End If
        End If

        Return lRequestDetail
    End Function

    Public Function GetAssignedSpecifications(aRequestId As Decimal) As IEnumerable(Of AssignedSpecificationDTO) Implements IRequest.GetAssignedSpecifications
        ' Delegates directly to AssignedSpecifications for the given request id.
        Return AssignedSpecifications.GetAssignedSpecifications(aRequestId)
    End Function

End Class

End Namespace
