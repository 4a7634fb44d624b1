Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.InfoCard

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations on the Specification domain model.
''' </summary>
Public Interface ISpecification
    Inherits IAssignRemoveInfoCard
    ''' <summary>
    ''' Gets the specification full DTO
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetHeader(ByVal aSpecId As Decimal, aVersion As Decimal) As SpecificationHeaderDTO
    ''' <summary>
    ''' Gets the specification pending edit date
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationPED(aSpecId As Decimal, aVersion As Decimal) As DateTimeOffset
    ''' <summary>
    ''' Gets a specification based on given spec value and version
    ''' If value is specified but the version number is omitted the header with greatest version will be returned
    ''' </summary>
    ''' <param name="aSpecValue"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecification(aSpecValue As String, Optional aVersion As Nullable(Of Decimal) = Nothing) As SpecificationKeysDTO

    ''' <summary>
    ''' Gets the specification gond and version given the grid header keys
    ''' </summary>
    ''' <param name="aTaskFilters">array of TaskFilterDTO </param>  
    ''' <param name="aLayoutFields">array of string fields which needs o be selected</param>  
    ''' <param name="aOrderBy">comma seperated string of ordered fieldnames {fieldname} {[desc], [asc]}</param>
    ''' <param name="aSkip">Index of the first record to be returned</param>
    ''' <param name="aTake">Number of records to be returned</param>
    ''' <param name="aIncludeCount">Indicates if the count is required</param>
    ''' <param name="workspaceIds">required workspaceed to filter records</param>
    ''' <param name="aFilterExpression">SOFT Filter on grid</param>
    ''' <returns></returns>
    Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO),
                        aLayoutFields As List(Of String),
                        aOrderBy As String,
                        aSkip As Integer,
                        aTake As Integer,
                        Optional aIncludeCount As Boolean = False,
                        Optional workspaceIds As List(Of Decimal) = Nothing,
                        Optional aFilterExpression As String = Nothing,
                        Optional aWorkspaceId As Nullable(Of Decimal) = Nothing) As ODataWrapper(Of SpecificationFullDTO)

    ''' <summary>
    ''' Gets the child specifications of a request
    ''' </summary>
    ''' <param name="aRequestId">The id of the request for which to get the child specifications</param>
    ''' <param name="aLayoutFields">fields to be included in projection </param>  
    ''' <returns></returns>
    Function GetChildSpecifications(aRequestId As Nullable(Of Decimal),
                                    aLayoutFields As List(Of String)) As IQueryable(Of SpecificationFullDTO)

    ''' <summary>
    ''' Gets the request parents of a specification
    ''' </summary>
    ''' <param name="aSpecId">The id of the specification for which to get the parent requests</param>
    ''' <param name="aVersion">The specification version</param>
    ''' <returns></returns>
    Function GetParentRequests(aSpecId As Decimal,
                               aVersion As Decimal) As IQueryable(Of RequestFullDTO)

    ''' <summary>
    ''' Get the specification parents of a specification
    ''' </summary>
    ''' <param name="aSpecId">The id of the specification for which to get the parent requests</param>
    ''' <param name="aVersion">The specification version</param>
    ''' <returns></returns>
    Function GetParentSpecifications(aSpecId As Decimal,
                                     aVersion As Decimal) As IQueryable(Of SpecificationFullDTO)

    ''' <summary>
    ''' Gets specifications collection which needs to be approved 
    ''' </summary>
    ''' <param name="aTaskFilters">contains parameters which defines collection filter,see comments for TaskFilterDTO <see cref="TaskFilterDTO"/></param>
    ''' <param name="aOrderBy"></param>
    ''' <param name="aSkip">Index of the first record to be returned</param>
    ''' <param name="aTake">Number of records to be returned</param>
    ''' <param name="aFilterExpression">SOFT Filter on grid</param>
    ''' <returns></returns>
    ''' <remarks>returns specifications for approval based on filter parameters</remarks>
    Function GetSpecificationsToApprove(ByVal aTaskFilters As List(Of TaskFilterDTO),
                                        ByVal aOrderBy As String,
                                        ByVal aSkip As Integer,
                                        ByVal aTake As Integer,
                                        Optional aFilterExpression As String = Nothing,
                                        Optional aWorkspaceId As Nullable(Of Decimal) = Nothing) As ODataWrapper(Of SpecificationHeaderDTO)

    ''' <summary>
    ''' Method gets list of users and theirselection for current spec configuration status is  possitive/negative/comment/no selection yet
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetUsersThatApprovedSpec(ByVal aId As Decimal,
                                      ByVal aVersion As Decimal) As IQueryable(Of UserStatusApproval)

    ''' <summary>
    ''' Returns approval info for a Specification
    ''' </summary>
    ''' <param name="aId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationPendingApprovals(ByVal aId As Decimal, aVersion As Decimal) As ApprovalInfo

    ''' <summary>
    ''' Gets document full dto
    ''' </summary>
    Function GetFull(aSpecId As Decimal, aVersion As Decimal, Optional isNewSpec As Boolean = False) As SpecificationFullDTO

    ''' <summary>
    ''' Gets the info cards assigned to document
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationInfoCards(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of InfoCardFullDTO)

    ''' <summary>
    ''' Gets all the info cards assigned on the specified specification.
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationInfoCardsLazy(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of InfoCardFullDTO)

    ''' <summary>
    ''' Gets all the info fields assigned on the specified specification and node
    ''' This function is meant for returning totals for the infofields 
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <param name="aInfoCardNodeNumber"></param>
    ''' <returns></returns>
    Function GetSpecificationInfoFieldsLazy(aSpecId As Decimal, aVersion As Decimal, aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO)

    ''' <summary>
    ''' Gets all the info fields around the BoM, assigned on the specified specification id based on info field type
    ''' in the BoM info card, used by PPS
    ''' </summary>
    ''' <param name="aSpecValue">Specification Value for the spec</param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationInfoFieldsOfTypeBoMLazy(aSpecValue As String, aVersion As Decimal) As IQueryable(Of BillOfMaterialFullDTO)

    ''' <summary>
    ''' Gets all the info fields of type componnent, meant for lazy loading
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationInfoFieldsOfTypeComponentListLazy(aSpecId As Decimal, aVersion As Decimal) As IQueryable(Of InfoFieldFullDTO)


#Region "PPSG"
    ''' <summary>
    ''' Gets the parameter values based on the provided spec values
    ''' </summary>
    ''' <param name="aListOfMaterials"></param>
    ''' <param name="aListOfParams"></param>
    ''' <returns></returns>
    Function GetParameterValuesFromSpec(aListOfMaterials As List(Of SpecValues), aListOfParams As List(Of Decimal)) As IQueryable(Of ParameterPPSGSpecificationDTO)

    ''' <summary>
    ''' Gets the attrivute values based on the provided spec values
    ''' </summary>
    ''' <param name="aListOfMaterials"></param>
    ''' <param name="aListOfAttributes"></param>
    ''' <returns></returns>
    Function GetAttributeValuesFromSpecs(aListOfMaterials As List(Of SpecValues), aListOfAttributes As List(Of Decimal), Optional aCreateEmptyIfNotFound As Boolean = True) As IQueryable(Of AttributeDTO)

    ''' <summary>
    ''' Gets the value of the attributes of a BoMItem
    ''' </summary>
    ''' <param name="aExplosionItem"></param>
    ''' <param name="aListOfAttributes"></param>
    ''' <returns></returns>
    Function GetAttributeValuesFromBoM(aExplosionItem As BillOfMaterialExplosionItemDTO, aListOfAttributes As List(Of Decimal)) As List(Of RndvBomItemAu)

#End Region


    ''' <summary>
    ''' The return type is written as Model.SourceSpecificationDTO because the imports bring in more
    ''' than one namespace called Model. The Model qualifier is resolved through the enclosing
    ''' namespaces, so moving this interface to another namespace can change which type it refers
    ''' to.
    ''' </summary>
    Function GetSourceSpecificationData(aSpecId As Decimal, aVersion As Decimal) As Model.SourceSpecificationDTO

    ''' <summary>
    ''' Gets the specification types.
    ''' </summary>
    ''' <returns></returns>
    Function GetSpecificationTypes() As List(Of SpecificationTypeDTO)

    ''' <summary>
    ''' Create a new specification.
    ''' </summary>
    ''' <param name="aFrameObject">.</param>
    Function Create(aFrameObject As CreateSpecificationDTO) As SpecificationFullDTO

    ''' <summary>
    ''' Create a new version or the specified specification.
    ''' </summary>
    ''' <param name="aSpecificationId">.</param>
    Function CreateNewVersion(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As SpecificationFullDTO

    ''' <summary>
    ''' Maps a specification id and version pair to one Decimal. Use it where a single key is needed
    ''' instead of the two-part id and version key used elsewhere in this interface.
    ''' </summary>
    Function GetUniqueId(aSpecificationId As Decimal, aSpecificationVersion As Decimal) As Decimal
    ''' <summary>
    ''' Copies a new specification from an existing one.
    ''' </summary>
    ''' <param name="aSpecificationId">The ID to copy from.</param>
    ''' <param name="aSpecificationVersion">The version to copy from.</param>
    Function Copy(aSpecificationId As Decimal, aSpecificationVersion As Decimal, aCreationObject As CreateSpecificationDTO) As SpecificationFullDTO

    ''' <summary>
    ''' Checks if creating a specification version in an active eh is allowed
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Function IsCreateNewVersionAllowed(id As Decimal) As Boolean

    ''' <summary>
    ''' Update a specification
    ''' </summary>
    ''' <param name="aNewSpecification">The new specification state</param>
    ''' <param name="aOldSpecification">The old specification state</param>
    Sub Update(ByVal aNewSpecification As SpecificationFullDTO,
               ByVal aOldSpecification As SpecificationFullDTO)

    ''' <summary>
    ''' Updates standard specification DTO properties.
    ''' </summary>
    ''' <param name="aNewSpecification">The new specification state.</param>
    ''' <param name="aOldSpecification">The old specification state.</param>
    Sub UpdateStandardProperties(ByVal aNewSpecification As SpecificationFullDTO,
                                 ByVal aOldSpecification As SpecificationFullDTO)

    ''' <summary>
    ''' Get all specification without the related information
    ''' </summary>
    ''' <returns></returns>
    Function GetSpecifications() As IEnumerable(Of SpecificationHeaderDTO)

    ''' <summary>
    ''' Get all specifications with a filter.
    ''' </summary>
    ''' <returns></returns>
    Function GetSpecificationsFiltered(oqp As ODataQueryOptions(Of SpecificationDescribedKeysDTO)) As ODataResult(Of SpecificationDescribedKeysDTO)

    ''' <summary>
    ''' Has the same signature as GetSpecificationsFiltered. The ODataQueryOptions carry the
    ''' client's $filter, $orderby, $top and $skip for SpecificationDescribedKeysDTO, and the result
    ''' is an ODataResult of the same type.
    ''' </summary>
    Function GetSpecificationsWithVersionFiltered(oqp As ODataQueryOptions(Of SpecificationDescribedKeysDTO)) As ODataResult(Of SpecificationDescribedKeysDTO)

    ''' <summary>
    ''' Fetches the count of spec which can be returned from the filter given a set of criteria defined by the parameters
    ''' </summary>
    ''' <param name="aTaskFilterDtos">array of TaskFilterDTO defining conditions which items should satisfy</param>
    ''' <param name="aOrderBy">comma seperated string of ordered fieldnames {fieldname} {[desc], [asc]}</param>
    ''' <param name="aScannedElements">array of keys which has already been returned</param>
    ''' <param name="aFilterExpression">SOFT Filter on grid</param>
    Function GetCount(ByVal aTaskFilterDtos As List(Of TaskFilterDTO),
                      ByVal aOrderBy As String,
                      ByVal aScannedElements As Decimal(),
                      Optional aFilterExpression As String = Nothing,
                      Optional aWorkspaceId As Nullable(Of Decimal) = Nothing) As Integer

    ''' <summary>
    ''' Fetches the count of spec to be approved based on given filter
    ''' </summary>
    ''' <param name="aTaskFilterDtos">array of TaskFilterDTO defining conditions which hold for spec to be returned</param>
    ''' <param name="aOrderBy">comma seperated string of ordered fieldnames</param>
    ''' <param name="aScannedElements">numbers of records which already have been fetched</param>
    ''' <param name="aFilterExpression">SOFT Filter on grid</param>
    Function GetApprovalCount(ByVal aTaskFilterDtos As List(Of TaskFilterDTO),
                              ByVal aOrderBy As String,
                              ByVal aScannedElements As Decimal(),
                              Optional aFilterExpression As String = Nothing,
                              Optional aWorkspaceId As Nullable(Of Decimal) = Nothing) As Integer

    ''' <summary>
    ''' Gets the specification identified by the provided id
    ''' </summary>
    ''' <param name="aId">The id of the specification</param>
    ''' <param name="aVersion">The version of the specification</param>
    ''' <returns></returns>
    Function GetLazy(aId As Decimal, aVersion As Decimal) As SpecificationFullDTO

    ''' <summary>
    ''' Gets spec header from specification BomItem.
    ''' </summary>
    ''' <param name="aId"></param>
    ''' <returns></returns>
    Function GetSpecFromBomItem(aId As Decimal) As SpecificationHeaderDTO

    'Relationship
    Function GetAssignedSpecifications(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal) As IEnumerable(Of AssignedSpecificationDTO)


    ''' <summary>
    ''' Adds the specified child specification to a list of EHs.
    ''' </summary>
    ''' <param name="aId">The specification id.</param>
    ''' <param name="aVersion">The specification version.</param>
    ''' <param name="aObjects">A list of objects to add as children.</param>
    Function AssignObjectToSpecification(aId As Decimal, aVersion As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSpecificationResponseDTO

    ''' <summary>
    ''' Has the same parameters and response type as AssignObjectToSpecification. The objects to
    ''' assign are given as GenericDTOKeys under specification aId, version aVersion.
    ''' ResolvePhantomSpec is the member that replaces a phantom spec with a full spec.
    ''' </summary>
    Function AssignPhantomObjectToSpecification(aId As Decimal, aVersion As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSpecificationResponseDTO

    ''' <summary>
    ''' Both parent and child are given as id and version, since specifications are keyed by that
    ''' pair throughout this interface. childDescription is passed alongside the keys but is not one
    ''' of them.
    ''' </summary>
    Sub RemoveAssignedSpec(parentId As Decimal, parentVersion As Decimal, childId As Decimal, childVersion As Decimal, childDescription As String)

    ''' <summary>
    ''' Changes the frame of the specification
    ''' </summary>
    ''' <param name="aSpecId"></param>
    ''' <param name="aSpecVersion"></param>
    ''' <param name="aFrameId"></param>
    ''' <param name="aFrameVersion"></param>
    ''' <param name="aContextId"></param>
    Sub ChangeFrame(aSpecId As Decimal, aSpecVersion As Decimal, aFrameId As Decimal, aFrameVersion As Decimal, aContextId As Decimal)


    ''' <summary>
    ''' Refresh the frame for a list of specifications
    ''' </summary>
    ''' <param name="aSpecifications"></param>
    Sub MultipleFrameRefresh(aSpecifications As List(Of SpecificationKeysDTO))


    ''' <summary>
    ''' Batch form of CreateNewVersion. It takes SpecificationKeysDTO items and returns one
    ''' MultipleCreateNewVersionResult instead of a SpecificationFullDTO for each item.
    ''' </summary>
    Function MultipleCreateNewVersion(aSpecifications As List(Of SpecificationKeysDTO)) As MultipleCreateNewVersionResult

    ''' <summary>
    ''' Gets a specification and it's attributes
    ''' </summary>
    ''' <param name="aSpecificationId"></param>
    ''' <param name="aVersion"></param>
    ''' <returns></returns>
    Function GetSpecificationAndAttributes(aSpecificationId As Decimal, aVersion As Decimal) As SpecificationFullDTO

    ''' <summary>
    ''' Deletes the specifications that are passed in the list
    ''' </summary>
    ''' <param name="aSpecifications"></param>
    ''' <returns></returns>
    Function DeleteSpecifications(aSpecifications As List(Of SpecificationKeysDTO)) As List(Of DeleteSpecificationResult)


    ''' <summary>
    ''' Replaces a phantom spec with a full spec
    ''' </summary>
    ''' <param name="aParentId"></param>
    ''' <param name="aSpecId"></param>
    ''' <returns></returns>
    Function ResolvePhantomSpec(aParentId As Decimal, aSpecId As Decimal) As AssignedSpecificationDTO

    ''' <summary>
    ''' Compares the properties of two specification versions, each given by id and version. It
    ''' returns Compare-NET-Objects Difference entries, and an empty list means no differences were
    ''' reported.
    ''' </summary>
    Function CompareSpecificationProperties(aOriginalSpecId As Decimal,
                                            aOriginalSpecVersion As Decimal,
                                            aCompraredSpecId As Decimal,
                                            aComparedSpecVersion As Decimal) As List(Of Difference)

    ''' <summary>
    ''' Takes a separate info card node number for each side, so fields of nodes with different
    ''' numbers can be compared across the two specification versions. Results use
    ''' SpecificationInfoFieldCompare, not the library Difference type.
    ''' </summary>
    Function CompareSpecificationInfoFields(aOriginalSpecId As Decimal,
                                            aOriginalVersion As Decimal,
                                            aComparedSpecId As Decimal,
                                            aComparedVersion As Decimal,
                                            aOriginalInfoCardNodeNumber As Decimal,
                                            aComparedInfoCardNodeNumber As Decimal) As List(Of SpecificationInfoFieldCompare)


    ''' <summary>
    ''' Compares the info cards of two specification versions. Unlike
    ''' CompareSpecificationInfoFields, it takes no node number, and results use
    ''' SpecificationInfoCardCompare.
    ''' </summary>
    Function CompareSpecificationInfoCards(aOriginalSpecId As Decimal,
                                           aOriginalSpecVersion As Decimal,
                                           aCompraredSpecId As Decimal,
                                           aComparedSpecVersion As Decimal) As List(Of SpecificationInfoCardCompare)

    ''' <summary>
    ''' Here aTake comes before aSkip, the reverse of GetHeaders, so do not copy argument order
    ''' between the two calls. The page comes back as one ComponentsHeaderDTO.
    ''' </summary>
    Function GetComponentHeaders(aFilter As String, aTake As Integer, aSkip As Integer) As ComponentsHeaderDTO


    ''' <summary>
    ''' Returns ApprovalStatusInfo entries for one specification version. GetUsersThatApprovedSpec
    ''' and GetSpecificationPendingApprovals return approval data in other shapes.
    ''' </summary>
    Function GetConfigApprovals(aSpecId As Decimal, aSpecVersion As Decimal) As List(Of ApprovalStatusInfo)


    ''' <summary>
    ''' Returns the approval statuses of one specification version as BaseStatusDTO items.
    ''' </summary>
    Function GetApprovalStatuses(aSpecId As Decimal, aSpecVersion As Decimal) As List(Of BaseStatusDTO)

    ''' <summary>
    ''' Evaluates info field calculations for one specification version. aIgnoreInvalidatedValues
    ''' defaults to False, so a call that omits it does not ignore invalidated values.
    ''' </summary>
    Sub EvaluateInfoFieldCalculations(aSpecId As Decimal, aSpecVersion As Decimal, Optional aIgnoreInvalidatedValues As Boolean = False)

    Function CheckSpecificationDependencies(aRndvSp As Global.RnD.Model.EF.RndvSp) As DeleteSpecificationResult
    Sub ValidatePEDLimits(aSpec As SpecificationFullDTO, aRndvSp As Global.RnD.Model.EF.RndvSp)
    Function GetAttributeValueFromSpec(aSP As Decimal?, aSP_Version As Decimal?, aListOfAttributes As List(Of Decimal)) As List(Of AttributeDTO)
    Function GetLatestAttributeValues(aListOfAttributes As List(Of Decimal)) As List(Of AttributeDTO)

End Interface

End Namespace
