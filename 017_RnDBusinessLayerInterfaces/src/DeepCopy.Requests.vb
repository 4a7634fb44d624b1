Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces.Model
Partial Public Class DeepCopy

#Region "RequestFullDTO"
    ''' <summary>
    ''' Builds a new RequestFullDTO from source's values, and Nothing in gives Nothing out. Keep the
    ''' member list in step with the overload below that takes a target, which writes the same
    ''' members onto an existing object.
    ''' </summary>
    Public Shared Function Copy(source As RequestFullDTO) As RequestFullDTO
        ' The check runs before any allocation, so a Nothing source creates no object. It also
        ' means none of the member reads below runs against a null reference, where each would
        ' raise a NullReferenceException.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The target starts from the parameterless constructor. A RequestFullDTO member that is
        ' not named in the list below keeps whatever value the constructor leaves, so a newly
        ' added member is absent from every copy until it is added here.
        Dim target As New RequestFullDTO
        ' The scalar list from here down to HasDocumentsInInfofield is the same, in the same
        ' order, in all six request overloads: full, header and grid-row, each with and without a
        ' target. A change to this block usually belongs in all six.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        ' ID here and UNIQUE_ID further down are taken straight from source. The new object
        ' therefore holds the same identity values as the original rather than fresh ones.
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.CONTEXT = source.CONTEXT
        target.RequestContextDescription = source.RequestContextDescription
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.StatusStyle1 = source.StatusStyle1
        ' TemplateId and TemplateVersion are read from the same source object in one pass. Within
        ' this method the copy cannot pair an id from one record with a version from another.
        target.TemplateId = source.TemplateId
        target.TemplateVersion = source.TemplateVersion
        target.TemplateShortDescription = source.TemplateShortDescription
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.SamplingDate = source.SamplingDate
        target.CreatedBy = source.CreatedBy
        target.RequestClass = source.RequestClass
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        ' The due date and the five numbered date members are copied as source holds them. No date
        ' is derived from another or checked against another here.
        target.DueDate = source.DueDate
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.AllowAnySampleType = source.AllowAnySampleType
        target.AllowNewSample = source.AllowNewSample
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.HasFormulaWorkbench = source.HasFormulaWorkbench
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ResponsibleForHandlingOfRequest = source.ResponsibleForHandlingOfRequest
        target.ResponsibleForHandlingOfRequestUsername = source.ResponsibleForHandlingOfRequestUsername
        ' NumberOfSamplesAssigned and NumberOfChildRequests are copied, not recounted from the
        ' Samples and ChildRequests lists further down. The copy's counts agree with its lists
        ' only as far as source's already did.
        target.NumberOfSamplesAssigned = source.NumberOfSamplesAssigned
        target.NumberOfChildRequests = source.NumberOfChildRequests
        target.LogHistory = source.LogHistory
        target.Priority = source.Priority
        target.LabelFormat = source.LabelFormat
        target.ModifyReason = source.ModifyReason
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        ' The HasSample, HasChildRequests, HasPlates and HasSpecifications flags are copied as
        ' stored. None is derived from the matching collection, so a flag and its list can
        ' disagree in the copy exactly as they do in source.
        target.HasSample = source.HasSample
        target.HasChildRequests = source.HasChildRequests
        target.HasPlates = source.HasPlates
        target.HasSpecifications = source.HasSpecifications
        target.ChildRqClass = source.ChildRqClass
        target.HasDistinctChildRqClasses = source.HasDistinctChildRqClasses
        target.RequestTemplateType = source.RequestTemplateType
        target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
        target.RequestTemplateTypeShortDescription = source.RequestTemplateTypeShortDescription
        target.HasAssignableSample = source.HasAssignableSample
        target.AssignableRequestTypes = source.AssignableRequestTypes
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        ' Status and StatusDescription are copied side by side from one source. The copy shows the
        ' same status text that source showed for its status.
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        ' The collection members from here on are assigned as they are, not through Copy. Only
        ' FormulaWorkbench below is routed through an overload.
        target.InfoCards = source.InfoCards
        ' This method creates no list when a collection member is Nothing or empty. Whatever
        ' source returns for InfoFields and the members below is what target receives.
        target.InfoFields = source.InfoFields
        target.Attributes = source.Attributes
        target.LocationTypes = source.LocationTypes
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.Specifications = source.Specifications
        target.ChildRequests = source.ChildRequests
        ' FormulaWorkbench is the only member here that goes through a one-argument Copy overload,
        ' chosen at compile time from the property's declared type. Every other member, including
        ' the collections above, is assigned directly.
        target.FormulaWorkbench = Copy(source.FormulaWorkbench)
        ' TransactionId is copied like any scalar. The copy carries source's value, not a new or
        ' cleared one.
        target.TransactionId = source.TransactionId
        ' HasAnyChildren is copied, not computed from ChildRequests or NumberOfChildRequests. It
        ' stays whatever source said.
        target.HasAnyChildren = source.HasAnyChildren
        ' Source is only read in this method, and the result is a separate RequestFullDTO instance
        ' that the caller owns.
        Return target
    End Function
    ''' <summary>
    ''' Writes source's values onto the existing target instead of building a new record. The
    ''' counter array carries the recursion depth across nested calls. Callers may omit it, and then
    ''' Visual Basic passes an empty array, not Nothing.
    ''' </summary>
    Public Shared Function Copy(source As RequestFullDTO, target As RequestFullDTO, ParamArray counter() As Integer) As RequestFullDTO
        ' The value HandleCounter returns replaces the parameter, so ShouldBreak below sees that
        ' value and not the raw argument.
        counter = HandleCounter(counter)
        ' The depth check runs before the null check. Once ShouldBreak reports the limit, Nothing
        ' comes back even for valid source and target, and target keeps its old values.
        If ShouldBreak(counter) Then
            ' Returning before the member writes means a tripped limit changes nothing on target.
            ' Callers that need to know whether a write happened must compare the result with
            ' Nothing.
            Return Nothing
        End If
        ' If either argument is Nothing, target is left untouched and Nothing is returned. The
        ' return value alone does not tell this case apart from a tripped depth limit.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Members are written in place, one at a time. If an assignment throws partway through,
        ' the members above it are already updated on target and those below keep their old
        ' values.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.CONTEXT = source.CONTEXT
        target.RequestContextDescription = source.RequestContextDescription
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.StatusStyle1 = source.StatusStyle1
        target.TemplateId = source.TemplateId
        target.TemplateVersion = source.TemplateVersion
        target.TemplateShortDescription = source.TemplateShortDescription
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.SamplingDate = source.SamplingDate
        target.CreatedBy = source.CreatedBy
        target.RequestClass = source.RequestClass
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.AllowAnySampleType = source.AllowAnySampleType
        target.AllowNewSample = source.AllowNewSample
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.HasFormulaWorkbench = source.HasFormulaWorkbench
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ResponsibleForHandlingOfRequest = source.ResponsibleForHandlingOfRequest
        target.ResponsibleForHandlingOfRequestUsername = source.ResponsibleForHandlingOfRequestUsername
        target.NumberOfSamplesAssigned = source.NumberOfSamplesAssigned
        target.NumberOfChildRequests = source.NumberOfChildRequests
        target.LogHistory = source.LogHistory
        target.Priority = source.Priority
        target.LabelFormat = source.LabelFormat
        target.ModifyReason = source.ModifyReason
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.HasSample = source.HasSample
        target.HasChildRequests = source.HasChildRequests
        target.HasPlates = source.HasPlates
        target.HasSpecifications = source.HasSpecifications
        target.ChildRqClass = source.ChildRqClass
        target.HasDistinctChildRqClasses = source.HasDistinctChildRqClasses
        target.RequestTemplateType = source.RequestTemplateType
        target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
        target.RequestTemplateTypeShortDescription = source.RequestTemplateTypeShortDescription
        target.HasAssignableSample = source.HasAssignableSample
        target.AssignableRequestTypes = source.AssignableRequestTypes
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        ' The collection members are assigned in the same order as in the one-argument overload.
        ' Target ends up with the same values source returns for each list.
        target.InfoCards = source.InfoCards
        target.InfoFields = source.InfoFields
        target.Attributes = source.Attributes
        target.LocationTypes = source.LocationTypes
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.Specifications = source.Specifications
        target.ChildRequests = source.ChildRequests
        ' Here FormulaWorkbench is assigned directly, not passed through Copy as in the
        ' one-argument overload. Both methods need the same edit if that member's handling
        ' changes.
        target.FormulaWorkbench = source.FormulaWorkbench
        ' TransactionId and HasAnyChildren close the list here as in the one-argument overload.
        ' The two methods differ only in how FormulaWorkbench is handled.
        target.TransactionId = source.TransactionId
        target.HasAnyChildren = source.HasAnyChildren
        ' The same target instance passed in is returned, so a successful call can be chained. A
        ' Nothing result means either a tripped limit or a Nothing argument.
        Return target
    End Function
#End Region
#Region "RequestHeaderDTO"
    ''' <summary>
    ''' Copies the header members only. It stops at HasDocumentsInInfofield and carries none of the
    ''' collections, FormulaWorkbench, TransactionId or HasAnyChildren that the full and grid-row
    ''' overloads copy.
    ''' </summary>
    Public Shared Function Copy(source As RequestHeaderDTO) As RequestHeaderDTO
        ' As in the other one-argument overloads, a Nothing source short-circuits before any
        ' allocation or member read.
        If source Is Nothing Then
            Return Nothing
        End If
        ' Members of RequestHeaderDTO that are not listed below keep the constructor's defaults on
        ' the new object.
        Dim target As New RequestHeaderDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.CONTEXT = source.CONTEXT
        target.RequestContextDescription = source.RequestContextDescription
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.StatusStyle1 = source.StatusStyle1
        target.TemplateId = source.TemplateId
        target.TemplateVersion = source.TemplateVersion
        target.TemplateShortDescription = source.TemplateShortDescription
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.SamplingDate = source.SamplingDate
        target.CreatedBy = source.CreatedBy
        target.RequestClass = source.RequestClass
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.AllowAnySampleType = source.AllowAnySampleType
        target.AllowNewSample = source.AllowNewSample
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.HasFormulaWorkbench = source.HasFormulaWorkbench
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ResponsibleForHandlingOfRequest = source.ResponsibleForHandlingOfRequest
        target.ResponsibleForHandlingOfRequestUsername = source.ResponsibleForHandlingOfRequestUsername
        target.NumberOfSamplesAssigned = source.NumberOfSamplesAssigned
        target.NumberOfChildRequests = source.NumberOfChildRequests
        target.LogHistory = source.LogHistory
        target.Priority = source.Priority
        target.LabelFormat = source.LabelFormat
        target.ModifyReason = source.ModifyReason
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.HasSample = source.HasSample
        target.HasChildRequests = source.HasChildRequests
        target.HasPlates = source.HasPlates
        target.HasSpecifications = source.HasSpecifications
        target.ChildRqClass = source.ChildRqClass
        target.HasDistinctChildRqClasses = source.HasDistinctChildRqClasses
        target.RequestTemplateType = source.RequestTemplateType
        target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
        target.RequestTemplateTypeShortDescription = source.RequestTemplateTypeShortDescription
        target.HasAssignableSample = source.HasAssignableSample
        target.AssignableRequestTypes = source.AssignableRequestTypes
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        ' HasDocumentsInInfofield is the last member copied for a header. The collections,
        ' FormulaWorkbench, TransactionId and HasAnyChildren are not touched at all here.
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        ' A new, separate header object is returned. Source is only read.
        Return target
    End Function
    ''' <summary>
    ''' Follows the same contract as the RequestFullDTO overload that takes a target: depth check
    ''' first, then the null check, then the header members written onto target.
    ''' </summary>
    Public Shared Function Copy(source As RequestHeaderDTO, target As RequestHeaderDTO, ParamArray counter() As Integer) As RequestHeaderDTO
        ' With no counter arguments, Visual Basic passes a zero-length array. With one argument,
        ' such as Copy(a, b, 3), counter arrives as a one-element array holding 3. HandleCounter
        ' receives whichever of these the caller produced.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' Both arguments are tested with OrElse, so a Nothing source is caught before target is
        ' inspected. Either one being Nothing returns before any write.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' The header members are written in place in the same order as the one-argument header
        ' overload, so the two lists can be compared line by line when a member is added.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.CONTEXT = source.CONTEXT
        target.RequestContextDescription = source.RequestContextDescription
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.StatusStyle1 = source.StatusStyle1
        target.TemplateId = source.TemplateId
        target.TemplateVersion = source.TemplateVersion
        target.TemplateShortDescription = source.TemplateShortDescription
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.SamplingDate = source.SamplingDate
        target.CreatedBy = source.CreatedBy
        target.RequestClass = source.RequestClass
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.AllowAnySampleType = source.AllowAnySampleType
        target.AllowNewSample = source.AllowNewSample
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.HasFormulaWorkbench = source.HasFormulaWorkbench
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ResponsibleForHandlingOfRequest = source.ResponsibleForHandlingOfRequest
        target.ResponsibleForHandlingOfRequestUsername = source.ResponsibleForHandlingOfRequestUsername
        target.NumberOfSamplesAssigned = source.NumberOfSamplesAssigned
        target.NumberOfChildRequests = source.NumberOfChildRequests
        target.LogHistory = source.LogHistory
        target.Priority = source.Priority
        target.LabelFormat = source.LabelFormat
        target.ModifyReason = source.ModifyReason
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.HasSample = source.HasSample
        target.HasChildRequests = source.HasChildRequests
        target.HasPlates = source.HasPlates
        target.HasSpecifications = source.HasSpecifications
        target.ChildRqClass = source.ChildRqClass
        target.HasDistinctChildRqClasses = source.HasDistinctChildRqClasses
        target.RequestTemplateType = source.RequestTemplateType
        target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
        target.RequestTemplateTypeShortDescription = source.RequestTemplateTypeShortDescription
        target.HasAssignableSample = source.HasAssignableSample
        target.AssignableRequestTypes = source.AssignableRequestTypes
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        ' Target itself is returned after the header members are written. Members outside the
        ' header list keep their earlier values on target.
        Return target
    End Function
#End Region
#Region "RequestGridRowDTO"
    ''' <summary>
    ''' Copies the same members as the one-argument RequestFullDTO overload and adds
    ''' ShouldSaveChanges at the end. A member added to one list is not picked up by the other.
    ''' </summary>
    Public Shared Function Copy(source As RequestGridRowDTO) As RequestGridRowDTO
        ' A Nothing source returns Nothing before a grid row is allocated or any member is read.
        If source Is Nothing Then
            Return Nothing
        End If
        ' Members of RequestGridRowDTO not listed below keep the constructor's defaults. A member
        ' added to the type needs a line here and in the overload that takes a target.
        Dim target As New RequestGridRowDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.CONTEXT = source.CONTEXT
        target.RequestContextDescription = source.RequestContextDescription
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.StatusStyle1 = source.StatusStyle1
        target.TemplateId = source.TemplateId
        target.TemplateVersion = source.TemplateVersion
        target.TemplateShortDescription = source.TemplateShortDescription
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.SamplingDate = source.SamplingDate
        target.CreatedBy = source.CreatedBy
        target.RequestClass = source.RequestClass
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.AllowAnySampleType = source.AllowAnySampleType
        target.AllowNewSample = source.AllowNewSample
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.HasFormulaWorkbench = source.HasFormulaWorkbench
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ResponsibleForHandlingOfRequest = source.ResponsibleForHandlingOfRequest
        target.ResponsibleForHandlingOfRequestUsername = source.ResponsibleForHandlingOfRequestUsername
        target.NumberOfSamplesAssigned = source.NumberOfSamplesAssigned
        target.NumberOfChildRequests = source.NumberOfChildRequests
        target.LogHistory = source.LogHistory
        target.Priority = source.Priority
        target.LabelFormat = source.LabelFormat
        target.ModifyReason = source.ModifyReason
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.HasSample = source.HasSample
        target.HasChildRequests = source.HasChildRequests
        target.HasPlates = source.HasPlates
        target.HasSpecifications = source.HasSpecifications
        target.ChildRqClass = source.ChildRqClass
        target.HasDistinctChildRqClasses = source.HasDistinctChildRqClasses
        target.RequestTemplateType = source.RequestTemplateType
        target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
        target.RequestTemplateTypeShortDescription = source.RequestTemplateTypeShortDescription
        target.HasAssignableSample = source.HasAssignableSample
        target.AssignableRequestTypes = source.AssignableRequestTypes
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        ' The collection members are assigned in the same order as in the RequestFullDTO overload.
        ' This method builds no list when source holds Nothing.
        target.InfoCards = source.InfoCards
        target.InfoFields = source.InfoFields
        target.Attributes = source.Attributes
        target.LocationTypes = source.LocationTypes
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.Specifications = source.Specifications
        target.ChildRequests = source.ChildRequests
        ' As in the RequestFullDTO overload, only FormulaWorkbench goes through Copy, and the
        ' lists above are assigned directly.
        target.FormulaWorkbench = Copy(source.FormulaWorkbench)
        target.TransactionId = source.TransactionId
        target.HasAnyChildren = source.HasAnyChildren
        ' ShouldSaveChanges is the one member grid rows carry beyond the RequestFullDTO list.
        target.ShouldSaveChanges = source.ShouldSaveChanges
        ' A new grid row is returned, and source is only read.
        Return target
    End Function
    ''' <summary>
    ''' Writes the grid-row members onto target under the same depth and null checks as the other
    ''' overloads that take a target.
    ''' </summary>
    Public Shared Function Copy(source As RequestGridRowDTO, target As RequestGridRowDTO, ParamArray counter() As Integer) As RequestGridRowDTO
        ' Omitting the counter arguments gives a zero-length array here, and the value
        ' HandleCounter returns decides what ShouldBreak sees.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' Either argument being Nothing returns before any write, so target stays as it was.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Members are written in place in the same order as the one-argument grid-row overload. An
        ' exception partway leaves earlier members updated.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.CONTEXT = source.CONTEXT
        target.RequestContextDescription = source.RequestContextDescription
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.StatusStyle1 = source.StatusStyle1
        target.TemplateId = source.TemplateId
        target.TemplateVersion = source.TemplateVersion
        target.TemplateShortDescription = source.TemplateShortDescription
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.SamplingDate = source.SamplingDate
        target.CreatedBy = source.CreatedBy
        target.RequestClass = source.RequestClass
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.AllowAnySampleType = source.AllowAnySampleType
        target.AllowNewSample = source.AllowNewSample
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.HasFormulaWorkbench = source.HasFormulaWorkbench
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.ResponsibleForHandlingOfRequest = source.ResponsibleForHandlingOfRequest
        target.ResponsibleForHandlingOfRequestUsername = source.ResponsibleForHandlingOfRequestUsername
        target.NumberOfSamplesAssigned = source.NumberOfSamplesAssigned
        target.NumberOfChildRequests = source.NumberOfChildRequests
        target.LogHistory = source.LogHistory
        target.Priority = source.Priority
        target.LabelFormat = source.LabelFormat
        target.ModifyReason = source.ModifyReason
        target.Comment = source.Comment
        target.LastComment = source.LastComment
        target.HasSample = source.HasSample
        target.HasChildRequests = source.HasChildRequests
        target.HasPlates = source.HasPlates
        target.HasSpecifications = source.HasSpecifications
        target.ChildRqClass = source.ChildRqClass
        target.HasDistinctChildRqClasses = source.HasDistinctChildRqClasses
        target.RequestTemplateType = source.RequestTemplateType
        target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
        target.RequestTemplateTypeShortDescription = source.RequestTemplateTypeShortDescription
        target.HasAssignableSample = source.HasAssignableSample
        target.AssignableRequestTypes = source.AssignableRequestTypes
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.InfoCards = source.InfoCards
        target.InfoFields = source.InfoFields
        target.Attributes = source.Attributes
        target.LocationTypes = source.LocationTypes
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.Specifications = source.Specifications
        target.ChildRequests = source.ChildRequests
        ' FormulaWorkbench is assigned directly here, unlike the one-argument grid-row overload,
        ' which passes it through Copy.
        target.FormulaWorkbench = source.FormulaWorkbench
        target.TransactionId = source.TransactionId
        target.HasAnyChildren = source.HasAnyChildren
        ' ShouldSaveChanges is written last, after TransactionId and HasAnyChildren, matching the
        ' one-argument grid-row overload.
        target.ShouldSaveChanges = source.ShouldSaveChanges
        ' Target is returned so the caller can tell a completed write from the Nothing of a
        ' tripped limit or a Nothing argument.
        Return target
    End Function
#End Region
#Region "ProtocolConditionSetDTO"
    ''' <summary>
    ''' Nothing in gives Nothing out. The object initializer runs after the parameterless
    ''' constructor, so source's value overrides any default the constructor sets for these five
    ''' members.
    ''' </summary>
    Public Shared Function Copy(source As ProtocolConditionSetDTO) As ProtocolConditionSetDTO
        ' A Nothing source returns Nothing without reading any of the five members below.
        If source Is Nothing Then
            Return Nothing
        End If
        ' All five members are read from source inside one expression. The new object only reaches
        ' the caller after every initializer assignment has completed.
        Return New ProtocolConditionSetDTO() With {
            .Protocol = source.Protocol,
            .Version = source.Version,
            .ProtocolRow = source.ProtocolRow,
            .ConditionSet = source.ConditionSet,
            .Description = source.Description
        }
    End Function
    ''' <summary>
    ''' Writes the five protocol condition members onto target. A tripped depth limit or a Nothing
    ''' argument returns Nothing before any member is written.
    ''' </summary>
    Public Shared Function Copy(source As ProtocolConditionSetDTO, target As ProtocolConditionSetDTO, ParamArray counter() As Integer) As ProtocolConditionSetDTO
        ' The counter goes through HandleCounter first, and only its result reaches ShouldBreak,
        ' as in every overload that takes a target.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' Either argument being Nothing returns before any write, so target keeps its old values.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Protocol, Version, ProtocolRow, ConditionSet and Description are written in place in the
        ' same order as the initializer in the one-argument overload.
        target.Protocol = source.Protocol
        target.Version = source.Version
        target.ProtocolRow = source.ProtocolRow
        target.ConditionSet = source.ConditionSet
        target.Description = source.Description
        ' The target passed in is returned, not a new object.
        Return target
    End Function
#End Region
#Region "HistoryDetailsDTO"
    ''' <summary>
    ''' Builds a new HistoryDetailsDTO with every listed member, including OldValue, NewValue and
    ''' the Sanitize flag, and Nothing in gives Nothing out. The initializer runs after the
    ''' constructor, so source's values win over any defaults.
    ''' </summary>
    Public Shared Function Copy(source As HistoryDetailsDTO) As HistoryDetailsDTO
        ' A Nothing source returns Nothing without reading any history member.
        If source Is Nothing Then
            Return Nothing
        End If
        ' The new object is only handed back after all eight initializer assignments have run. An
        ' exception in any of them means no object is returned.
        Return New HistoryDetailsDTO() With {
            .ID = source.ID,
            .PropertyName = source.PropertyName,
            .PropertyKeyName = source.PropertyKeyName,
            .TrSeq = source.TrSeq,
            .EvSeq = source.EvSeq,
            .OldValue = source.OldValue,
            .NewValue = source.NewValue,
            .Sanitize = source.Sanitize
        }
    End Function
    ''' <summary>
    ''' Applies the same depth and null checks as the other overloads that take a target, then
    ''' writes the eight history members onto target.
    ''' </summary>
    Public Shared Function Copy(source As HistoryDetailsDTO, target As HistoryDetailsDTO, ParamArray counter() As Integer) As HistoryDetailsDTO
        ' The counter is replaced by HandleCounter's result before ShouldBreak looks at it, as in
        ' the other overloads that take a target.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' Either argument being Nothing ends the call before any member of target is written.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' The eight history members are written in place in the same order as the initializer in
        ' the one-argument overload.
        target.ID = source.ID
        target.PropertyName = source.PropertyName
        target.PropertyKeyName = source.PropertyKeyName
        target.TrSeq = source.TrSeq
        target.EvSeq = source.EvSeq
        ' OldValue and NewValue are copied side by side from the same source, so the copy records
        ' the same before and after pair as the original.
        target.OldValue = source.OldValue
        target.NewValue = source.NewValue
        ' Sanitize is copied like the other members, so the copy carries source's flag unchanged.
        target.Sanitize = source.Sanitize
        ' The same target instance is returned after all eight members are written.
        Return target
    End Function
#End Region
#Region "EquipmentTypeLinkDTO"
    ''' <summary>
    ''' Builds a new link record, and Nothing in gives Nothing out. The initializer runs after the
    ''' constructor, so source's values override any defaults for these eight members.
    ''' </summary>
    Public Shared Function Copy(source As EquipmentTypeLinkDTO) As EquipmentTypeLinkDTO
        ' A Nothing source returns Nothing before a link object is created.
        If source Is Nothing Then
            Return Nothing
        End If
        ' All eight link members come from source in one initializer. Members of
        ' EquipmentTypeLinkDTO not named here keep the constructor's defaults.
        Return New EquipmentTypeLinkDTO() With {
            .ParentId = source.ParentId,
            .ParentVersion = source.ParentVersion,
            .SecondaryId = source.SecondaryId,
            .EQ_TP = source.EQ_TP,
            .Sequence = source.Sequence,
            .ShortDescription = source.ShortDescription,
            .Description = source.Description,
            .AllowModify = source.AllowModify
        }
    End Function
    ''' <summary>
    ''' Writes the eight link members onto target after the depth and null checks. A tripped limit
    ''' leaves target exactly as it was.
    ''' </summary>
    Public Shared Function Copy(source As EquipmentTypeLinkDTO, target As EquipmentTypeLinkDTO, ParamArray counter() As Integer) As EquipmentTypeLinkDTO
        ' The counter is normalised by HandleCounter before ShouldBreak decides whether to stop,
        ' as in every overload that takes a target.
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' A Nothing source or target returns Nothing with target untouched.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' ParentId and ParentVersion are written together from one source, so target's parent id
        ' and version come from the same record.
        target.ParentId = source.ParentId
        target.ParentVersion = source.ParentVersion
        target.SecondaryId = source.SecondaryId
        target.EQ_TP = source.EQ_TP
        target.Sequence = source.Sequence
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.AllowModify = source.AllowModify
        ' Target is returned after the eight members are written.
        Return target
    End Function
#End Region
#Region "RequestClassHierarchyDTO"
    ''' <summary>
    ''' Nothing in gives Nothing out. RequestClasses is assigned directly rather than through Copy,
    ''' and the initializer sets it and ObjectType after the constructor has run.
    ''' </summary>
    Public Shared Function Copy(source As RequestClassHierarchyDTO) As RequestClassHierarchyDTO
        ' A Nothing source returns Nothing without creating a hierarchy object.
        If source Is Nothing Then
            Return Nothing
        End If
        ' There is no overload that takes a target for this type in this region, so a hierarchy
        ' record can only be copied into a new object here.
        Return New RequestClassHierarchyDTO() With {
            .RequestClasses = source.RequestClasses,
            .ObjectType = source.ObjectType
        }
    End Function
#End Region
End Class
