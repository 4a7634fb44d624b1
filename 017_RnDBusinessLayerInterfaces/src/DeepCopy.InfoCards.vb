' Creates field-by-field copies of worksheet-row, test-plan-item and info-card DTOs through
' overloaded Copy functions on the shared DeepCopy partial class. Most types get two forms. A
' single-argument form allocates a fresh instance and fills it. A two-argument form overwrites an
' existing target, and before touching anything it consults HandleCounter and ShouldBreak, which
' are defined elsewhere in the class. Each value moves by plain assignment, so reference-typed
' properties end up shared between source and copy. The full info card's Image is the exception:
' it is passed through another Copy overload.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

#Region "WorksheetTypeRowFullDTO"

    ''' <summary>
    ''' The compiler chooses among the Copy overloads by the compile-time type of the argument, so
    ''' this property list applies to expressions declared as WorksheetTypeRowFullDTO. Any property
    ''' not assigned below keeps whatever the parameterless constructor gives it, so a property
    ''' added to the DTO is silently left at its default until a line is added here.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetTypeRowFullDTO) As WorksheetTypeRowFullDTO
        ' A null source returns Nothing instead of an empty object, so callers can pass optional
        ' values straight through and test the result for Nothing.
        If source Is Nothing Then
            Return Nothing
        End If
        ' Because the copy is a new instance, later assignments to the copy's own properties do
        ' not affect the source. Objects referenced by those properties are still shared, because
        ' each line below is a plain assignment.
        Dim target As New WorksheetTypeRowFullDTO()
        target.WT = source.WT
        target.Version = source.Version
        target.RowNr = source.RowNr
        target.ST = source.ST
        target.ST_Version = source.ST_Version
        target.ST_ShortDescription = source.ST_ShortDescription
        target.SC = source.SC
        target.SC_Value = source.SC_Value
        target.SC_Create = source.SC_Create
        target.Fixed_Position = source.Fixed_Position
        ' Example: a source with RowNr = 3 and SC_Value = "x" produces a new object with RowNr = 3
        ' and SC_Value = "x", and the source object itself is unchanged.
        Return target
    End Function

    ''' <summary>
    ''' This overwrite form fills the caller's existing object instead of allocating one, so every
    ''' other reference to target sees the new values. The counter arguments may be omitted, and VB
    ''' then passes an empty array. Example: Copy(src, tgt) with src.RowNr = 3 and tgt.RowNr = 7
    ''' leaves tgt.RowNr = 3 and returns tgt itself.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetTypeRowFullDTO, target As WorksheetTypeRowFullDTO, ParamArray counter() As Integer) As WorksheetTypeRowFullDTO
        ' The result of HandleCounter replaces only the local array reference. ParamArray
        ' parameters are passed ByVal, so the caller's own array variable is never reassigned by
        ' this line.
        counter = HandleCounter(counter)
        ' The break check runs before the null checks. When ShouldBreak returns True, the method
        ' returns Nothing even if source and target are both present, and target keeps every one
        ' of its previous values.
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' If either side is missing, the result is Nothing and nothing is written. Callers cannot
        ' tell this case from the break case by looking at the return value alone.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Each property listed here replaces target's value. Any property of target that is not in
        ' this list keeps its previous value. This is the main difference from the allocating
        ' overload, where such properties keep constructor defaults instead.
        target.WT = source.WT
        target.Version = source.Version
        target.RowNr = source.RowNr
        target.ST = source.ST
        target.ST_Version = source.ST_Version
        target.ST_ShortDescription = source.ST_ShortDescription
        target.SC = source.SC
        target.SC_Value = source.SC_Value
        target.SC_Create = source.SC_Create
        target.Fixed_Position = source.Fixed_Position
        ' On success the function returns the same reference that was passed in as target, so
        ' callers may ignore the result or chain calls on it.
        Return target
    End Function

#End Region

#Region "TestPlanItemDTO"

    ''' <summary>
    ''' This allocating copy of a test-plan item follows the same null rule and assignment style as
    ''' the row copy above. The profile, definition and method identifier/sequence pairs and the
    ''' five context keys are copied as separate values, and nothing here checks that they agree
    ''' with each other.
    ''' </summary>
    Public Shared Function Copy(source As TestPlanItemDTO) As TestPlanItemDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' A new instance is created for each call, so two copies of the same source are distinct
        ' objects that start with equal values.
        Dim target As New TestPlanItemDTO()
        ' No line depends on any other, so the assignment order does not matter. A property added
        ' to TestPlanItemDTO has to be added to both overloads in this region to keep them in
        ' step.
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Version = source.Version
        target.ObjectType = source.ObjectType
        target.HasChildren = source.HasChildren
        target.IsDefinition = source.IsDefinition
        target.AssignmentState = source.AssignmentState
        target.ConfirmAssignment = source.ConfirmAssignment
        target.ParameterProfileId = source.ParameterProfileId
        target.ParameterProfileSeq = source.ParameterProfileSeq
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Context = source.Context
        target.ContextDescription = source.ContextDescription
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ParameterDefinitionId = source.ParameterDefinitionId
        target.ParameterDefinitionSeq = source.ParameterDefinitionSeq
        target.ParameterDefinitionPosition = source.ParameterDefinitionPosition
        target.ParameterNode = source.ParameterNode
        target.MethodDefinitionId = source.MethodDefinitionId
        target.MethodDefinitionSeq = source.MethodDefinitionSeq
        target.MethodNode = source.MethodNode
        target.Loaded = source.Loaded
        target.FrequencyType = source.FrequencyType
        target.IsConfigChild = source.IsConfigChild
        ' The result is independent of the source at the top level only. For example, if
        ' ParameterNode or MethodNode holds an object reference, the source and the copy point at
        ' the same object.
        Return target
    End Function

    ''' <summary>
    ''' This follows the same flow as the row overwrite form: the counter is normalised, the break
    ''' condition is checked, nulls are rejected, and then the same property list as the allocating
    ''' overload above is assigned.
    ''' </summary>
    Public Shared Function Copy(source As TestPlanItemDTO, target As TestPlanItemDTO, ParamArray counter() As Integer) As TestPlanItemDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' Both arguments must be present. A missing source never clears target, because the method
        ' returns before any assignment.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Target is never read before it is written. So if target is the same instance as source,
        ' every assignment is a no-op and the object is unchanged.
        target.ShortDescription = source.ShortDescription
        target.Description = source.Description
        target.Version = source.Version
        target.ObjectType = source.ObjectType
        target.HasChildren = source.HasChildren
        target.IsDefinition = source.IsDefinition
        target.AssignmentState = source.AssignmentState
        target.ConfirmAssignment = source.ConfirmAssignment
        target.ParameterProfileId = source.ParameterProfileId
        target.ParameterProfileSeq = source.ParameterProfileSeq
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Context = source.Context
        target.ContextDescription = source.ContextDescription
        target.ContextKey1 = source.ContextKey1
        target.ContextKey2 = source.ContextKey2
        target.ContextKey3 = source.ContextKey3
        target.ContextKey4 = source.ContextKey4
        target.ContextKey5 = source.ContextKey5
        target.ParameterDefinitionId = source.ParameterDefinitionId
        target.ParameterDefinitionSeq = source.ParameterDefinitionSeq
        target.ParameterDefinitionPosition = source.ParameterDefinitionPosition
        target.ParameterNode = source.ParameterNode
        target.MethodDefinitionId = source.MethodDefinitionId
        target.MethodDefinitionSeq = source.MethodDefinitionSeq
        target.MethodNode = source.MethodNode
        target.Loaded = source.Loaded
        target.FrequencyType = source.FrequencyType
        target.IsConfigChild = source.IsConfigChild
        ' The caller's reference is returned. The break and null cases return Nothing, so callers
        ' that chain on the result must check for Nothing first.
        Return target
    End Function

#End Region

#Region "InfoCardHeaderDTO"

    ''' <summary>
    ''' The Specification, Sample, Request and WorkSheet header regions and the opening part of the
    ''' full info card all repeat this exact property list. A header property added to these DTOs
    ''' therefore has to be added in each of those places.
    ''' </summary>
    Public Shared Function Copy(source As InfoCardHeaderDTO) As InfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' Properties that are not listed, for example ones defined only on a derived header type,
        ' are not copied by this overload because it always creates a plain InfoCardHeaderDTO.
        Dim target As New InfoCardHeaderDTO()
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        ' ExecutionStartDate and ExecutionEndDate are copied independently, so no ordering between
        ' the two dates is checked or enforced here.
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        ' Thumbnail is assigned, not duplicated. If it is an array or another reference type,
        ' changing its contents through the copy also changes the source.
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' This is the overwrite form for the base header. It returns target on success and Nothing on
    ''' a break or on null input, and it writes nothing in either of those two cases.
    ''' </summary>
    Public Shared Function Copy(source As InfoCardHeaderDTO, target As InfoCardHeaderDTO, ParamArray counter() As Integer) As InfoCardHeaderDTO
        counter = HandleCounter(counter)
        ' This check runs before the null test, so a break result takes priority even when both
        ' arguments are present.
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Every listed property of target is replaced, including ID and ParentID. After the call,
        ' target identifies the same card as source.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        ' After a successful call, target matches source on every property listed above, while its
        ' unlisted properties keep their earlier values.
        Return target
    End Function

#End Region

#Region "InfoCardFullDTO"

    ''' <summary>
    ''' This full-card copy assigns the header properties first, then the three collection-like
    ''' members, and then the image. Of those, Image is the one value passed through another Copy
    ''' overload.
    ''' </summary>
    Public Shared Function Copy(source As InfoCardFullDTO) As InfoCardFullDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' A fresh InfoCardFullDTO is created, so the top-level object is never shared with the
        ' source.
        Dim target As New InfoCardFullDTO()
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        ' AccessRights, Attributes and InfoFields are assigned directly rather than copied. If
        ' they hold collections, adding or removing items through the copy also changes the source
        ' card.
        target.AccessRights = source.AccessRights
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        ' The image goes through the single-argument Copy overload that matches Image's declared
        ' type. That overload is declared elsewhere in this class, and whether the copy shares
        ' anything with the source image depends on it.
        target.Image = Copy(source.Image)
        Return target
    End Function

    ''' <summary>
    ''' This is the overwrite form for full cards. Example: with src.InfoFields = A and
    ''' tgt.InfoFields = B, afterwards tgt.InfoFields is A itself, the very same instance, and tgt
    ''' no longer refers to B.
    ''' </summary>
    Public Shared Function Copy(source As InfoCardFullDTO, target As InfoCardFullDTO, ParamArray counter() As Integer) As InfoCardFullDTO
        counter = HandleCounter(counter)
        ' When the break condition holds, nothing below runs, including the Image copy.
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' A null target or source returns Nothing before any header or collection property is
        ' touched.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' The header portion matches the header overloads line for line. Any change to the header
        ' property list has to be repeated here too.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        ' These three assignments share references with the source, just as in the allocating
        ' overload. After the call, source and target hold the same collection instances, if these
        ' are collections.
        target.AccessRights = source.AccessRights
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        ' As in the new-object overload, Image goes through Copy rather than being assigned as is.
        target.Image = Copy(source.Image)
        ' By this point target.Image has been replaced by the result of the single-argument call.
        ' The counter values are not forwarded to that call, and any previous target.Image object
        ' is dropped from target rather than filled in place.
        Return target
    End Function

#End Region

#Region "SpecificationInfoCardHeaderDTO"

    ''' <summary>
    ''' Allocating copy for the specification header. It uses the same property list and null rule
    ''' as the base header copy, and it creates a SpecificationInfoCardHeaderDTO, so the copy keeps
    ''' the specification type.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationInfoCardHeaderDTO) As SpecificationInfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' Properties not in the shared header list keep constructor defaults in this new object.
        Dim target As New SpecificationInfoCardHeaderDTO()
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' Overwrite form for specification headers. It follows the same order as the other overwrite
    ''' forms: the counter is normalised, the break condition is checked, nulls are rejected, and
    ''' then the properties are assigned.
    ''' </summary>
    Public Shared Function Copy(source As SpecificationInfoCardHeaderDTO, target As SpecificationInfoCardHeaderDTO, ParamArray counter() As Integer) As SpecificationInfoCardHeaderDTO
        counter = HandleCounter(counter)
        ' A break returns Nothing and leaves target exactly as it was.
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Listed properties are overwritten, and any specification-specific properties not named
        ' here keep target's previous values.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

#End Region

#Region "SampleInfoCardHeaderDTO"

    ''' <summary>
    ''' Allocating copy for the sample header. It uses the shared header property list, and a null
    ''' source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As SampleInfoCardHeaderDTO) As SampleInfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' Creating a SampleInfoCardHeaderDTO here, rather than the base type, keeps the copy
        ' usable wherever a sample header is expected.
        Dim target As New SampleInfoCardHeaderDTO()
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' Overwrite form for sample headers. On success it returns the target reference, and it
    ''' returns Nothing on a break or on null input.
    ''' </summary>
    Public Shared Function Copy(source As SampleInfoCardHeaderDTO, target As SampleInfoCardHeaderDTO, ParamArray counter() As Integer) As SampleInfoCardHeaderDTO
        counter = HandleCounter(counter)
        ' The break check comes first, so a break wins even when both arguments are present.
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Target is never read before it is written, so copying a sample header onto itself leaves
        ' it unchanged.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

#End Region

#Region "RequestInfoCardHeaderDTO"

    ''' <summary>
    ''' Allocating copy for the request header. It uses the same property list as the other header
    ''' copies, and a null source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As RequestInfoCardHeaderDTO) As RequestInfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' The new instance keeps the request header type. Any property this overload does not list
        ' keeps its constructor default.
        Dim target As New RequestInfoCardHeaderDTO()
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

    ''' <summary>
    ''' Overwrite form for request headers. It uses the same counter, break and null handling as the
    ''' other overwrite forms in this class.
    ''' </summary>
    Public Shared Function Copy(source As RequestInfoCardHeaderDTO, target As RequestInfoCardHeaderDTO, ParamArray counter() As Integer) As RequestInfoCardHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then
            Return Nothing
        End If
        ' A missing source or target yields Nothing, and no property of target has been changed at
        ' that point.
        If source Is Nothing OrElse target Is Nothing Then
            Return Nothing
        End If
        ' Each assignment overwrites target unconditionally, including with null or default values
        ' from source. For example, a source Description of Nothing clears target.Description.
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        Return target
    End Function

#End Region

#Region "WorkSheetInfoCardHeaderDTO"

    ''' <summary>
    ''' Allocating copy for the worksheet header. This region provides the allocating form alone,
    ''' and it uses the same null rule and property list as the other header copies.
    ''' </summary>
    Public Shared Function Copy(source As WorkSheetInfoCardHeaderDTO) As WorkSheetInfoCardHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If
        ' A new WorkSheetInfoCardHeaderDTO is created. Properties not listed below keep their
        ' constructor defaults.
        Dim target As New WorkSheetInfoCardHeaderDTO()
        target.ID = source.ID
        target.ParentID = source.ParentID
        target.SpecificationValue = source.SpecificationValue
        target.Version = source.Version
        target.InfoCardNodeNumber = source.InfoCardNodeNumber
        target.InfoProfileVersion = source.InfoProfileVersion
        target.Description = source.Description
        target.DisplayTitle = source.DisplayTitle
        target.ShortDescription = source.ShortDescription
        target.WindowSizeX = source.WindowSizeX
        target.WindowSizeY = source.WindowSizeY
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.IsProtected = source.IsProtected
        target.IsHidden = source.IsHidden
        target.IsManuallyAdded = source.IsManuallyAdded
        target.NextInfoField = source.NextInfoField
        target.InfoCardClass = source.InfoCardClass
        target.LogHistory = source.LogHistory
        target.AccessRight = source.AccessRight
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Thumbnail = source.Thumbnail
        target.HasMandatoryInfoFields = source.HasMandatoryInfoFields
        target.StatusStyle1 = source.StatusStyle1
        target.IpEffectiveDateTime = source.IpEffectiveDateTime
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.ImageLink = source.ImageLink
        target.FrequencyType = source.FrequencyType
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.Active = source.Active
        target.StatusDescription = source.StatusDescription
        target.StepStatus = source.StepStatus
        target.UNIQUE_ID = source.UNIQUE_ID
        target.ObjectType = source.ObjectType
        ' The copy shares any referenced objects with the source, because each property was
        ' assigned rather than duplicated.
        Return target
    End Function

#End Region

End Class
