' Exposes request operations (lookup, creation, copying, status changes, sample, attribute,
' specification and child-request assignment) as thin wrappers over the session's
' BusinessObjectFactory. Lookups by short description check entities already tracked in the Entity
' Framework context before querying the database, and lookups by id go through a lazily created
' CustomizationHelper. Methods that create or change samples also update the session cache or the
' request's internal DTO and then reset the wrapper's sample cache, so later reads in the same
' session see the new state. Every assignment overload taking wrapper objects forwards to an
' overload taking plain ids, which calls AssignObjectToRequest.
Imports RnD.API.Interfaces
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.ExtensionMethods
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Utilities


Namespace API.Procedures
    Friend Class RequestProcedures
        Inherits Procedure
        Implements IRequestProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' Backing field for CustomizationHelper; stays Nothing until the property is first read.
        ''' </summary>
        Private mCustomizationHelper As BusinessLayer.EF.CustomizationHelpers.CustomizationHelper

        Private ReadOnly Property CustomizationHelper As BusinessLayer.EF.CustomizationHelpers.CustomizationHelper
            Get
                ' Created on first use from the factory's generic session and reused for all later
                ' lookups on this instance.
                If mCustomizationHelper Is Nothing Then
                    mCustomizationHelper = New BusinessLayer.EF.CustomizationHelpers.CustomizationHelper(Me.BusinessObjectFactory.GenericFactorySession)
                End If
                Return mCustomizationHelper
            End Get
        End Property

        ''' <summary>
        ''' Creates new request based on predefined template by short description
        ''' </summary>
        Function CreateRequest(aShortDescription As String, Optional aCreationType As RqCreateSc = RqCreateSc.NormalCreation) As Model.IRequest Implements IRequestProcedures.CreateRequest
            ' Only active templates are considered; SingleOrDefault throws if more than one active
            ' template shares the short description, and returns Nothing if none does.
            Dim lRequestTemplate = BusinessObjectFactory.GenericFactorySession.Context.RndvRt.Where(Function(lRndvRt) lRndvRt.SHORT_DESC = aShortDescription AndAlso lRndvRt.ACTIVE = NullableBool.True).SingleOrDefault
            If lRequestTemplate Is Nothing Then
                Throw New BusinessException(String.Format("Request Template with ShortDescription: '{0}' was not found!", aShortDescription))
            End If
            ' Delegates to the id-based overload with the template's id and version, so both
            ' creation paths end in the same business-layer call and caching.
            Return CreateRequest(lRequestTemplate.RT, lRequestTemplate.VERSION, aCreationType)
        End Function

        Sub SaveRequestStandardProperties(aRequest As Model.Request)

            ' The initial DTO holds the values as first loaded and the current DTO holds the
            ' edits; UpdateRequestInfoDetails receives both so it can compare them.
            Dim lPreviousRequestDTO As RequestFullDTO = aRequest.GetInitialInternalDTO(of RequestFullDTO)
            Dim lRequestDTO As RequestFullDTO = aRequest.GetInternalDTO(of RequestFullDTO)
            BusinessObjectFactory.Request.UpdateRequestInfoDetails(lRequestDTO, lPreviousRequestDTO)
            ' After saving, the wrapper's copy is refreshed from the current DTO.
            aRequest.UpdateCopy(lRequestDTO)
        End Sub

        ''' <summary>
        ''' Gets all active requests
        ''' </summary>
        Function GetActiveRequests() As List(Of IRequest) Implements IRequestProcedures.GetActiveRequests
            Return WrapperConverter.GetRequests(BusinessObjectFactory.Requests.GetActiveRequests().ToList, API).ToList
        End Function

        ''' <summary>
        ''' Creates new request based on predefined template
        ''' </summary>
        Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, Optional aCreationType As RqCreateSc = RqCreateSc.NormalCreation) As Model.IRequest Implements IRequestProcedures.CreateRequest
            ' The three Nothing values and the empty string fill the remaining CreateRequest
            ' parameters.
            Dim lRequestDTO = BusinessObjectFactory.Request.CreateRequest(aRequestTemplate, aRequestTemplateVersion, aCreationType, Nothing, Nothing, Nothing, "")
            ' Registers the new DTO in the session cache under its id, so later cached lookups of
            ' this request return the same DTO rather than reloading it.
            BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddRequestFullDTO(lRequestDTO.ID.Value, BusinessObjectFactory, lRequestDTO)
            Return New Model.Request(lRequestDTO, API)
        End Function

        ''' <summary>
        ''' Gets all request types
        ''' </summary>
        Function GetActiveRequestTypes() As List(Of IRequestType) Implements IRequestProcedures.GetActiveRequestTypes
            Return WrapperConverter.GetRequestTypes(BusinessObjectFactory.RequestTemplate.GetActiveRequestTypes.ToList, API).ToList
        End Function

        ''' <summary>
        ''' Gets request by id
        ''' </summary>
        Function GetRequest(aRequestId As Decimal?) As IRequest Implements IRequestProcedures.GetRequest
            ' A missing id is rejected with a BusinessException before any lookup.
            If Not aRequestId.HasValue Then
                Throw New BusinessException("Request id is nothing!")
            End If
            Return CustomizationHelper.GetRequest(aRequestId.Value)
        End Function

        ''' <summary>
        ''' Gets request by short description
        ''' </summary>
        Function GetRequest(aShortDescription As String) As IRequest Implements IRequestProcedures.GetRequest

            ' Local holds only entities already tracked by the context, including ones added in
            ' this session and not yet saved; searching it first finds them without a database
            ' round trip.
            Dim lRndvRq As RndvRq = BusinessObjectFactory.GenericFactorySession.Context.RndvRq.Local.SingleOrDefault(Function(ix) ix.RQ_VALUE = aShortDescription)

            If lRndvRq Is Nothing Then
                ' Only when nothing is tracked does the query go to the database; SingleOrDefault
                ' throws if several requests share the value.
                lRndvRq = BusinessObjectFactory.GenericFactorySession.Context.RndvRq.SingleOrDefault(Function(ix) ix.RQ_VALUE = aShortDescription)
            End If

            If lRndvRq Is Nothing Then
                Throw New BusinessException(String.Format("Request with ShortDescription: '{0}' was not found!", aShortDescription))
            End If

            ' The entity is used only for its id; the returned wrapper comes from the id-based
            ' helper lookup.
            Return CustomizationHelper.GetRequest(lRndvRq.RQ)
        End Function

        ''' <summary>
        ''' Copy specific request
        ''' </summary>
        Function Copy(aRequestId As Decimal?) As IRequest Implements IRequestProcedures.Copy
            If Not aRequestId.HasValue Then
                Throw New BusinessException("Request id is nothing!")
            End If

            ' The business layer performs the copy and returns the new request's DTO.
            Dim lRequestDTO = BusinessObjectFactory.Request.Copy(aRequestId.Value)
            Dim lRequest = BusinessObjectFactory.GenericFactorySession.CustomizationObjectFactory.BusinessLayerAPI.GetInstance (Of Model.IRequest)(lRequestDTO)

            ' The wrapper is stored in the session's customisation cache under the copy's new id.
            BusinessObjectFactory.GenericFactorySession.Cache.CustomisationRequest.Add(lRequestDTO.ID.Value, lRequest)
            Return lRequest
        End Function

        ''' <summary>
        ''' Gets mandatory info fields for request by short description
        ''' </summary>
        Function GetRequestMandatoryInfoFields(aRequestShortDescription As String) As List(Of IInfoField) Implements IRequestProcedures.GetRequestMandatoryInfoFields
            Dim lRequest As Model.IRequest = GetRequest(aRequestShortDescription)
            Return GetRequestMandatoryInfoFields(lRequest)
        End Function

        ''' <summary>
        ''' Gets mandatory info fields for request by id
        ''' </summary>
        Function GetRequestMandatoryInfoFields(aRequestId As Decimal?) As List(Of IInfoField) Implements IRequestProcedures.GetRequestMandatoryInfoFields
            Dim lRequest As Model.IRequest = GetRequest(aRequestId)
            Return GetRequestMandatoryInfoFields(lRequest)
        End Function

        ''' <summary>
        ''' Change status for specific request
        ''' </summary>
        Sub ChangeStatus(aRequest As Model.IRequest, aStatusId As Decimal?, Optional aComment As String = Nothing) Implements IRequestProcedures.ChangeStatus

            ' Callers must pass the Model.Request implementation; any other IRequest makes
            ' DirectCast throw InvalidCastException.
            Dim lRequest = DirectCast(aRequest, Model.Request)

            ' A non-empty comment is written as a history comment before the status change; the
            ' same comment is also handed to the status modifier.
            If Not String.IsNullOrEmpty(aComment) Then
                BusinessObjectFactory.Comment.AddHistoryComment(lRequest.InternalDTO.GetEntity(Of RndvRq)(BusinessObjectFactory.GenericFactorySession), aComment, True)
            End If
            ' Moves the request to aStatusId through the transitions the status modifier applies.
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lRequest.InternalDTO, False, True, aComment)
        End Sub

        ''' <summary>
        ''' Create new samples
        ''' </summary>
        Function CreateSamplingDetails(aRequest As Decimal?, aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aReferenceDate As DateTime) As IEnumerable(Of ISample) Implements IRequestProcedures.CreateSamplingDetails

            Dim lReturn As New List(Of ISample)

            ' aRequestTemplate and aRequestTemplateVersion must have values; calling Value on an
            ' empty nullable throws InvalidOperationException.
            Dim lRqTInfo = New BusinessLayer.EF.RequestTemplate.RequestTemplateInformation(BusinessObjectFactory.GenericFactorySession, aRequestTemplate.Value, aRequestTemplateVersion.Value)
            ' When the template information reports version -1, no samples are created and the
            ' empty list is returned.
            If lRqTInfo.RequestTemplateVersion = -1 Then
                Return lReturn
            End If
            Dim lSamples As List(Of SampleFullDTO) = BusinessObjectFactory.Request.CreateSamplingDetailsSequential(aRequest, lRqTInfo, aReferenceDate).ToList
            If lSamples IsNot Nothing Then
                For Each lSampleDTO As SampleFullDTO In lSamples
                    ' Each created sample DTO is added to the session cache before being wrapped,
                    ' so later cached lookups by id return the same DTO.
                    BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSampleFullDTO(lSampleDTO.ID.Value, BusinessObjectFactory, lSampleDTO)
                    lReturn.Add(Me.BusinessLayerAPI.GetInstance(Of ISample)(lSampleDTO))
                Next
            End If
            Return lReturn
        End Function

        ''' <summary>
        ''' Assing samples
        ''' </summary>
        Function AssignSamples(aRequest As IRequest, aSampleTypes As IEnumerable(Of ITemplateInfo)) As IEnumerable(Of ISample) Implements IRequestProcedures.AssignSamples
            ' Each template info becomes one AssignedSampleTypeDTO with Count 1; for example,
            ' passing two sample types requests one sample of each, two in total. ID and Version
            ' must have values.
            Dim lSamples As List(Of SampleFullDTO) = BusinessObjectFactory.Request.AssignSamples(aRequest.ID, aSampleTypes.Select(Function(s) New AssignedSampleTypeDTO With {.ID = s.ID.Value, .Version = s.Version.Value, .Count = 1}).ToArray(), True, "").ToList()
            Dim lSamplesWrappers As List(Of ISample) = (From s In lSamples Select BusinessLayerAPI.GetInstance(Of ISample)(s)).ToList
            'Add new created samples to the request DTO that is processed in this session
            Dim lRequestDTO = aRequest.GetInternalDTO (Of RequestFullDTO)()
            Dim lSampleDTOS As New List(Of SampleFullDTO)()
            Dim lSamplesWrappers2 = aRequest.Samples
            ' Existing samples are kept first and the newly created ones appended, so a request
            ' with three samples that gains two ends with five, in that order.
            lSampleDTOS.AddRange(lRequestDTO.Samples)
            lSampleDTOS.AddRange(lSamples)
            lRequestDTO.Samples = lSampleDTOS

            ' The wrapper's sample cache is cleared so its Samples property is rebuilt from the
            ' updated DTO on the next read.
            CType (aRequest, Request).ResetSampleCache()
            Return lSamplesWrappers
        End Function

        ''' <summary>
        ''' Un-assing samples
        ''' </summary>
        Sub UnAssignSamples(aRequest As IRequest, aSampleIds As IEnumerable(Of Decimal)) Implements IRequestProcedures.UnAssignSamples
            ' The parent request entity is looked up before the business layer removes the sample
            ' links.
            Dim lParentRequest = BusinessObjectFactory.GenericFactorySession.Context.RndvRq.FindFast (BusinessObjectFactory.GenericFactorySession.Context, aRequest.ID)
            BusinessObjectFactory.Request.UnAssignSamples(aRequest.ID, aSampleIds.ToArray())
            
            ' When no entity is found, the samples are still unassigned but the request DTO is
            ' left unchanged.
            if lParentRequest Is Nothing Then Return 
            
            'Update Samples colection in the request DTO
            Dim lRequestDTO = aRequest.GetInternalDTO(Of RequestFullDTO)()

            ' The DTO's sample list is rebuilt from the entity's request-sample links after the
            ' unassignment, mapping each linked sample to a full DTO.
            lRequestDTO.Samples = lParentRequest.RndvRqSc.Select (Function (x) x.RndvSc).Select (CustomMapper.RndvSc_FullDtoCompiled).ToList()
            CType(aRequest, Request).ResetSampleCache()
        End Sub

        ''' <summary>
        ''' Assigns attribute to the requests
        ''' </summary>
        Sub AssignAttribute(aRequest As IRequest, aAttribute As IAttribute) Implements IRequestProcedures.AssignAttribute
            Dim lAttributeDTO = aAttribute.GetInternalDTO(Of AttributeDTO ) ()
            ' The attribute DTO is tied to this request by setting its parent id before it is
            ' assigned.
            lAttributeDTO.ParentId = aRequest.ID

            BusinessObjectFactory.RequestAttributes.AssignAttribute(lAttributeDTO)
        End Sub

        ''' <summary>
        ''' Removes attribute from the requests
        ''' </summary>
        Sub RemoveAttribute(aRequest As IRequest, aAttribute As IAttribute) Implements IRequestProcedures.RemoveAttribute
            Dim lAttributeDTO = aAttribute.GetInternalDTO (Of AttributeDTO)()

            lAttributeDTO.ParentId = aRequest.ID
            ' When the DTO carries no sequence, it is taken from the last attribute on the request
            ' with the same id; if there is none, the null-conditional operator leaves Sequence as
            ' Nothing.
            If Not lAttributeDTO.Sequence.HasValue Then
                lAttributeDTO.Sequence = aRequest.Attributes.LastOrDefault(Function(x) x.ID.Value = aAttribute.ID.Value)?.Sequence
            End If
            BusinessObjectFactory.RequestAttributes.DeleteAttribute(lAttributeDTO)
        End Sub

        ''' <summary>
        ''' Gets  parent requests for specific request
        ''' </summary>
        Function GetParentRequests(aRequest As Model.IRequest) As IEnumerable(Of Model.IRequest) Implements IRequestProcedures.GetParentRequests
            ' Find returns an entity already tracked by the context if there is one, and queries
            ' the database otherwise.
            Dim lRequest = BusinessObjectFactory.GenericFactorySession.Context.RndvRq.Find (aRequest.ID.Value)
            If (lRequest Is Nothing) Then
                Throw New BusinessException(string.Format("Request with id '{0}' has not been found!", aRequest.ID.Value))
            End If
            ' Each link in ParentRequests is turned into the parent request entity it refers to.
            Dim lParentRequestIDs = lRequest.ParentRequests.ToList().Select(Function(s) s.Request)
            Dim lReturn As New List (Of IRequest)
            For Each lParentRequest In lParentRequestIDs
                ' Passing Nothing as the DTO lets the cache supply the parent's DTO by id; each
                ' parent gets a new Model.Request wrapper on every call.
                lReturn.Add(New Model.Request(BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddRequestFullDTO (lParentRequest.RQ, BusinessObjectFactory, Nothing), API) )
            Next
            Return lReturn
        End Function

        ''' <summary>
        ''' Gets request or sample by short description
        ''' </summary>
        Function GetRequestOrSampleByShortDescription(aShortDescription As String) As Model.IRequest Implements IRequestProcedures.GetRequestOrSampleByShortDescription
            ' Request short descriptions are checked first, tracked entities before the database,
            ' the same way as in GetRequest by short description.
            Dim lRequest As RndvRq = BusinessObjectFactory.GenericFactorySession.Context.RndvRq.Local.SingleOrDefault(Function(x) x.RQ_VALUE = aShortDescription)
            If lRequest Is Nothing Then
                lRequest = BusinessObjectFactory.GenericFactorySession.Context.RndvRq.SingleOrDefault(Function(x) x.RQ_VALUE = aShortDescription)
            End If
            If lRequest IsNot Nothing Then
                Return CustomizationHelper.GetRequest(lRequest.RQ)
            End If
            Dim lSample As RndvSc = BusinessObjectFactory.GenericFactorySession.Context.RndvSc.Local.SingleOrDefault(Function(x) x.SC_VALUE = aShortDescription)
            If lSample Is Nothing Then
                ' The request-sample links are loaded together with the sample, because they are
                ' read straight away to find the owning request.
                lSample = BusinessObjectFactory.GenericFactorySession.Context.RndvSc.Include("RndvRqSc").SingleOrDefault(Function(x) x.SC_VALUE = aShortDescription)
            End If
            ' A sample linked to one or more requests resolves to the request of its first link; a
            ' sample with no links falls through to the exception.
            If lSample IsNot Nothing AndAlso lSample.RndvRqSc.ToList.Count > 0 Then
                Return CustomizationHelper.GetRequest(lSample.RndvRqSc.First.RQ)
            End If

            Throw New BusinessException(String.Format("Request or Sample with ShortDescription: '{0}' was not found!", aShortDescription))
        End Function

        Sub AssignSpecification(aParentRequest As IRequest, aSpec As ISpecification) Implements IRequestProcedures.AssignSpecification
            ' ID and Version must have values; the specification is passed with both id and
            ' version.
            AssignSpecification (aParentRequest.ID.Value, aSpec.ID.Value, aSpec.Version.Value)
        End Sub

        Public Sub AssignSpecification(aParentRequestId As Decimal, aSpecId As Decimal, aSpecVersion As Decimal) Implements IRequestProcedures.AssignSpecification
            Dim lKeys As New List (Of GenericDTOKeys)
            ' A single key with id and version identifies the specification to attach.
            lKeys.Add(New GenericDTOKeys() With {.ID = aSpecId, .Version = aSpecVersion})
            Dim lResult = BusinessObjectFactory.Request.AssignObjectToRequest(aParentRequestId, ObjectType.Specification, lKeys)
            ' All errors reported by the assignment are joined with commas into one
            ' BusinessException.
            If lResult.HasErrors Then
                Throw New BusinessException(String.Join(", ", lResult.Errors))
            End If
        End Sub

        Sub AssignSample(aParentRequest As IRequest, aSample As ISample) Implements IRequestProcedures.AssignSample
            ' Forwards the ids; ID must have a value on both wrappers.
            AssignSample (aParentRequest.ID.Value, aSample.ID.Value)
        End Sub

        Public Sub AssignSample(aParentRequestId As Decimal, aSampleId As Decimal) Implements IRequestProcedures.AssignSample
            Dim lKeys As New List(Of GenericDTOKeys)
            ' Samples are identified by id alone; no version is set on the key.
            lKeys.Add(New GenericDTOKeys() With {.ID = aSampleId})
            Dim lResult = BusinessObjectFactory.Request.AssignObjectToRequest(aParentRequestId, ObjectType.Sample, lKeys)
            If lResult.HasErrors Then
                Throw New BusinessException(String.Join(", ", lResult.Errors))
            End If
        End Sub

        Sub AssignRequest(aParentRequest As IRequest, aRequest As IRequest) Implements IRequestProcedures.AssignRequest
            ' Forwards the ids; ID must have a value on both wrappers.
            AssignRequest(aParentRequest.ID.Value, aRequest.ID.Value)
        End Sub

        Public Sub AssignRequest(aParentRequestId As Decimal, aRequestId As Decimal) Implements IRequestProcedures.AssignRequest
            Dim lKeys As New List(Of GenericDTOKeys)
            ' The child request is identified by id alone, like a sample, and assigned with
            ' ObjectType.Request.
            lKeys.Add(New GenericDTOKeys() With {.ID = aRequestId})
            Dim lResult = BusinessObjectFactory.Request.AssignObjectToRequest(aParentRequestId, ObjectType.Request, lKeys)
            If lResult.HasErrors Then
                Throw New BusinessException(String.Join(", ", lResult.Errors))
            End If
        End Sub

        ''' <summary>
        ''' Shared by both public overloads, which first resolve the request by short description or
        ''' by id and then call this.
        ''' </summary>
        Private Function GetRequestMandatoryInfoFields(aRequest As Model.IRequest) As List(Of IInfoField)

            For Each lRequestInfoCard As Model.IInfoCard In aRequest.InfoCards
                Dim lLoadSpecInfoFields = lRequestInfoCard.InfoFields
            Next
            Dim lList As New List(Of IInfoField)
            Dim lRequestDTO As RequestFullDTO = aRequest.GetInternalDTO(Of RequestFullDTO)()
            ' The business layer decides which info fields are mandatory from the request's full
            ' DTO.
            Dim lMandatoryRequestInfoFields = BusinessObjectFactory.Request.GetMandatoryInfoFields(lRequestDTO)
            ' Each mandatory field DTO is wrapped as an InfoField bound to this request, then cast
            ' to IInfoField for the returned list.
            lList.AddRange(lMandatoryRequestInfoFields.Select(Function (lInfoFieldDTO) New InfoField(Of EF.RndvRqIi) (lInfoFieldDTO, API, aRequest)).Cast(Of IInfoField)()) 
            Return lList
        End Function
    End Class
End Namespace
