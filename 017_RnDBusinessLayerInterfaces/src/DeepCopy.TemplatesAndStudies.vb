Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Sets two properties of an existing target from source and returns that same target. The
    ''' result is Nothing when the depth check stops the copy or when either argument is null. After
    ''' the call, source and target refer to the same RequestClasses object if that property holds a
    ''' reference type.
    ''' </summary>
    Public Shared Function Copy(source As RequestClassHierarchyDTO, target As RequestClassHierarchyDTO, ParamArray counter() As Integer) As RequestClassHierarchyDTO
        ' When the caller omits the counter, VB passes an empty array, not Nothing. The value
        ' HandleCounter returns replaces the array, and ShouldBreak then reads it.
        counter = HandleCounter(counter)

        ' The depth check runs before the null check. Once ShouldBreak is true the method returns
        ' Nothing even for valid arguments, and target keeps its old values.
        If ShouldBreak(counter) Then Return Nothing
        ' A null source or target returns Nothing before any assignment, so target is never
        ' written halfway.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' Only these two properties are carried over. Both are plain assignments with no nested
        ' Copy call, so the counter is not passed any deeper.
        target.RequestClasses = source.RequestClasses
        target.ObjectType = source.ObjectType

        ' The caller can ignore the return value and keep using its own target reference. Only the
        ' early exits give Nothing.
        Return target
    End Function

    ''' <summary>
    ''' The single-argument overloads build a new object from source and take no counter, so
    ''' ShouldBreak never applies to them. A null source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As EventTemplateFullDTO) As EventTemplateFullDTO
        ' A null source yields Nothing. A caller that reads a property straight off the result,
        ' such as Copy(x).ID, must test for Nothing first.
        If source Is Nothing Then Return Nothing

        ' The new object comes from the default constructor. Any property this method does not
        ' assign keeps whatever value the constructor gives it.
        Dim result = New EventTemplateFullDTO

        ' Each line reads one property of source and writes it to the same-named property of
        ' result. No value is converted, checked or recomputed on the way.
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        ' The result gets the same ID, ObjectVersion and UNIQUE_ID as source, so it stands for the
        ' same record and version.
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.IsCurrent = source.IsCurrent
        ' EffectiveFrom and EffectiveTill are copied as a pair without being compared. A source
        ' whose EffectiveTill is earlier than its EffectiveFrom produces a result with the same
        ' inverted range.
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.ShortDescription = source.ShortDescription
        ' InfoProfileId and InfoProfileVersion are copied side by side, so the result points at
        ' the same profile and version as source.
        result.InfoProfileId = source.InfoProfileId
        result.InfoProfileVersion = source.InfoProfileVersion
        result.StatusStyle1 = source.StatusStyle1
        result.Color = source.Color
        result.LogHistory = source.LogHistory
        result.LifeCycleDescription = source.LifeCycleDescription
        ' The scheduler life cycle ID and version are copied next to LifeCycle and
        ' LifecycleVersion. All four come straight from source, and none is derived from another.
        result.SchedulerEventLifeCycleID = source.SchedulerEventLifeCycleID
        result.SchedulerEventLifeCycleVersion = source.SchedulerEventLifeCycleVersion
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusDescription = source.StatusDescription
        result.Status = source.Status
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.UNIQUE_ID = source.UNIQUE_ID
        ' For a reference-type property such as a list, result and source then hold the same
        ' instance. Adding an item through result.Attributes therefore also shows through
        ' source.Attributes.
        result.AccessRights = source.AccessRights
        result.Styles = source.Styles
        result.Attributes = source.Attributes
        result.Translations = source.Translations
        result.LocalizableProperties = source.LocalizableProperties

        Return result
    End Function

    ''' <summary>
    ''' The two-argument overloads write source values into the existing target. The depth and null
    ''' rules are the same as for the request class hierarchy copy above.
    ''' </summary>
    Public Shared Function Copy(source As EventTemplateFullDTO, target As EventTemplateFullDTO, ParamArray counter() As Integer) As EventTemplateFullDTO
        ' Reassigning counter only changes the local parameter. The caller's own array variable is
        ' not redirected, because a ParamArray parameter is passed ByVal.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' This covers the same fields as the single-argument event template copy. A property added
        ' to one of the two needs adding to the other.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        ' ID and ObjectVersion are overwritten too, so target afterwards reports source's
        ' identity, not its own. A caller that wants to keep target's ID must save it before the
        ' call.
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.IsCurrent = source.IsCurrent
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.InfoProfileId = source.InfoProfileId
        target.InfoProfileVersion = source.InfoProfileVersion
        target.StatusStyle1 = source.StatusStyle1
        target.Color = source.Color
        target.LogHistory = source.LogHistory
        target.LifeCycleDescription = source.LifeCycleDescription
        target.SchedulerEventLifeCycleID = source.SchedulerEventLifeCycleID
        target.SchedulerEventLifeCycleVersion = source.SchedulerEventLifeCycleVersion
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' UNIQUE_ID is replaced as well, so after this line source and target carry the same
        ' unique identifier.
        target.UNIQUE_ID = source.UNIQUE_ID
        ' These five replace target's values outright, and nothing is merged. If target.Attributes
        ' held items that source.Attributes lacks, target no longer shows them after this line.
        target.AccessRights = source.AccessRights
        target.Styles = source.Styles
        target.Attributes = source.Attributes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        ' This is the only path that returns target. Every earlier exit returns Nothing, so
        ' Copy(s, t) Is t tells the caller that the copy ran.
        Return target
    End Function

    ''' <summary>
    ''' This copies the scalar event template fields without AccessRights, Styles, Attributes,
    ''' Translations or LocalizableProperties.
    ''' </summary>
    Public Shared Function Copy(source As EventTemplateHeaderDTO) As EventTemplateHeaderDTO
        ' A Nothing source gives Nothing rather than an empty header object.
        If source Is Nothing Then Return Nothing

        Dim result = New EventTemplateHeaderDTO

        ' These assignments are the header part shared with the full event template copy, in the
        ' same order. A line-by-line diff of the two methods therefore shows only the five extra
        ' properties of the full type.
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        ' ID, ObjectVersion and UNIQUE_ID all come from source, so the result identifies the same
        ' record. A caller that needs a separate record must change them afterwards.
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.IsCurrent = source.IsCurrent
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.ShortDescription = source.ShortDescription
        result.InfoProfileId = source.InfoProfileId
        result.InfoProfileVersion = source.InfoProfileVersion
        result.StatusStyle1 = source.StatusStyle1
        result.Color = source.Color
        result.LogHistory = source.LogHistory
        result.LifeCycleDescription = source.LifeCycleDescription
        result.SchedulerEventLifeCycleID = source.SchedulerEventLifeCycleID
        result.SchedulerEventLifeCycleVersion = source.SchedulerEventLifeCycleVersion
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusDescription = source.StatusDescription
        result.Status = source.Status
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.UNIQUE_ID = source.UNIQUE_ID

        Return result
    End Function

    ''' <summary>
    ''' The field list matches the single-argument header copy. Keep both lists in step when the
    ''' header type changes.
    ''' </summary>
    Public Shared Function Copy(source As EventTemplateHeaderDTO, target As EventTemplateHeaderDTO, ParamArray counter() As Integer) As EventTemplateHeaderDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' Any target property not named below keeps its previous value. This overload only
        ' overwrites the header fields.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.IsCurrent = source.IsCurrent
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.ShortDescription = source.ShortDescription
        target.InfoProfileId = source.InfoProfileId
        target.InfoProfileVersion = source.InfoProfileVersion
        target.StatusStyle1 = source.StatusStyle1
        target.Color = source.Color
        target.LogHistory = source.LogHistory
        target.LifeCycleDescription = source.LifeCycleDescription
        target.SchedulerEventLifeCycleID = source.SchedulerEventLifeCycleID
        target.SchedulerEventLifeCycleVersion = source.SchedulerEventLifeCycleVersion
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID

        Return target
    End Function

    ''' <summary>
    ''' Only these four properties are copied. The result takes no ID from source, unlike the file
    ''' type copy.
    ''' </summary>
    Public Shared Function Copy(source As CustomFunctionDTO) As CustomFunctionDTO
        ' A null source gives Nothing, and no CustomFunctionDTO is created.
        If source Is Nothing Then Return Nothing

        ' The object initializer runs the default constructor first and then sets the four
        ' properties in the order written. Every other property keeps the constructor's value.
        Dim result = New CustomFunctionDTO() With {.ShortDescription = source.ShortDescription, .CustomFunctionType = source.CustomFunctionType, .CustomFunctionArguments = source.CustomFunctionArguments, .ImplementedInterfaces = source.ImplementedInterfaces}

        Return result
    End Function

    ''' <summary>
    ''' The same four properties as the single-argument custom function copy are written into
    ''' target.
    ''' </summary>
    Public Shared Function Copy(source As CustomFunctionDTO, target As CustomFunctionDTO, ParamArray counter() As Integer) As CustomFunctionDTO
        ' If ShouldBreak stops the copy here, target keeps all four of its old property values and
        ' the caller receives Nothing.
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' Only four properties change on target. Every other property of target keeps its previous
        ' value.
        target.ShortDescription = source.ShortDescription
        target.CustomFunctionType = source.CustomFunctionType
        ' CustomFunctionArguments and ImplementedInterfaces are assigned as they are. If they hold
        ' reference types, target and source share those instances after the call.
        target.CustomFunctionArguments = source.CustomFunctionArguments
        target.ImplementedInterfaces = source.ImplementedInterfaces

        Return target
    End Function

    ''' <summary>
    ''' The result keeps the source's ID, protocol reference and creation fields. It reports the
    ''' source's creator and creation date, not the caller's.
    ''' </summary>
    Public Shared Function Copy(source As StudyHeaderDTO) As StudyHeaderDTO
        ' A null source gives Nothing back, and no study header is created.
        If source Is Nothing Then Return Nothing

        Dim result = New StudyHeaderDTO

        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        ' ID is kept from source. Protocol, ProtocolShortDescription and ProtocolVersion are
        ' copied as three separate values, and nothing here checks that the short description
        ' still matches that protocol and version.
        result.ID = source.ID
        result.ShortDescription = source.ShortDescription
        result.Protocol = source.Protocol
        result.ProtocolShortDescription = source.ProtocolShortDescription
        result.ProtocolVersion = source.ProtocolVersion
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.Responsible = source.Responsible
        result.LabelFormat = source.LabelFormat
        result.CreationDate = source.CreationDate
        result.CreatedBy = source.CreatedBy
        result.CreatedByUsername = source.CreatedByUsername
        ' ExecutionStartDate, ExecutionEndDate and TimeZero are copied without any comparison, so
        ' their order and any gap between them are exactly as in source.
        result.ExecutionStartDate = source.ExecutionStartDate
        result.ExecutionEndDate = source.ExecutionEndDate
        result.TimeZero = source.TimeZero
        ' CurrentNumberOfSamples is copied as a stored value. Nothing here recounts it.
        result.CurrentNumberOfSamples = source.CurrentNumberOfSamples
        result.LastComment = source.LastComment
        result.StudyClass = source.StudyClass
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.LogHistory = source.LogHistory
        result.Active = source.Active
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.ObjectType = source.ObjectType
        result.AllowModify = source.AllowModify

        Return result
    End Function

    ''' <summary>
    ''' The field list matches the single-argument study header copy.
    ''' </summary>
    Public Shared Function Copy(source As StudyHeaderDTO, target As StudyHeaderDTO, ParamArray counter() As Integer) As StudyHeaderDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' Every study header property that the single-argument overload sets is overwritten on
        ' target, including ID and the creation fields. Afterwards target reports source's
        ' creator, not its own.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Protocol = source.Protocol
        target.ProtocolShortDescription = source.ProtocolShortDescription
        target.ProtocolVersion = source.ProtocolVersion
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.Responsible = source.Responsible
        target.LabelFormat = source.LabelFormat
        target.CreationDate = source.CreationDate
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.TimeZero = source.TimeZero
        ' CurrentNumberOfSamples is written as source stores it, even when target's own samples
        ' differ. No count is taken from target.
        target.CurrentNumberOfSamples = source.CurrentNumberOfSamples
        target.LastComment = source.LastComment
        target.StudyClass = source.StudyClass
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LogHistory = source.LogHistory
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.ObjectType = source.ObjectType
        target.AllowModify = source.AllowModify

        Return target
    End Function

    ''' <summary>
    ''' This holds the study header fields plus the attached collections and TransactionId.
    ''' </summary>
    Public Shared Function Copy(source As StudyFullDTO) As StudyFullDTO
        ' Nothing is returned for a null source before the full study object is built.
        If source Is Nothing Then Return Nothing

        Dim result = New StudyFullDTO

        ' This first block repeats the study header fields in the same order as the study header
        ' copy, so the two overloads can be compared line by line.
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.ShortDescription = source.ShortDescription
        result.Protocol = source.Protocol
        result.ProtocolShortDescription = source.ProtocolShortDescription
        result.ProtocolVersion = source.ProtocolVersion
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.Responsible = source.Responsible
        result.LabelFormat = source.LabelFormat
        result.CreationDate = source.CreationDate
        result.CreatedBy = source.CreatedBy
        result.CreatedByUsername = source.CreatedByUsername
        result.ExecutionStartDate = source.ExecutionStartDate
        result.ExecutionEndDate = source.ExecutionEndDate
        result.TimeZero = source.TimeZero
        result.CurrentNumberOfSamples = source.CurrentNumberOfSamples
        result.LastComment = source.LastComment
        result.StudyClass = source.StudyClass
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.LogHistory = source.LogHistory
        result.Active = source.Active
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.ObjectType = source.ObjectType
        result.AllowModify = source.AllowModify
        ' From here on, result and source share whatever objects these properties refer to when
        ' those are reference types. Editing one study's Samples list, for example, also changes
        ' the other's.
        result.Attributes = source.Attributes
        result.AccessRights = source.AccessRights
        ' CellSamples, ConditionSets, ConditionSetConditions, InfoCards, InfoFields, Samples and
        ' TimePoints are assigned in one step each, with no nested Copy call.
        result.CellSamples = source.CellSamples
        result.ConditionSets = source.ConditionSets
        result.ConditionSetConditions = source.ConditionSetConditions
        result.InfoCards = source.InfoCards
        result.InfoFields = source.InfoFields
        result.Samples = source.Samples
        result.TimePoints = source.TimePoints
        ' TransactionId is carried over too, so result and source report the same transaction.
        result.TransactionId = source.TransactionId

        Return result
    End Function

    ''' <summary>
    ''' The field list matches the single-argument full study copy, including TransactionId.
    ''' </summary>
    Public Shared Function Copy(source As StudyFullDTO, target As StudyFullDTO, ParamArray counter() As Integer) As StudyFullDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        ' ID is overwritten along with every other header field, so the target object afterwards
        ' identifies as source's study.
        target.ID = source.ID
        target.ShortDescription = source.ShortDescription
        target.Protocol = source.Protocol
        target.ProtocolShortDescription = source.ProtocolShortDescription
        target.ProtocolVersion = source.ProtocolVersion
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.Responsible = source.Responsible
        target.LabelFormat = source.LabelFormat
        target.CreationDate = source.CreationDate
        target.CreatedBy = source.CreatedBy
        target.CreatedByUsername = source.CreatedByUsername
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.TimeZero = source.TimeZero
        target.CurrentNumberOfSamples = source.CurrentNumberOfSamples
        target.LastComment = source.LastComment
        target.StudyClass = source.StudyClass
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LogHistory = source.LogHistory
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.ObjectType = source.ObjectType
        target.AllowModify = source.AllowModify
        ' These assignments set target's collection properties to whatever source holds, with no
        ' nested Copy call and no counter passed down.
        target.Attributes = source.Attributes
        target.AccessRights = source.AccessRights
        target.CellSamples = source.CellSamples
        target.ConditionSets = source.ConditionSets
        target.ConditionSetConditions = source.ConditionSetConditions
        target.InfoCards = source.InfoCards
        target.InfoFields = source.InfoFields
        target.Samples = source.Samples
        target.TimePoints = source.TimePoints
        ' target.TransactionId is replaced as well. If target was loaded under a different
        ' transaction, that value is lost after this line.
        target.TransactionId = source.TransactionId

        Return target
    End Function

    ''' <summary>
    ''' Builds a new protocol cell info profile holding the seven values of source. A Nothing source
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As ProtocolCellInfoProfileDTO) As ProtocolCellInfoProfileDTO
        If source Is Nothing Then Return Nothing

        ' Protocol, Version, ProtocolRow, ProtocolColumn and Sequence are copied together, so the
        ' result has the same row, column and sequence as source.
        Dim result = New ProtocolCellInfoProfileDTO() With {.Protocol = source.Protocol, .Version = source.Version, .InfoProfile = source.InfoProfile, .InfoProfileVersion = source.InfoProfileVersion, .ProtocolRow = source.ProtocolRow, .ProtocolColumn = source.ProtocolColumn, .Sequence = source.Sequence}

        ' The returned object is new, so assigning result.Protocol later does not touch source.
        ' Only objects referred to by the copied properties are shared.
        Return result
    End Function

    ''' <summary>
    ''' The seven properties are the same as in the single-argument protocol cell copy.
    ''' </summary>
    Public Shared Function Copy(source As ProtocolCellInfoProfileDTO, target As ProtocolCellInfoProfileDTO, ParamArray counter() As Integer) As ProtocolCellInfoProfileDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' All seven values are overwritten, so target moves to source's row, column and sequence.
        ' If several targets are filled from one source, they all end up at the same row, column
        ' and sequence.
        target.Protocol = source.Protocol
        target.Version = source.Version
        target.InfoProfile = source.InfoProfile
        target.InfoProfileVersion = source.InfoProfileVersion
        target.ProtocolRow = source.ProtocolRow
        target.ProtocolColumn = source.ProtocolColumn
        target.Sequence = source.Sequence

        Return target
    End Function

    ''' <summary>
    ''' Builds a new file type from the five values of source and keeps its ID. A Nothing source
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As FileTypeDTO) As FileTypeDTO
        If source Is Nothing Then Return Nothing

        ' MaximumFileSize is copied unchanged. No range check is made here.
        Dim result = New FileTypeDTO() With {.ID = source.ID, .Description = source.Description, .MaximumFileSize = source.MaximumFileSize, .FileTypeExtensions = source.FileTypeExtensions, .DocumentTypeFileType = source.DocumentTypeFileType}

        ' FileTypeExtensions and DocumentTypeFileType in the result refer to the same objects as
        ' in source when they are reference types. Adding an extension through either object
        ' therefore shows in both.
        Return result
    End Function

    ''' <summary>
    ''' The five properties are the same as in the single-argument file type copy.
    ''' </summary>
    Public Shared Function Copy(source As FileTypeDTO, target As FileTypeDTO, ParamArray counter() As Integer) As FileTypeDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing


        ' Target takes source's ID too, so after this call the two file type objects carry the
        ' same ID.
        target.ID = source.ID
        target.Description = source.Description
        target.MaximumFileSize = source.MaximumFileSize
        target.FileTypeExtensions = source.FileTypeExtensions
        target.DocumentTypeFileType = source.DocumentTypeFileType

        Return target
    End Function

    ''' <summary>
    ''' WorkflowLifeCycle and WorkflowLifeCycleVersion are copied apart from LifeCycle and
    ''' LifecycleVersion, and all four come from source.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateHeaderDTO) As WorkflowTemplateHeaderDTO
        ' A null source gives Nothing before any object is built.
        If source Is Nothing Then Return Nothing

        Dim result = New WorkflowTemplateHeaderDTO
        ' The identity fields ID and ObjectVersion are kept from source, so the result stands for
        ' the same template version.
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.ShortDescription = source.ShortDescription
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.WorkflowLifeCycle = source.WorkflowLifeCycle
        result.WorkflowLifeCycleVersion = source.WorkflowLifeCycleVersion
        ' InheritAttribute and ModifyReason go over with the rest, so the result keeps the
        ' source's modify reason.
        result.InheritAttribute = source.InheritAttribute
        result.ModifyReason = source.ModifyReason
        result.LogHistory = source.LogHistory
        result.LifeCycleDescription = source.LifeCycleDescription
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusStyle1 = source.StatusStyle1
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        ' Status and StatusDescription are copied separately. They agree in the result only if
        ' they agreed in source.
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.UNIQUE_ID = source.UNIQUE_ID

        Return result
    End Function

    ''' <summary>
    ''' The field list matches the single-argument workflow template header copy.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateHeaderDTO, target As WorkflowTemplateHeaderDTO, ParamArray counter() As Integer) As WorkflowTemplateHeaderDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Every header value on target is overwritten, including ID, ObjectVersion and
        ' ModifyReason. A caller that wants to keep target's own modify reason must save it before
        ' this call.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.WorkflowLifeCycle = source.WorkflowLifeCycle
        target.WorkflowLifeCycleVersion = source.WorkflowLifeCycleVersion
        target.InheritAttribute = source.InheritAttribute
        target.ModifyReason = source.ModifyReason
        target.LogHistory = source.LogHistory
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.UNIQUE_ID = source.UNIQUE_ID

        Return target
    End Function

    ''' <summary>
    ''' This holds the workflow header fields plus Attributes, InfoProfiles, Statuses,
    ''' StatusTransitions, AccessRights, Translations and LocalizableProperties.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateFullDTO) As WorkflowTemplateFullDTO
        ' A null source gives Nothing back, and no full workflow template is created.
        If source Is Nothing Then Return Nothing

        Dim result = New WorkflowTemplateFullDTO
        ' These first assignments repeat the workflow header copy in the same order, which keeps
        ' the two methods comparable line by line.
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ID = source.ID
        result.ObjectVersion = source.ObjectVersion
        result.ShortDescription = source.ShortDescription
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Description = source.Description
        result.DescriptionDocument = source.DescriptionDocument
        result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        result.WorkflowLifeCycle = source.WorkflowLifeCycle
        result.WorkflowLifeCycleVersion = source.WorkflowLifeCycleVersion
        result.InheritAttribute = source.InheritAttribute
        result.ModifyReason = source.ModifyReason
        result.LogHistory = source.LogHistory
        result.LifeCycleDescription = source.LifeCycleDescription
        result.LifecycleVersion = source.LifecycleVersion
        result.StatusStyle1 = source.StatusStyle1
        result.LifeCycle = source.LifeCycle
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.Status = source.Status
        result.StatusDescription = source.StatusDescription
        result.UNIQUE_ID = source.UNIQUE_ID
        ' The remaining seven values are assigned, not rebuilt. For reference-type properties,
        ' result and source point to the same objects, so a status added through one template
        ' appears in the other.
        result.Attributes = source.Attributes
        result.InfoProfiles = source.InfoProfiles
        ' Statuses and StatusTransitions are assigned with no nested Copy call.
        result.Statuses = source.Statuses
        result.StatusTransitions = source.StatusTransitions
        result.AccessRights = source.AccessRights
        result.Translations = source.Translations
        result.LocalizableProperties = source.LocalizableProperties

        Return result
    End Function

    ''' <summary>
    ''' The field list matches the single-argument full workflow template copy.
    ''' </summary>
    Public Shared Function Copy(source As WorkflowTemplateFullDTO, target As WorkflowTemplateFullDTO, ParamArray counter() As Integer) As WorkflowTemplateFullDTO
        counter = HandleCounter(counter)

        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' As in the single-argument overload, the header part comes first and the seven remaining
        ' values follow. Target's old values for all of them are discarded.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Description = source.Description
        target.DescriptionDocument = source.DescriptionDocument
        target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
        target.WorkflowLifeCycle = source.WorkflowLifeCycle
        target.WorkflowLifeCycleVersion = source.WorkflowLifeCycleVersion
        target.InheritAttribute = source.InheritAttribute
        target.ModifyReason = source.ModifyReason
        target.LogHistory = source.LogHistory
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.StatusStyle1 = source.StatusStyle1
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.UNIQUE_ID = source.UNIQUE_ID
        target.Attributes = source.Attributes
        target.InfoProfiles = source.InfoProfiles
        ' Statuses and StatusTransitions are replaced together, so target does not keep its own
        ' statuses alongside source's transitions.
        target.Statuses = source.Statuses
        target.StatusTransitions = source.StatusTransitions
        target.AccessRights = source.AccessRights
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties

        ' Reaching this line means every value was written. The early exits above give Nothing
        ' instead of target.
        Return target
    End Function

End Class
