Imports RnD.Model
Imports RnD.Common.Enums
Namespace API.Procedures
''' <summary>
''' Contract for request work from customization scripts. In RequestProcedures, the id-based
''' GetRequest and Copy throw a BusinessException when the id has no value. The short-description
''' lookups also throw a BusinessException when no match exists, so callers never get Nothing back.
''' Each overload that takes an IRequest, ISpecification or ISample reads .ID.Value (and
''' .Version.Value for specifications) and forwards to its Decimal overload, so those ids must be
''' set. ChangeStatus writes a history comment only when the comment is non-empty.
''' CreateSamplingDetails returns an empty sequence when the template version resolves to -1.
''' </summary>
Public Interface IRequestProcedures
    Inherits IProcedure
    ''' <summary>
    ''' Gets request by id
    ''' </summary>
    Function GetRequest(ByVal aRequestId As Decimal?) As IRequest

    ''' <summary>
    ''' Gets request by short description
    ''' </summary>
    Function GetRequest(ByVal aShortDescription As String) As IRequest

    ''' <summary>
    ''' Creates new request
    ''' </summary>
    Function CreateRequest(ByVal aShortDescription As String, Optional ByVal aCreationType As RqCreateSc = RqCreateSc.CR) As IRequest

    ''' <summary>
    ''' Creates new request
    ''' </summary>
    Function CreateRequest(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, Optional ByVal aCreationType As RqCreateSc = RqCreateSc.CR) As IRequest

    ''' <summary>
    ''' Creates request copy of original request
    ''' </summary>
    Function Copy(ByVal aRequestId As Decimal?) As IRequest

    ''' <summary>
    ''' Gets all active requests
    ''' </summary>
    Function GetActiveRequests() As List(Of IRequest)

    ''' <summary>
    ''' Gets all request types
    ''' </summary>
    Function GetActiveRequestTypes() As List(Of IRequestType)

    ''' <summary>
    ''' Get all mandatory fields for request
    ''' </summary>
    Function GetRequestMandatoryInfoFields(ByVal aRequestShortDescription As String) As List(Of IInfoField)

    ''' <summary>
    ''' Get all mandatory fields for request
    ''' </summary>
    Function GetRequestMandatoryInfoFields(ByVal aRequestId As Decimal?) As List(Of IInfoField)

    ''' <summary>
    ''' Changes status of request
    ''' </summary>
    Sub ChangeStatus(ByVal aRequest As IRequest, ByVal aStatusId As Decimal?, Optional ByVal aComment As String = Nothing)
    ''' <summary>
    ''' Gets parent requests
    ''' </summary>
    Function GetParentRequests(aRequest As IRequest) As IEnumerable(Of IRequest)

    ''' <summary>
    ''' Creates new sampling information - calculates quantity and creates new samples
    ''' </summary>
    Function CreateSamplingDetails(ByVal aRequest As Decimal?, ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aReferenceDate As Date) As IEnumerable(Of ISample)

    ''' <summary>
    ''' Assign samples
    ''' </summary>
    Function AssignSamples(ByVal aRequest As IRequest, ByVal aSampleTypes As IEnumerable(Of ITemplateInfo)) As IEnumerable(Of ISample)

    ''' <summary>
    ''' Un-assign samples
    ''' </summary>
    Sub UnAssignSamples(ByVal aRequest As IRequest, aSampleIds As IEnumerable(Of Decimal))

    ''' <summary>
    ''' Assigns attribute to the requests
    ''' </summary>
    Sub AssignAttribute(ByVal aRequest As IRequest, ByVal aAttribute As IAttribute)

    ''' <summary>
    ''' Removes attribute from the requests
    ''' </summary>
    Sub RemoveAttribute(ByVal aRequest As IRequest, ByVal aAttribute As IAttribute)

    ''' <summary>
    ''' Gets request or sample by short description
    ''' </summary>
    Function GetRequestOrSampleByShortDescription(ByVal aShortDescription As String) As IRequest

    ''' <summary>
    ''' Assigns specification to request
    ''' </summary>
    Sub AssignSpecification(ByVal aParentRequest As IRequest, ByVal aSpec As ISpecification)

    ''' <summary>
    ''' Assigns specification to request
    ''' </summary>
    Sub AssignSpecification(ByVal aParentRequestId As Decimal, ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal)

    ''' <summary>
    ''' Assigns sample to request
    ''' </summary>
    Sub AssignSample(ByVal aParentRequest As IRequest, ByVal aSample As ISample)

    ''' <summary>
    ''' Assigns sample to request
    ''' </summary>
    Sub AssignSample(ByVal aParentRequestId As Decimal, ByVal aSampleId As Decimal)

    ''' <summary>
    ''' Assigns request to request
    ''' </summary>
    Sub AssignRequest(ByVal aParentRequest As IRequest, ByVal aRequest As IRequest)

    ''' <summary>
    ''' Assigns request to request
    ''' </summary>
    Sub AssignRequest(ByVal aParentRequestId As Decimal, ByVal aRequestId As Decimal)

End Interface
End Namespace
