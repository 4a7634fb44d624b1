' Produces property-by-property copies of sample and attribute data-transfer objects as part of
' the partial DeepCopy class. Each DTO type here gets two Copy overloads: one builds a new target
' from a source, and the other overwrites a target the caller supplies and takes an optional
' counter. The in-place form passes the counter through HandleCounter first and asks ShouldBreak
' whether to stop, returning Nothing before any property is touched if it does. Every property is
' assigned directly, so nested members such as Attributes or InfoFields never go through another
' Copy call here. The list of copied properties differs per type, so a change to one DTO means
' editing both of its overloads.
Imports System.Runtime.CompilerServices
Partial Public Class DeepCopy

#Region "Sample"

#Region "SampleFullDTO"

  ''' <summary>
  ''' Allocates a new SampleFullDTO and assigns each listed property from source, so the result is a
  ''' separate instance with matching values. Any property this method does not assign keeps
  ''' whatever a freshly constructed SampleFullDTO holds.
  ''' </summary>
  Public Shared Function Copy(source As Model.SampleFullDTO) As Model.SampleFullDTO

    ' A null source gives back Nothing rather than an empty DTO, so callers must check the result
    ' before using it.
    If source Is Nothing Then Return Nothing

    ' Because this is a new instance, reassigning a property on the returned DTO later does not
    ' change source.
    Dim target As New Model.SampleFullDTO

    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.CodeMask = source.CodeMask
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.HasAssignableSample = source.HasAssignableSample
    target.HasChildSamples = source.HasChildSamples
    target.StatusStyle1 = source.StatusStyle1
    target.TemplateId = source.TemplateId
    target.TemplateShortDescription = source.TemplateShortDescription
    target.TemplateVersion = source.TemplateVersion
    target.ShelfLifeValue = source.ShelfLifeValue
    target.ShelfLifeUnit = source.ShelfLifeUnit
    target.SamplingDate = source.SamplingDate
    target.CreatedBy = source.CreatedBy
    target.CreatedByUsername = source.CreatedByUsername
    target.ExecutionStartDate = source.ExecutionStartDate
    target.ExecutionEndDate = source.ExecutionEndDate
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.SampleClass = source.SampleClass
    target.Date1 = source.Date1
    target.Date2 = source.Date2
    target.Date3 = source.Date3
    target.Date4 = source.Date4
    target.Date5 = source.Date5
    target.LogHistory = source.LogHistory
    target.Comment = source.Comment
    target.LastComment = source.LastComment
    target.ModifyReason = source.ModifyReason
    target.IsIntervention = source.IsIntervention
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.Study = source.Study
    target.SampleContext = source.SampleContext
    target.SampleContextDescription = source.SampleContextDescription
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Active = source.Active
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
    ' These members are assigned as they are, without a nested Copy call, so the target receives
    ' exactly the object the source property returns. If that object is a reference type, changes
    ' made through it are seen from both DTOs.
    target.Attributes = source.Attributes
    target.LocationTypes = source.LocationTypes
    target.InfoFields = source.InfoFields
    target.ParameterGroups = source.ParameterGroups
    target.InfoCards = source.InfoCards
    target.AccessRights = source.AccessRights
    target.HasSOP = source.HasSOP
    target.TransactionId = source.TransactionId

    Return target

  End Function

  ''' <summary>
  ''' Overwrites the properties of an existing target instead of allocating one, and returns that
  ''' same target on success. The ParamArray lets callers omit the counter; a call with no counter
  ''' argument passes a zero-length array. The method returns Nothing in three cases: ShouldBreak
  ''' asks to stop, source is Nothing, or target is Nothing.
  ''' </summary>
  Public Shared Function Copy(source As Model.SampleFullDTO, target As Model.SampleFullDTO, ParamArray counter() As Integer) As Model.SampleFullDTO

    ' The counter is replaced by whatever HandleCounter returns. ShouldBreak then inspects that
    ' result, not the caller's original array.
    counter = HandleCounter(counter)

    ' This check runs before the null checks, so a stop request takes effect even when source or
    ' target is Nothing. In that case target is left exactly as it was.
    If ShouldBreak(counter) Then Return Nothing

    ' Unlike the one-argument overload, a missing target is not created here. Copy(src, Nothing)
    ' returns Nothing, and no copy exists anywhere afterward.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' Assignments write over target in place, so values the caller had set on these properties are
    ' lost. Properties not in this list keep their earlier target values, which can leave target
    ' holding a mix of old and copied state.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.CodeMask = source.CodeMask
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.HasAssignableSample = source.HasAssignableSample
    target.HasChildSamples = source.HasChildSamples
    target.StatusStyle1 = source.StatusStyle1
    target.TemplateId = source.TemplateId
    target.TemplateShortDescription = source.TemplateShortDescription
    target.TemplateVersion = source.TemplateVersion
    target.ShelfLifeValue = source.ShelfLifeValue
    target.ShelfLifeUnit = source.ShelfLifeUnit
    target.SamplingDate = source.SamplingDate
    target.CreatedBy = source.CreatedBy
    target.CreatedByUsername = source.CreatedByUsername
    target.ExecutionStartDate = source.ExecutionStartDate
    target.ExecutionEndDate = source.ExecutionEndDate
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.SampleClass = source.SampleClass
    target.Date1 = source.Date1
    target.Date2 = source.Date2
    target.Date3 = source.Date3
    target.Date4 = source.Date4
    target.Date5 = source.Date5
    target.LogHistory = source.LogHistory
    target.Comment = source.Comment
    target.LastComment = source.LastComment
    target.ModifyReason = source.ModifyReason
    target.IsIntervention = source.IsIntervention
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.Study = source.Study
    target.SampleContext = source.SampleContext
    target.SampleContextDescription = source.SampleContextDescription
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Active = source.Active
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
    target.Attributes = source.Attributes
    target.LocationTypes = source.LocationTypes
    target.InfoFields = source.InfoFields
    target.ParameterGroups = source.ParameterGroups
    target.InfoCards = source.InfoCards
    target.AccessRights = source.AccessRights
    target.HasSOP = source.HasSOP
    target.TransactionId = source.TransactionId

    ' The caller's own object comes back: after x = Copy(a, b), x and b refer to the same DTO.
    Return target

  End Function

#End Region

#Region "SampleGridRowDTO"

  ''' <summary>
  ''' Follows the same pattern as the SampleFullDTO overload for SampleGridRowDTO. Its property list
  ''' matches that one and adds ShouldSaveChanges.
  ''' </summary>
  Public Shared Function Copy(source As Model.SampleGridRowDTO) As Model.SampleGridRowDTO

    ' Nothing in gives Nothing out, and no grid row is created.
    If source Is Nothing Then Return Nothing

    ' A fresh row instance, so edits made to the returned row by reassignment do not reach source.
    Dim target As New Model.SampleGridRowDTO

    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.CodeMask = source.CodeMask
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.HasAssignableSample = source.HasAssignableSample
    target.HasChildSamples = source.HasChildSamples
    target.StatusStyle1 = source.StatusStyle1
    target.TemplateId = source.TemplateId
    target.TemplateShortDescription = source.TemplateShortDescription
    target.TemplateVersion = source.TemplateVersion
    target.ShelfLifeValue = source.ShelfLifeValue
    target.ShelfLifeUnit = source.ShelfLifeUnit
    target.SamplingDate = source.SamplingDate
    target.CreatedBy = source.CreatedBy
    target.CreatedByUsername = source.CreatedByUsername
    target.ExecutionStartDate = source.ExecutionStartDate
    target.ExecutionEndDate = source.ExecutionEndDate
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.SampleClass = source.SampleClass
    target.Date1 = source.Date1
    target.Date2 = source.Date2
    target.Date3 = source.Date3
    target.Date4 = source.Date4
    target.Date5 = source.Date5
    target.LogHistory = source.LogHistory
    target.Comment = source.Comment
    target.LastComment = source.LastComment
    target.ModifyReason = source.ModifyReason
    target.IsIntervention = source.IsIntervention
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.Study = source.Study
    target.SampleContext = source.SampleContext
    target.SampleContextDescription = source.SampleContextDescription
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Active = source.Active
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
    target.Attributes = source.Attributes
    target.LocationTypes = source.LocationTypes
    target.InfoFields = source.InfoFields
    target.ParameterGroups = source.ParameterGroups
    target.InfoCards = source.InfoCards
    target.AccessRights = source.AccessRights
    target.HasSOP = source.HasSOP
    target.TransactionId = source.TransactionId
    ' This is the one property a grid row copies beyond the SampleFullDTO list, so a cloned row
    ' keeps the source row's ShouldSaveChanges value.
    target.ShouldSaveChanges = source.ShouldSaveChanges

    Return target

  End Function

  ''' <summary>
  ''' In-place variant for grid rows. It returns the target that was passed in, or Nothing under the
  ''' same stop and null conditions as the other in-place overloads.
  ''' </summary>
  Public Shared Function Copy(source As Model.SampleGridRowDTO, target As Model.SampleGridRowDTO, ParamArray counter() As Integer) As Model.SampleGridRowDTO

    ' The reassigned counter is what ShouldBreak examines below. An omitted counter reaches
    ' HandleCounter as an empty array.
    counter = HandleCounter(counter)

    ' Checked before any null test, so a stop request returns Nothing even for valid arguments and
    ' leaves target unchanged.
    If ShouldBreak(counter) Then Return Nothing

    ' Both arguments must be present; either one being Nothing ends the call with no property
    ' written.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' From here down, each assignment replaces the target row's existing value.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.CodeMask = source.CodeMask
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.HasAssignableSample = source.HasAssignableSample
    target.HasChildSamples = source.HasChildSamples
    target.StatusStyle1 = source.StatusStyle1
    target.TemplateId = source.TemplateId
    target.TemplateShortDescription = source.TemplateShortDescription
    target.TemplateVersion = source.TemplateVersion
    target.ShelfLifeValue = source.ShelfLifeValue
    target.ShelfLifeUnit = source.ShelfLifeUnit
    target.SamplingDate = source.SamplingDate
    target.CreatedBy = source.CreatedBy
    target.CreatedByUsername = source.CreatedByUsername
    target.ExecutionStartDate = source.ExecutionStartDate
    target.ExecutionEndDate = source.ExecutionEndDate
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.SampleClass = source.SampleClass
    target.Date1 = source.Date1
    target.Date2 = source.Date2
    target.Date3 = source.Date3
    target.Date4 = source.Date4
    target.Date5 = source.Date5
    target.LogHistory = source.LogHistory
    target.Comment = source.Comment
    target.LastComment = source.LastComment
    target.ModifyReason = source.ModifyReason
    target.IsIntervention = source.IsIntervention
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.Study = source.Study
    target.SampleContext = source.SampleContext
    target.SampleContextDescription = source.SampleContextDescription
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Active = source.Active
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
    target.Attributes = source.Attributes
    target.LocationTypes = source.LocationTypes
    target.InfoFields = source.InfoFields
    target.ParameterGroups = source.ParameterGroups
    target.InfoCards = source.InfoCards
    target.AccessRights = source.AccessRights
    target.HasSOP = source.HasSOP
    target.TransactionId = source.TransactionId
    ' Copied in place as well, so refreshing a row from a source also replaces the target's
    ' ShouldSaveChanges flag with the source's.
    target.ShouldSaveChanges = source.ShouldSaveChanges

    ' Returns the caller's row rather than a new one, so the caller can keep using its existing
    ' reference.
    Return target

  End Function

#End Region

#Region "SampleHeaderDTO"

  ''' <summary>
  ''' Copies a SampleHeaderDTO with a shorter list than the other sample types. None of the members
  ''' that the SampleFullDTO copy assigns after HasDocumentsInInfofield, from Attributes through
  ''' TransactionId, are assigned here.
  ''' </summary>
  Public Shared Function Copy(source As Model.SampleHeaderDTO) As Model.SampleHeaderDTO

    ' A null header gives Nothing, with no instance allocated.
    If source Is Nothing Then Return Nothing

    ' New header instance; only the properties below carry source values, and everything else
    ' stays at the constructor's state.
    Dim target As New Model.SampleHeaderDTO

    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.CodeMask = source.CodeMask
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.HasAssignableSample = source.HasAssignableSample
    target.HasChildSamples = source.HasChildSamples
    target.StatusStyle1 = source.StatusStyle1
    target.TemplateId = source.TemplateId
    target.TemplateShortDescription = source.TemplateShortDescription
    target.TemplateVersion = source.TemplateVersion
    target.ShelfLifeValue = source.ShelfLifeValue
    target.ShelfLifeUnit = source.ShelfLifeUnit
    target.SamplingDate = source.SamplingDate
    target.CreatedBy = source.CreatedBy
    target.CreatedByUsername = source.CreatedByUsername
    target.ExecutionStartDate = source.ExecutionStartDate
    target.ExecutionEndDate = source.ExecutionEndDate
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.SampleClass = source.SampleClass
    target.Date1 = source.Date1
    target.Date2 = source.Date2
    target.Date3 = source.Date3
    target.Date4 = source.Date4
    target.Date5 = source.Date5
    target.LogHistory = source.LogHistory
    target.Comment = source.Comment
    target.LastComment = source.LastComment
    target.ModifyReason = source.ModifyReason
    target.IsIntervention = source.IsIntervention
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.Study = source.Study
    target.SampleContext = source.SampleContext
    target.SampleContextDescription = source.SampleContextDescription
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Active = source.Active
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    ' This is the last header assignment. A property added to SampleHeaderDTO needs adding here
    ' and in the in-place overload below, since the two lists are written out separately.
    target.HasDocumentsInInfofield = source.HasDocumentsInInfofield

    Return target

  End Function

  ''' <summary>
  ''' In-place header copy with the same counter, stop and null rules as the other in-place
  ''' overloads. On success it returns the header the caller passed in.
  ''' </summary>
  Public Shared Function Copy(source As Model.SampleHeaderDTO, target As Model.SampleHeaderDTO, ParamArray counter() As Integer) As Model.SampleHeaderDTO

    ' HandleCounter's result replaces the ParamArray before ShouldBreak sees it.
    counter = HandleCounter(counter)

    ' A stop request ends the call before the null checks, returning Nothing and leaving target as
    ' it was.
    If ShouldBreak(counter) Then Return Nothing

    ' A missing header on either side means nothing is written and Nothing is returned.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' Each assignment overwrites the target header's current value; properties outside this list
    ' remain as they were on target.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.CodeMask = source.CodeMask
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.HasAssignableSample = source.HasAssignableSample
    target.HasChildSamples = source.HasChildSamples
    target.StatusStyle1 = source.StatusStyle1
    target.TemplateId = source.TemplateId
    target.TemplateShortDescription = source.TemplateShortDescription
    target.TemplateVersion = source.TemplateVersion
    target.ShelfLifeValue = source.ShelfLifeValue
    target.ShelfLifeUnit = source.ShelfLifeUnit
    target.SamplingDate = source.SamplingDate
    target.CreatedBy = source.CreatedBy
    target.CreatedByUsername = source.CreatedByUsername
    target.ExecutionStartDate = source.ExecutionStartDate
    target.ExecutionEndDate = source.ExecutionEndDate
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.AllowAnyParameterProfile = source.AllowAnyParameterProfile
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.SampleClass = source.SampleClass
    target.Date1 = source.Date1
    target.Date2 = source.Date2
    target.Date3 = source.Date3
    target.Date4 = source.Date4
    target.Date5 = source.Date5
    target.LogHistory = source.LogHistory
    target.Comment = source.Comment
    target.LastComment = source.LastComment
    target.ModifyReason = source.ModifyReason
    target.IsIntervention = source.IsIntervention
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.Study = source.Study
    target.SampleContext = source.SampleContext
    target.SampleContextDescription = source.SampleContextDescription
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Active = source.Active
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    target.HasDocumentsInInfofield = source.HasDocumentsInInfofield

    ' Returns the same header object the caller supplied.
    Return target

  End Function

#End Region

#End Region

#Region "Common"

#Region "AttributeDTO"

  ''' <summary>
  ''' Builds a new AttributeDTO with the same null rule as the sample copies. Its property list
  ''' overlaps the sample types only in shared members such as ID, Description, Status, LifeCycle
  ''' and UNIQUE_ID.
  ''' </summary>
  Public Shared Function Copy(source As Model.AttributeDTO) As Model.AttributeDTO

    ' A null attribute gives Nothing instead of a blank AttributeDTO.
    If source Is Nothing Then Return Nothing

    ' Separate instance; reassigning properties on it afterward does not alter source.
    Dim target As New Model.AttributeDTO

    ' The five context keys, their descriptions and their types are held as parallel numbered
    ' properties. Changing how many keys exist means editing all three groups in both overloads.
    target.CONTEXT = source.CONTEXT
    target.CONTEXT_KEY1 = source.CONTEXT_KEY1
    target.CONTEXT_KEY2 = source.CONTEXT_KEY2
    target.CONTEXT_KEY3 = source.CONTEXT_KEY3
    target.CONTEXT_KEY4 = source.CONTEXT_KEY4
    target.CONTEXT_KEY5 = source.CONTEXT_KEY5
    target.ContextDescription = source.ContextDescription
    target.ContextKey1Description = source.ContextKey1Description
    target.ContextKey2Description = source.ContextKey2Description
    target.ContextKey3Description = source.ContextKey3Description
    target.ContextKey4Description = source.ContextKey4Description
    target.ContextKey5Description = source.ContextKey5Description
    target.ContextKey1Type = source.ContextKey1Type
    target.ContextKey2Type = source.ContextKey2Type
    target.ContextKey3Type = source.ContextKey3Type
    target.ContextKey4Type = source.ContextKey4Type
    target.ContextKey5Type = source.ContextKey5Type
    target.ParentId = source.ParentId
    target.ParentVersion = source.ParentVersion
    target.SecondaryParentId = source.SecondaryParentId
    target.SecondaryParentVersion = source.SecondaryParentVersion
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    ' Value and OriginalValue are both taken from source, so the copy carries over both as they
    ' are, rather than resetting OriginalValue to match Value.
    target.Value = source.Value
    target.OriginalValue = source.OriginalValue
    target.Sequence = source.Sequence
    target.SecondaryParentSequence = source.SecondaryParentSequence
    target.ParameterGroup = source.ParameterGroup
    target.ParameterGroupNode = source.ParameterGroupNode
    target.Parameter = source.Parameter
    target.ParameterNode = source.ParameterNode
    target.Description = source.Description
    target.ShortDescription = source.ShortDescription
    target.IsProtected = source.IsProtected
    target.IsSingleValued = source.IsSingleValued
    target.AllowsNewValues = source.AllowsNewValues
    target.IsStoredInDb = source.IsStoredInDb
    target.InheritAttributes = source.InheritAttributes
    target.RunMode = source.RunMode
    target.Service = source.Service
    target.CfValue = source.CfValue
    target.StatusStyle1 = source.StatusStyle1
    target.DefaultValue = source.DefaultValue
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.LifeCycle = source.LifeCycle
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LogHistory = source.LogHistory
    target.Unit = source.Unit
    target.Format = source.Format
    target.LookUpPtr = source.LookUpPtr
    ' ValueList is assigned without a nested Copy call, so the copy receives the same object the
    ' source property returns.
    target.ValueList = source.ValueList
    target.ValueListType = source.ValueListType
    target.SqlValue = source.SqlValue
    target.Comment = source.Comment
    target.CommentRequired = source.CommentRequired
    target.LastComment = source.LastComment
    ' Translations and LocalizableProperties are handed over as they are, with no per-item copying
    ' here.
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.Status = source.Status
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    ' ParentNode is assigned directly, so whatever object the source points to as its parent is
    ' what the copy points to as well.
    target.ParentNode = source.ParentNode
    target.UNIQUE_ID = source.UNIQUE_ID

    Return target

  End Function

  ''' <summary>
  ''' In-place attribute copy: overwrites the listed properties of target and returns it, or returns
  ''' Nothing if ShouldBreak asks to stop or either argument is Nothing.
  ''' </summary>
  Public Shared Function Copy(source As Model.AttributeDTO, target As Model.AttributeDTO, ParamArray counter() As Integer) As Model.AttributeDTO

    ' The counter ShouldBreak checks is the one HandleCounter returns; callers that pass none
    ' supply a zero-length array.
    counter = HandleCounter(counter)

    ' This runs ahead of the null checks, so a stop request leaves target untouched even when both
    ' arguments are valid.
    If ShouldBreak(counter) Then Return Nothing

    ' No attribute is created when target is Nothing. The caller gets Nothing and must allocate a
    ' target itself, or use the one-argument overload.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing


    ' From here on, target's existing values are replaced; any property not listed keeps its
    ' previous value on target.
    target.CONTEXT = source.CONTEXT
    target.CONTEXT_KEY1 = source.CONTEXT_KEY1
    target.CONTEXT_KEY2 = source.CONTEXT_KEY2
    target.CONTEXT_KEY3 = source.CONTEXT_KEY3
    target.CONTEXT_KEY4 = source.CONTEXT_KEY4
    target.CONTEXT_KEY5 = source.CONTEXT_KEY5
    target.ContextDescription = source.ContextDescription
    target.ContextKey1Description = source.ContextKey1Description
    target.ContextKey2Description = source.ContextKey2Description
    target.ContextKey3Description = source.ContextKey3Description
    target.ContextKey4Description = source.ContextKey4Description
    target.ContextKey5Description = source.ContextKey5Description
    target.ContextKey1Type = source.ContextKey1Type
    target.ContextKey2Type = source.ContextKey2Type
    target.ContextKey3Type = source.ContextKey3Type
    target.ContextKey4Type = source.ContextKey4Type
    target.ContextKey5Type = source.ContextKey5Type
    target.ParentId = source.ParentId
    target.ParentVersion = source.ParentVersion
    target.SecondaryParentId = source.SecondaryParentId
    target.SecondaryParentVersion = source.SecondaryParentVersion
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.Value = source.Value
    target.OriginalValue = source.OriginalValue
    target.Sequence = source.Sequence
    target.SecondaryParentSequence = source.SecondaryParentSequence
    target.ParameterGroup = source.ParameterGroup
    target.ParameterGroupNode = source.ParameterGroupNode
    target.Parameter = source.Parameter
    target.ParameterNode = source.ParameterNode
    target.Description = source.Description
    target.ShortDescription = source.ShortDescription
    target.IsProtected = source.IsProtected
    target.IsSingleValued = source.IsSingleValued
    target.AllowsNewValues = source.AllowsNewValues
    target.IsStoredInDb = source.IsStoredInDb
    target.InheritAttributes = source.InheritAttributes
    target.RunMode = source.RunMode
    target.Service = source.Service
    target.CfValue = source.CfValue
    target.StatusStyle1 = source.StatusStyle1
    target.DefaultValue = source.DefaultValue
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.LifeCycle = source.LifeCycle
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LogHistory = source.LogHistory
    target.Unit = source.Unit
    target.Format = source.Format
    target.LookUpPtr = source.LookUpPtr
    target.ValueList = source.ValueList
    target.ValueListType = source.ValueListType
    target.SqlValue = source.SqlValue
    target.Comment = source.Comment
    target.CommentRequired = source.CommentRequired
    target.LastComment = source.LastComment
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.Status = source.Status
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    ' As in the one-argument overload, the parent reference is assigned as is rather than copied.
    target.ParentNode = source.ParentNode
    target.UNIQUE_ID = source.UNIQUE_ID

    ' Returns the caller's own attribute object, so x = Copy(a, b) leaves x and b as the same
    ' instance.
    Return target

  End Function

#End Region

#End Region

End Class
