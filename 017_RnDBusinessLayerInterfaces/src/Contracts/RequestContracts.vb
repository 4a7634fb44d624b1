' Declares the IRequest operations on an abstract, assembly-internal class. These cover reading
' requests and their headers by id or short description, planning and creating requests from
' templates, and copying and updating them. They also cover assigning and unassigning samples,
' child requests, info cards, specifications and other objects. Most bodies throw
' NotSupportedException with the contract message, a few throw NotImplementedException, and none
' returns data, so any behaviour must come from another IRequest implementation. Several
' operations are overloaded, notably CreateRequest, GetFull and GetHeader, and the overload chosen
' depends on argument types and counts. Option Strict On turns implicit narrowing conversions and
' late binding into compile errors for this file.
Option Explicit On
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Interfaces
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.Common.Enums

Namespace Contracts
    ''' <summary>
    ''' Friend and MustInherit together mean the class can be derived from only inside this assembly
    ''' and is never instantiated itself.
    ''' </summary>
    Friend MustInherit Class RequestContracts
        Implements IRequest

#Region "Interface Implementation for IRequest"

        ''' <summary>
        ''' Returns rows of pivot table header cells for one request id, which is a plain Decimal
        ''' here, unlike the many members that take a nullable request id.
        ''' </summary>
        Public Function GetHeaderItem(aRequestId As Decimal) As List(Of RndSuitePivotTableHeaderCellRowsDTO) Implements IRequest.GetHeaderItem
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Complete information of a request
        ''' </summary>
        ''' <param name="id">The id of the requested request</param>
        ''' <remarks>Parameter can be omitted in case request is in session state.</remarks>
        <OperationContract()>
        Public Function GetInfoDetails(ByVal id As Decimal?) As RequestFullDTO _
        Implements Request.IRequest.GetInfoDetails
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Plans a request - does not actually create a request
        ''' </summary>
        <OperationContract()>
        Function PlanRequest(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aReferenceDate As DateTimeOffset, ByVal aNumberOfRequests As Decimal, Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As List(Of RequestFullDTO) _
        Implements Request.IRequest.PlanRequest
            ' aContext defaults to Nothing, so an implementation has to accept a missing context
            ' list; the count of requests to plan is a Decimal, not an integer type.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Updates a request and saves informational information of a request (not the status information)
        ''' </summary>
        ''' <param name="aNewRequest">The request which needs to be saved</param>
        ''' <remarks>The current request stored on the session is saved.</remarks>
        Public Sub UpdateRequestInfoDetails(ByVal aNewRequest As RequestFullDTO, ByVal aOldRequest As RequestFullDTO) Implements Request.IRequest.UpdateRequestInfoDetails
            ' New and old requests share one type, so swapped arguments still compile; here the
            ' new request is the first parameter.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' One of three CreateRequest overloads. This one takes task filters as its third argument,
        ''' while the others take an RqCreateSc preference there, and its context is a ContextKeyDTO
        ''' list rather than a string dictionary.
        ''' </summary>
        Public Function CreateRequest(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aTaskFilterDtos As List(Of TaskFilterDTO), Optional ByVal aRequestFullDTO As RequestFullDTO = Nothing, Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO Implements Request.IRequest.CreateRequest
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Accepts context both as a string dictionary and as a ContextKeyDTO list, each optional,
        ''' so a caller may pass either, both or neither.
        ''' </summary>
        Public Function CreateRequest(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aPreference As RqCreateSc, Optional ByVal aRequestFullDTO As RequestFullDTO = Nothing, Optional ByVal aContext As Dictionary(Of String, String) = Nothing,
                                          Optional ByVal aContextList As List(Of ContextKeyDTO) = Nothing,
                                          Optional ByVal aRequestShortDescription As String = "") As RequestFullDTO Implements IRequest.CreateRequest
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function Copy(ByVal aRequest As Decimal?) As RequestFullDTO Implements Request.IRequest.Copy
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aSequential is False when omitted. As with every optional default, a call made through
        ''' IRequest uses the interface's declared value, not this one.
        ''' </summary>
        Public Function AssignSamples(ByVal aRequest As Decimal?, ByVal aSampleTypes As IEnumerable(Of AssignedSampleTypeDTO), Optional ByVal aSequential As Boolean = False, Optional ByVal aChildSampleShortDescription As String = "") As IEnumerable(Of SampleFullDTO) Implements Request.IRequest.AssignSamples
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Samples are identified by plain Decimal ids rather than DTOs, and nothing is returned,
        ''' unlike AssignSamples, which returns the sample DTOs.
        ''' </summary>
        Public Sub UnAssignSamples(ByVal aRequest As Decimal?, ByVal aSampleIds As IEnumerable(Of Decimal)) Implements Request.IRequest.UnAssignSamples
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Updates a request and saves informational information of a request (not the status information)
        ''' </summary>
        ''' <param name="aNewRequest">The request which needs to be saved</param>
        ''' <remarks>The current request stored on the session is saved.</remarks>
        Public Sub UpdateRequest(ByVal aRequestFullDTO As RequestFullDTO, ByVal aNewRequest As RequestFullDTO) Implements Request.IRequest.UpdateRequest
            ' Parameter order differs from UpdateRequestInfoDetails: here aNewRequest is the
            ' second parameter and the first is named aRequestFullDTO. Because both share one
            ' type, the compiler cannot detect a swap.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Complete information of a request
        ''' </summary>
        <OperationContract()>
        Function GetFull(ByVal aRequestId As Decimal?) As RequestFullDTO Implements Request.IRequest.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Overloads GetFull by short description. The two overloads differ only in parameter type,
        ''' so a Decimal? argument binds to the id form and a String to this one.
        ''' </summary>
        <OperationContract()>
        Function GetFull(ByVal aShortDescription As String) As RequestFullDTO Implements IRequest.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Returns the RequestHeader information for a given request
        ''' </summary>
        <OperationContract()>
        Function GetHeader(ByVal aRequestId As Decimal?) As RequestHeaderDTO Implements Request.IRequest.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns the RequestHeader information for a given request
        ''' </summary>
        <OperationContract()>
        Function GetHeader(ByVal aShortDescription As String) As RequestHeaderDTO Implements IRequest.GetHeader
            ' Short-description counterpart of the GetHeader above, mirroring the GetFull pair.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function


        ''' <summary>
        ''' Takes the template as an IRequestTemplateInformation and the parent request as a full
        ''' DTO, plus a DateTimeOffset reference date and an optional context list that defaults to
        ''' Nothing.
        ''' </summary>
        Public Function CreateSamplingDetails(ByVal aRequestId As Decimal?, ByVal aRequestTemplate As IRequestTemplateInformation, ByVal aParentRequestDTO As RequestFullDTO, ByVal aReferenceDate As DateTimeOffset, Optional ByVal aContext As List(Of ContextKeyDTO) = Nothing) As IEnumerable(Of SampleFullDTO) Implements Request.IRequest.CreateSamplingDetails
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' The reference date here is a DateTime, not the DateTimeOffset of CreateSamplingDetails,
        ''' so a caller holding an offset value must convert it. There is no parent request or
        ''' context argument.
        ''' </summary>
        Public Function CreateSamplingDetailsSequential(ByVal aRequestId As Decimal?, ByVal aRequestTemplate As IRequestTemplateInformation,
                                                        ByVal aReferenceDate As DateTime) As IEnumerable(Of SampleFullDTO) _
            Implements IRequest.CreateSamplingDetailsSequential
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns an IQueryable, so a caller can compose filtering or paging before the query
        ''' runs; GetChildRequests and GetAssignableRequests do the same.
        ''' </summary>
        Public Function GetAssignableSamples(ByVal aId As Decimal?) As IQueryable(Of AssignableSampleTypeDTO) Implements Request.IRequest.GetAssignableSamples
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Yields child request ids as Decimals rather than headers.
        ''' </summary>
        Public Function GetChildRequests(aRequestId As Decimal?) As IQueryable(Of Decimal) Implements IRequest.GetChildRequests
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aRequestType is a free String, so its accepted values are not constrained by this
        ''' signature.
        ''' </summary>
        Public Function GetAssignableRequests(ByVal aId As Decimal?, ByVal aRequestType As String) As IQueryable(Of AssignableRequestTemplateDTO) Implements Request.IRequest.GetAssignableRequests
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns nothing, unlike AssignSamples, which hands back the sample DTOs.
        ''' </summary>
        Public Sub AssignRequests(ByVal aId As Decimal?, ByVal aRequestTemplates As IEnumerable(Of AssignedRequestTemplateDTO), Optional ByVal aChildRequestShortDescription As String = "") Implements Request.IRequest.AssignRequests
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub Cancel(ByVal aRequestId As Decimal?) Implements Request.IRequest.Cancel
        End Sub

        ''' <summary>
        ''' Returns sample ids as Decimals, not sample DTOs.
        ''' </summary>
        Public Function GetSamples(ByVal aRequestId As Decimal?) As IEnumerable(Of Decimal) Implements Request.IRequest.GetSamples
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub CheckRequiredComments(ByVal requestFullDto As RequestFullDTO, ByVal aRequestId As Decimal?) Implements Request.IRequest.CheckRequiredComments
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Requires a non-nullable id, unlike GetInfoDetails, whose remarks allow omitting it.
        ''' </summary>
        Public Function GetInfoDetailsLazy(ByVal aRequestId As Decimal) As RequestFullDTO Implements Request.IRequest.GetInfoDetailsLazy
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes the request DTO itself rather than an id and returns full info field DTOs.
        ''' </summary>
        Function GetMandatoryInfoFields(ByVal aRequest As RequestFullDTO) As IEnumerable(Of InfoFieldFullDTO) Implements Request.IRequest.GetMandatoryInfoFields
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aVersion defaults to 0 when omitted; a call through IRequest uses the default declared
        ''' on the interface rather than this one.
        ''' </summary>
        <OperationContract()>
        Function GetConfiguredInfoProfiles(aID As Decimal, Optional aVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO) Implements Request.IRequest.GetConfiguredInfoProfiles
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Uses the same optional aVersion default as GetConfiguredInfoProfiles; the profiles to
        ''' add arrive as GenericDTOKeys.
        ''' </summary>
        <OperationContract()>
        Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aId As Decimal, Optional ByVal aVersion As Decimal = 0) As AssignInfoCardResponseDTO Implements Request.IRequest.AddInfoCards
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Identifies the card by its header DTO rather than by id.
        ''' </summary>
        <OperationContract()>
        Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements Request.IRequest.DeleteInfoCard
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        <OperationContract()>
        Function GetAssignedSpecifications(aRequestId As Decimal) As IEnumerable(Of AssignedSpecificationDTO) Implements Request.IRequest.GetAssignedSpecifications
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        <OperationContract()>
        Public Function GetAssignedPlates(aRequestId As Decimal) As IEnumerable(Of PlateFullDTO) Implements Request.IRequest.GetAssignedPlates
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function

        ''' <summary>
        ''' Has the same parameters and response type as AssignObjectToRequest below. The two are
        ''' told apart only by name, so picking the wrong one is not caught by the compiler.
        ''' </summary>
        <OperationContract()>
        Public Function AssignPhantomObjectToRequest(aId As Decimal, aObjectType As ObjectType, aObjects As List(Of Global.RnD.Common.Interfaces.GenericDTOKeys)) As AssignObjectToRequestResponseDTO Implements Request.IRequest.AssignPhantomObjectToRequest
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")

        End Function

        <OperationContract()>
        Public Function AssignObjectToRequest(aId As Decimal, aObjectType As ObjectType, aObjects As List(Of Global.RnD.Common.Interfaces.GenericDTOKeys)) As AssignObjectToRequestResponseDTO Implements Request.IRequest.AssignObjectToRequest
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Removes an object by type and a single id, while RemoveAssignedSpecification below also
        ''' needs a version. Both throw NotImplementedException rather than NotSupportedException.
        ''' </summary>
        <OperationContract()>
        Public Sub RemoveAssignedObject(aId As Decimal, aObjectType As ObjectType, aObjectId As Decimal, aDescrption As String) Implements Request.IRequest.RemoveAssignedObject
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        <OperationContract()>
        Sub RemoveAssignedSpecification(aId As Decimal, aObjectId As Decimal, aObjectVersion As Decimal, aDescrption As String) Implements IRequest.RemoveAssignedSpecification
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub
        ''' <summary>
        ''' Creates a new request from a request template
        ''' </summary>
        <OperationContract()>
        Public Function CreateRequest(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?, ByVal aPreference As RqCreateSc, aRequestShortDescription As String, aRequestDescription As String, Optional aRequestFullDTO As RequestFullDTO = Nothing, Optional aContext As Dictionary(Of String, String) = Nothing, Optional aContextList As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO Implements Request.IRequest.CreateRequest
            ' This CreateRequest overload requires both the short description and the description
            ' before its optional arguments, so it cannot bind calls with fewer than five
            ' arguments.
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Maps a template type String to a description String; neither value is constrained by the
        ''' signature.
        ''' </summary>
        Public Function GetRequestTemplateTypeDescription(ByVal aRequestTemplateType As String) As String Implements Request.IRequest.GetRequestTemplateTypeDescription
            Throw New NotImplementedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
#End Region

    End Class
End Namespace
