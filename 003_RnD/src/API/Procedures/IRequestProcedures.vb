Imports RnD.Common
Imports RnD.Model

Namespace API.Procedures
  ''' <summary>
  ''' Request API Procedures
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IRequestProcedures

    ''' <summary>
    ''' Creates a new Request by its ShortDescription
    ''' NOTE: Though this Resturns a request it is not yet persited, use GetRequest to abtain access to the persited object.
    ''' </summary>
    ''' <param name="aShortDescription">The short description.</param>
    ''' <param name="aCreationType">Specify if as from this level creation must be done in depth. NOTE: this is only supported for sampletypes at this moment,
    '''                             other types will be created without depth creation.</param>
    ''' <returns>The created request</returns>
    Function CreateRequest(ByVal aShortDescription As String,
                           Optional aCreationType As Common.Enums.RqCreateSc = Common.Enums.RqCreateSc.NormalCreation) As IRequest


    ''' <summary>
    ''' Creates a new request by providing the id of the requesttemplate the request will be based on
    ''' NOTE: Though this returns a request it is not yet persited, use GetRequest to abtain access to the persited request.
    ''' </summary>
    ''' <param name="aRequestTemplate">The ID of the request type</param>
    ''' <param name="aRequestTemplateVersion">The version of the request type</param>
    ''' <param name="aCreationType">Specify if as from this level creation must be done in depth. NOTE: this is only supported for sampletypes at this moment,
    '''                             other types will be created without depth creation.</param>
    ''' <returns>The newly created request</returns>
    Function CreateRequest(ByVal aRequestTemplate As Nullable(Of Decimal),
                          ByVal aRequestTemplateVersion As Nullable(Of Decimal),
                          Optional aCreationType As Common.Enums.RqCreateSc = Common.Enums.RqCreateSc.NormalCreation) As IRequest

    ''' <summary>
    ''' Gets a Request by its ID
    ''' </summary>
    ''' <param name="aRequestId">The request ID.</param>
    ''' <returns>The request if found, otherwise nothing.</returns>
    Function GetRequest(ByVal aRequestId As Nullable(Of Decimal)) As IRequest

    ''' <summary>
    ''' Returns a request with the provided shortdescription.
    ''' </summary>
    ''' <param name="aShortDescription"></param>
    ''' <returns>The requested request</returns>
    Function GetRequest(ByVal aShortDescription As String) As IRequest

    ''' <summary>
    ''' Creates a copy of a request.
    ''' </summary>
    ''' <param name="aRequestId">The ID of the request to copy.</param>
    ''' <returns>A new request.</returns>
    Function Copy(ByVal aRequestId As Nullable(Of Decimal)) As IRequest


    ''' <summary>
    ''' Gets all the mandatory Info Fields for specific Request and its ShortDescription
    ''' </summary>
    ''' <param name="aRequestShortDescription">The request short description</param>
    ''' <returns>A list of Info Fields</returns>
    ''' <remarks></remarks>
    Function GetRequestMandatoryInfoFields(ByVal aRequestShortDescription As String) As List(Of IInfoField)

    ''' <summary>
    ''' Gets all the mandatory Info Fields for specific Request and its ID
    ''' </summary>
    ''' <param name="aRequestId">The request ID</param>
    ''' <returns>A list of Info Fields</returns>
    ''' <remarks></remarks>
    Function GetRequestMandatoryInfoFields(ByVal aRequestId As Nullable(Of Decimal)) As List(Of IInfoField)


    ''' <summary>
    ''' Changes the status of an request and executes an optional comment text
    ''' </summary>
    ''' <param name="aRequest">The request for which the status is to be changed</param>
    ''' <param name="aStatusId">The id of the new status for the request</param>
    ''' <param name="aComment">An optional comment text</param>
    ''' <remarks></remarks>
    Sub ChangeStatus(ByVal aRequest As IRequest, ByVal aStatusId As Nullable(Of Decimal), Optional aComment As String = Nothing)

    ''' <summary>
    ''' Gets the parent requests of a request
    ''' </summary>
    ''' <returns>An enumerable of requests</returns>
    Function GetParentRequests(ByVal aRequest As IRequest) As IEnumerable(Of IRequest)

    ''' <summary>
    ''' Assign Attribute to Request
    ''' </summary>
    ''' <param name="aRequest">The request</param>
    ''' <param name="aAttribute">The attribute</param>
    ''' <remarks></remarks>
    Sub AssignAttribute(ByVal aRequest As IRequest, aAttribute As IAttribute)

    ''' <summary>
    ''' Remove Attribute from Request
    ''' </summary>
    ''' <param name="aRequest">The request</param>
    ''' <param name="aAttribute">The attribute</param>
    ''' <remarks></remarks>
    Sub RemoveAttribute(ByVal aRequest As IRequest, aAttribute As IAttribute)

    ''' <summary>
    ''' Create a list of samples based on the passed sample types. 
    ''' </summary>
    ''' <param name="aRequest">The Id of the request containing the samples</param>
    ''' <param name="aRequestType">The Id of the requestType</param>
    ''' <param name="aRequestVersion">The version of the request type</param>
    ''' <param name="aReferenceDate">The reference date</param>
    ''' <returns>A list of created samples</returns>
    Function CreateSamplingDetails(ByVal aRequest As Nullable(Of Decimal), aRequestType As Nullable(Of Decimal), aRequestVersion As Nullable(Of Decimal), aReferenceDate As Date) As IEnumerable(Of ISample)

    ''' <summary>
    ''' Assign a list of samples based on the passed sample type. 
    ''' </summary>
    ''' <param name="aRequest">The parent request</param>
    ''' <param name="aSampleTypes">The samples types</param>
    ''' <returns>A list of assigend samples</returns>
    Function AssignSamples(ByVal aRequest As IRequest, ByVal aSampleTypes As IEnumerable(Of ITemplateInfo)) As IEnumerable(Of ISample)

    ''' <summary>
    ''' Remove sample from request
    ''' </summary>
    ''' <param name="aRequest">The parent request containing the samples</param>
    ''' <param name="aSampleIds">The sample ids to be removed</param>
    ''' <remarks></remarks>
    Sub UnAssignSamples(ByVal aRequest As IRequest, aSampleIds As IEnumerable(Of Decimal))

    ''' <summary>
    ''' Gets a request or sample by its short description.
    ''' </summary>
    ''' <param name="aShortDescription">The short description.</param>
    ''' <returns>The initialized Request.</returns>
    Function GetRequestOrSampleByShortDescription(ByVal aShortDescription As String) As IRequest


    ''' <summary>
    ''' Assign a specification to a request
    ''' </summary>
    ''' <param name="aParentRequest">The request to which the specification has to be assigned</param>
    ''' <param name="aSpec">The specification to assign</param>
    Sub AssignSpecification(ByVal aParentRequest As Global.RnD.Model.IRequest, ByVal aSpec As Global.RnD.Model.ISpecification)

    ''' <summary>
    ''' Assign a specification to a request
    ''' </summary>
    ''' <param name="aParentRequestId">The request id to which the specification has to be assigned</param>
    ''' <param name="aSpecId">The specification id to assign</param>
    ''' <param name="aSpecVersion">The specification version to assign</param>
    Sub AssignSpecification(ByVal aParentRequestId As Decimal, ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal)

    ''' <summary>
    ''' Assign a sample to a request
    ''' </summary>
    ''' <param name="aParentRequest">The request to which the sample has to be assigned</param>
    ''' <param name="aSample">The sample to assign</param>
    Sub AssignSample(ByVal aParentRequest As Global.RnD.Model.IRequest, ByVal aSample As Global.RnD.Model.ISample)

    ''' <summary>
    ''' Assign a sample to a request
    ''' </summary>
    ''' <param name="aParentRequestId">The request id to which the sample has to be assigned</param>
    ''' <param name="aSampleId">The sample id to assign</param>
    Sub AssignSample(ByVal aParentRequestId As Decimal, ByVal aSampleId As Decimal)

    ''' <summary>
    ''' Assign a request to another request
    ''' </summary>
    ''' <param name="aParentRequest">The request to which the child request has to be assigned</param>
    ''' <param name="aRequest">The request to assign</param>
    Sub AssignRequest(ByVal aParentRequest As Global.RnD.Model.IRequest, ByVal aRequest As Global.RnD.Model.IRequest)

    ''' <summary>
    ''' Assign a request to another request
    ''' </summary>
    ''' <param name="aParentRequestId">The request id to which another request has to be assigned</param>
    ''' <param name="aRequestId">The request id to assign</param>
    Sub AssignRequest(ByVal aParentRequestId As Decimal, ByVal aRequestId As Decimal)

    ''' <summary>
    ''' Get all active requests
    ''' </summary>
    ''' <returns>The active requests</returns>
    Function GetActiveRequests() As List(Of IRequest)

    ''' <summary>
    ''' Get all active requesttypes
    ''' </summary>
    ''' <returns>The active requesttypes</returns>
    Function GetActiveRequestTypes() As List(Of IRequestType)

  End Interface
End Namespace
