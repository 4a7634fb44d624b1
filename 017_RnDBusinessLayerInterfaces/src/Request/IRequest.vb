Imports RnD.BusinessLayer.Interfaces.InfoCard

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Request

    ''' <summary>
    ''' Interface of a request.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IRequest
        Inherits IAssignRemoveInfoCard

        ''' <summary>
        ''' Updates the current request with information from aNewRequest params
        ''' </summary>
        ''' <param name="aNewRequest">Destination request.</param>
        ''' <param name="aOldRequest">Source request - each property that was changed will be
        ''' copied from the source to the destination request.</param>
        ''' <remarks></remarks>
        Sub UpdateRequestInfoDetails(aNewRequest As Model.RequestFullDTO, aOldRequest As Model.RequestFullDTO)

        ''' <summary>
        ''' Takes the same new and old pair as UpdateRequestInfoDetails. Access rights and
        ''' attributes are updated through IRequestAccessRights and IRequestAttributes.
        ''' </summary>
        Sub UpdateRequest(aNewRequest As Model.RequestFullDTO, aOldRequest As Model.RequestFullDTO)

        ''' <summary>
        ''' Get the request with defined id
        ''' </summary>
        ''' <param name="aRequestId">aRequestId contains the unique identifier of the current request</param>
        ''' <returns>the request full information</returns>
        ''' <remarks></remarks>
        Function GetFull(aRequestId As Decimal?) As Model.RequestFullDTO
        ''' <summary>
        ''' Overload by short description. Any String argument selects this overload, so an id
        ''' passed as a string does not reach the Decimal? overload.
        ''' </summary>
        Function GetFull(aShortDescription As String) As Model.RequestFullDTO

        ''' <summary>
        ''' Get the request with defined id
        ''' </summary>
        ''' <param name="aRequestId">aRequestId contains the unique identifier of the current request</param>
        ''' <returns>the request header information</returns>
        ''' <remarks></remarks>
        Function GetHeader(aRequestId As Decimal?) As Model.RequestHeaderDTO
        ''' <summary>
        ''' Overload by short description. A String argument selects it over the Decimal? id
        ''' overload.
        ''' </summary>
        Function GetHeader(aShortDescription As String) As Model.RequestHeaderDTO

        ''' <summary>
        ''' Returns pivot table header rows for the grid. The request id is not nullable here,
        ''' unlike GetHeader.
        ''' </summary>
        Function GetHeaderItem(ByVal aRequestId As Decimal) As List(Of RnDSuiteGrid.RndSuitePivotTableHeaderCellRowsDTO)

        ''' <summary>
        ''' Get the request with defined id.
        ''' </summary>
        ''' <param name="id">id contains the unique identifier of the current request.</param>
        ''' <returns>The request full information of the requrest with the given id.</returns>
        ''' <remarks></remarks>
        Function GetInfoDetails(ByVal id As Decimal?) As Model.RequestFullDTO

        ''' <summary>
        ''' Get all mandatory fields from Request.
        ''' </summary>
        ''' <param name="aRequest">Request.</param>
        ''' <returns>An Enumerable collection of mandatory infofields.</returns>
        ''' <remarks></remarks>
        Function GetMandatoryInfoFields(aRequest As Model.RequestFullDTO) As IEnumerable(Of InfoFieldFullDTO)

        ''' <summary>
        ''' Create a new request based on request templates
        ''' </summary>
        ''' <param name="aRequestTemplate">aRequestTemplate contains the unique identifier of the current request Template; This property should be defined if the request comes from a preference.</param>
        ''' <param name="aRequestTemplateVersion">aRequestTemplateVersion contains the version of the unique identifier of the current request Template; This property should be defined if the request comes from a preference.</param>
        ''' <param name="aTaskFilterDtos">aTaskFilterDto contains the information of set of filters where the current request will be visible;</param>
        ''' <param name="aRequestFullDTO">Gets or sets the ID of the current request. If the request ID exists in the database (repository) this means that we want update the existing request  otherwise is a new request (create);</param>
        ''' <param name="aContext">Context collection.</param>
        ''' <returns>A request dto</returns>
        ''' <remarks></remarks>
        Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aTaskFilterDtos As List(Of TaskFilterDTO), Optional aRequestFullDTO As RequestFullDTO = Nothing, Optional aContext As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO
        ''' <summary>
        ''' Takes a preference of type RqCreateSc instead of task filters. Context can be passed as
        ''' a dictionary and as a list at the same time. The fourth position is aRequestFullDTO, so
        ''' setting only the short description needs a named argument.
        ''' </summary>
        Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aPreference As RqCreateSc, Optional aRequestFullDTO As RequestFullDTO = Nothing, Optional aContext As Dictionary(Of String, String) = Nothing, Optional aContextList As List(Of ContextKeyDTO) = Nothing, Optional aRequestShortDescription As String = "") As RequestFullDTO
        ''' <summary>
        ''' The short and long description are required and follow the preference. A positional call
        ''' with two strings after the preference resolves to this overload.
        ''' </summary>
        Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aPreference As RqCreateSc, aRequestShortDescription As String, aRequestDescription As String, Optional aRequestFullDTO As RequestFullDTO = Nothing, Optional aContext As Dictionary(Of String, String) = Nothing, Optional aContextList As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO

        ''' <summary>
        ''' Create a replicate of the actual object.
        ''' </summary>
        ''' <returns>The replicate of an object.</returns>
        ''' <remarks>ShortDescription must not be copied.</remarks>
        Function Copy(ByVal aRequest As Decimal?) As RequestFullDTO

        ''' <summary>
        ''' Plan a series of request based on the cycles count.
        ''' </summary>
        ''' <param name="aRequestTemplate">aRequestTemplate contains the unique identifier of the current request Template; This property should be defined if the request comes from a preference.</param>
        ''' <param name="aRequestTemplateVersion">aRequestTemplateVersion contains the version of the unique identifier of the current request Template; This property should be defined if the request comes from a preference.</param>
        ''' <param name="aReferenceDate">aReferenceDate reference date for for the first request in time.</param>
        ''' <param name="aNumberOfRequests">Number of request to be created.</param>
        ''' <param name="aContext">Context collection.</param>
        ''' <returns>List of request populated with information - based on frequency of the directed request object.</returns>
        ''' <remarks>Each request has short description set based on template. Default values are set for the
        ''' long description and expected finish.</remarks>
        Function PlanRequest(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aReferenceDate As DateTimeOffset, ByVal aNumberOfRequests As Decimal, Optional aContext As List(Of ContextKeyDTO) = Nothing) As List(Of Model.RequestFullDTO)

        ''' <summary>
        ''' Assigns samples of the given sample types to the request.
        ''' </summary>
        ''' <param name="aRequest">Request id.</param>
        ''' <param name="aSampleTypes">Sample types to be assigned.</param>
        ''' <param name="aSequential">Whether the samples are created sequentially.</param>
        ''' <param name="aChildSampleShortDescription">Short description of the child samples.</param>
        ''' <returns>The assigned samples.</returns>
        ''' <remarks></remarks>
        Function AssignSamples(ByVal aRequest As Decimal?, ByVal aSampleTypes As IEnumerable(Of Model.AssignedSampleTypeDTO), Optional aSequential As Boolean = False, Optional aChildSampleShortDescription As String = "") As IEnumerable(Of Model.SampleFullDTO)

        ''' <summary>
        ''' Removes the given samples from the request.
        ''' </summary>
        ''' <param name="aRequest">Request id.</param>
        ''' <param name="aSampleIds">Ids of the samples to be removed.</param>
        ''' <remarks></remarks>
        Sub UnAssignSamples(ByVal aRequest As Decimal?, ByVal aSampleIds As IEnumerable(Of Decimal))

        ''' <summary>
        ''' Create the sampling details based on. After the sampling creation samples will have the type and frequency set.
        ''' </summary>
        ''' <param name="aRequestId">Request id.</param>
        ''' <param name="aRequestTemplate">aRequestTemplate contains the unique identifier of the current request Template; This property should be defined if the request comes from a preference</param>
        ''' <param name="aParentRequestDTO">Parent request.</param>
        ''' <param name="aReferenceDate">aReferenceDate reference date for for the first request in time.</param>
        ''' <param name="aContext">Context collection.</param>
        ''' <returns>The current (parent) request dto; the targeted request information will be stored in sample collection in the RequestDTO.</returns>
        ''' <remarks></remarks>
        Function CreateSamplingDetails(ByVal aRequestId As Decimal?, aRequestTemplate As IRequestTemplateInformation, aParentRequestDTO As RequestFullDTO, aReferenceDate As DateTimeOffset, Optional aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of Model.SampleFullDTO)

        ''' <summary>
        ''' Create the sampling details sequential based on the serial number
        ''' </summary>
        ''' <param name="aRequestId">Request id.</param>
        ''' <param name="aRequestTemplate">aRequestTemplate contains the unique identifier of the current request Template; This property should be defined if the request comes from a preference.</param>
        ''' <param name="aReferenceDate">aReferenceDate reference date for for the first request in time.</param>
        ''' <returns>The current (parent) request dto; the targeted request information will be stored in sample collection in the RequestDTO.</returns>
        ''' <remarks></remarks>
        Function CreateSamplingDetailsSequential(ByVal aRequestId As Decimal?, aRequestTemplate As IRequestTemplateInformation, aReferenceDate As DateTime) As IEnumerable(Of Model.SampleFullDTO)

        ''' <summary>
        ''' Determine the set of samples which can be assigned to the current request.
        ''' </summary>
        ''' <param name="aId">Request Id.</param>
        ''' <returns>A set of sample type and objects.</returns>
        ''' <remarks>Objects will be containing status information classified as new, for assign, assigned to this request, assigned to parent request and more ...
        ''' Assignment of samples to this request is allowed based on request preferences.
        ''' Some button could be used;
        ''' Assign of the samples must be possible in a grid where the rows are representing samples and the columns are representing
        ''' cycles. Cycle 0 is reserved for assign type samples. All other samples have their targeted cycle calculated based on frequency
        ''' and the targeted cycle parameter.</remarks>
        Function GetAssignableSamples(ByVal aId As Decimal?) As IQueryable(Of Model.AssignableSampleTypeDTO)

        ''' <summary>
        ''' Get the request children request objects
        ''' </summary>
        ''' <param name="aRequestId">Request id.</param>
        ''' <returns>The child requests ids.</returns>
        ''' <remarks></remarks>
        Function GetChildRequests(ByVal aRequestId As Decimal?) As IQueryable(Of Decimal)

        ''' <summary>
        ''' Determine the list of request which can be assigned.
        ''' </summary>
        ''' <param name="aRequest">A request.</param>
        ''' <param name="aRequestType">Request type which will be assigned.</param>
        ''' <returns>The list with requests based on preferences and status.</returns>
        ''' <remarks>Request ID's will help to display the request short description and request type
        ''' will provide you the information about the set of templates which can be assigned.</remarks>
        Function GetAssignableRequests(ByVal aRequest As Decimal?, ByVal aRequestType As String) As IQueryable(Of Model.AssignableRequestTemplateDTO)

        ''' <summary>
        ''' Assigns child requests based on the given request templates.
        ''' </summary>
        ''' <param name="aId">Request id.</param>
        ''' <param name="aRequestTemplates">Request templates to be assigned.</param>
        ''' <param name="aChildRequestShortDescription">Short description of the child requests.</param>
        ''' <remarks></remarks>
        Sub AssignRequests(ByVal aId As Decimal?, ByVal aRequestTemplates As IEnumerable(Of Model.AssignedRequestTemplateDTO), Optional aChildRequestShortDescription As String = "")

        ''' <summary>
        ''' Canceles the request.
        ''' </summary>
        ''' <param name="aRequestId">Request id.</param>
        ''' <remarks></remarks>
        Sub Cancel(aRequestId As Decimal?)

        ''' <summary>
        ''' Gets the request's samples
        ''' </summary>
        ''' <param name="aRequestId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetSamples(aRequestId As Decimal?) As IEnumerable(Of Decimal)

        ''' <summary>
        ''' Validates that all required comments are filled in when necessary.
        ''' </summary>
        ''' <param name="requestFullDto">RequestFullDTO (new version to be updated)</param>
        ''' <param name="aRequestId">RequestId (for attributes)</param>
        ''' <remarks></remarks>
        Sub CheckRequiredComments(requestFullDto As RequestFullDTO, aRequestId As Decimal?)

        ''' <summary>
        ''' Get request with DetailsInternal Infocards loaded.
        ''' </summary>
        ''' <param name="aRequestId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetInfoDetailsLazy(aRequestId As Decimal) As RequestFullDTO

        ''' <summary>
        ''' Gets the assigned specifications.
        ''' </summary>
        ''' <param name="aRequestId">The request id.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetAssignedSpecifications(ByVal aRequestId As Decimal) As IEnumerable(Of Belmebex.Model.AssignedSpecificationDTO)

        ''' <summary>
        ''' Gets the assigned plates.
        ''' </summary>
        ''' <param name="aRequestId">The request id.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetAssignedPlates(ByVal aRequestId As Decimal) As IEnumerable(Of PlateFullDTO)

        ''' <summary>
        ''' Assign phantom objects to request. Only specifications are handled as phantom assignment.
        ''' </summary>
        ''' <param name="aId">The request id.</param>
        ''' <param name="aObjectType">The object type.</param>
        ''' <param name="aObjects">List of ids and versions of actual phantom objects.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function AssignPhantomObjectToRequest(ByVal aId As Decimal, ByVal aObjectType As Global.RnD.Common.Enums.ObjectType, ByVal aObjects As List(Of Global.RnD.Common.Interfaces.GenericDTOKeys)) As AssignObjectToRequestResponseDTO

        ''' <summary>
        ''' Assigns object to request.
        ''' </summary>
        ''' <param name="aId">The request id.</param>
        ''' <param name="aObjectType">The object type.</param>
        ''' <param name="aObjects">List of pairs with ID and version of actual objects.</param>
        ''' <returns>Standard response - missing roles per assigned object and valid type and dirrection.</returns>
        ''' <remarks></remarks>
        Function AssignObjectToRequest(aId As Decimal, aObjectType As ObjectType, aObjects As List(Of Global.RnD.Common.Interfaces.GenericDTOKeys)) As AssignObjectToRequestResponseDTO

        ''' <summary>
        ''' The object is removed by type and id, without a version. RemoveAssignedSpecification is
        ''' the variant that also takes a version.
        ''' </summary>
        Sub RemoveAssignedObject(aId As Decimal, aObjectType As ObjectType, aObjectId As Decimal, aDescription As String)

        ''' <summary>
        ''' Specifications are removed by id and version, matching AssignPhantomObjectToRequest,
        ''' which takes ids with versions.
        ''' </summary>
        Sub RemoveAssignedSpecification(aId As Decimal, aObjectId As Decimal, aObjectVersion As Decimal, aDescription As String)

        ''' <summary>
        ''' Gets the request template type description based on its code.
        ''' </summary>
        ''' <param name="aRequestTemplateType">Code value for which the description is needed.</param>
        ''' <returns>Request template type description.</returns>
        ''' <remarks></remarks>
        Function GetRequestTemplateTypeDescription(aRequestTemplateType As String) As String

    End Interface
End Namespace
