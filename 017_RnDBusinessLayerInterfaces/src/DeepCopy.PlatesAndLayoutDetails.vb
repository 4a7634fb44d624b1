' Provides field-by-field copy overloads for plate, plate grid row, measurement range, component,
' contact image, layout detail, BOM header layout detail and layout header DTOs, as one part of
' the partial DeepCopy class. Each DTO type gets two shared overloads that work as a pair: one
' builds a new instance from a source, and the other writes the source's values into a
' caller-supplied target and returns that same target. The target-taking overloads first pass
' their optional counter array through the class helpers HandleCounter and ShouldBreak, and they
' give back Nothing without touching target when ShouldBreak reports true. Every member is
' assigned directly rather than sent through a nested Copy call, so a member holding a
' reference-type value ends up pointing at the same object in both source and result. These
' overloads keep no fields of their own, and everything they read or write comes from their
' arguments.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a new PlateFullDTO from source, one property at a time. A Nothing source returns
    ''' Nothing instead of raising an error, so callers can pass an optional child object straight
    ''' through without checking it first.
    ''' </summary>
    Public Shared Function Copy(source As PlateFullDTO) As PlateFullDTO
        ' This guard runs before any member is read, so a Nothing source never reaches the
        ' property reads below.
        If source Is Nothing Then
            Return Nothing
        End If

        ' The new object comes from the parameterless constructor. Any PlateFullDTO property
        ' missing from the list below keeps whatever that constructor gives it, not the source's
        ' value.
        Dim target As New PlateFullDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.TemplateId = source.TemplateId
        target.TemplateShortDescription = source.TemplateShortDescription
        target.TemplateVersion = source.TemplateVersion
        target.StatusStyle1 = source.StatusStyle1
        target.PlateHeaderCF = source.PlateHeaderCF
        target.CreatedBy = source.CreatedBy
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Priority = source.Priority
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.Responsible = source.Responsible
        target.CreatedByUsername = source.CreatedByUsername
        target.SampleCounter = source.SampleCounter
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.MaxColumns = source.MaxColumns
        target.FreeSlots = source.FreeSlots
        target.Complete = source.Complete
        target.ValidationCF = source.ValidationCF
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.WellAssignmentLayoutId = source.WellAssignmentLayoutId
        target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
        target.WellDataEntryLayoutId = source.WellDataEntryLayoutId
        target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
        target.WellValidationLayoutId = source.WellValidationLayoutId
        target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
        target.WellAssignmentLayoutShortDesc = source.WellAssignmentLayoutShortDesc
        target.WellDataEntryLayoutShortDesc = source.WellDataEntryLayoutShortDesc
        target.WellValidationLayoutShortDesc = source.WellValidationLayoutShortDesc
        target.LogHistory = source.LogHistory
        target.ModifyReason = source.ModifyReason
        target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.RunMode = source.RunMode
        target.PlateHeadersCustomFunction = source.PlateHeadersCustomFunction
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.TransactionId = source.TransactionId
        ' Attributes, InfoFields, AccessRights, Samples, InfoCards and Wells are assigned, not
        ' rebuilt. If they hold collections, the copy and the source share the same collection
        ' objects, so adding or removing an entry through either one is seen by both.
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.InfoCards = source.InfoCards
        target.Wells = source.Wells
        target.PlateIdAttribute = source.PlateIdAttribute
        target.PlateWorklistTaskId = source.PlateWorklistTaskId
        Return target
    End Function

    ''' <summary>
    ''' Overwrites the properties of an existing target with the source's values and returns that
    ''' same target instance, so the caller's object is changed in place. Because counter is a
    ''' ParamArray, callers may leave it out, and VB then passes an empty array rather than Nothing.
    ''' </summary>
    Public Shared Function Copy(source As PlateFullDTO, target As PlateFullDTO, ParamArray counter() As Integer) As PlateFullDTO
        ' counter is replaced by whatever HandleCounter returns before ShouldBreak looks at it.
        ' The break test therefore sees the adjusted array, not the one the caller passed in.
        counter = HandleCounter(counter)
        ' The break test runs before the null test, so the counter helpers run even when source or
        ' target is Nothing. When it fires, the result is Nothing and target keeps all of its
        ' previous values.
        If ShouldBreak(counter) Then Return Nothing
        ' If either argument is missing, nothing is written and the result is Nothing. A caller
        ' that keeps using its own target reference sees that object unchanged, while a caller
        ' that uses the return value gets Nothing.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' This assignment list mirrors the one in the single-argument PlateFullDTO overload. A
        ' property added to one list and not the other makes the two ways of copying produce
        ' different objects from the same source.
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.TemplateId = source.TemplateId
        target.TemplateShortDescription = source.TemplateShortDescription
        target.TemplateVersion = source.TemplateVersion
        target.StatusStyle1 = source.StatusStyle1
        target.PlateHeaderCF = source.PlateHeaderCF
        target.CreatedBy = source.CreatedBy
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Priority = source.Priority
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.Responsible = source.Responsible
        target.CreatedByUsername = source.CreatedByUsername
        target.SampleCounter = source.SampleCounter
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.MaxColumns = source.MaxColumns
        target.FreeSlots = source.FreeSlots
        target.Complete = source.Complete
        target.ValidationCF = source.ValidationCF
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.WellAssignmentLayoutId = source.WellAssignmentLayoutId
        target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
        target.WellDataEntryLayoutId = source.WellDataEntryLayoutId
        target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
        target.WellValidationLayoutId = source.WellValidationLayoutId
        target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
        target.WellAssignmentLayoutShortDesc = source.WellAssignmentLayoutShortDesc
        target.WellDataEntryLayoutShortDesc = source.WellDataEntryLayoutShortDesc
        target.WellValidationLayoutShortDesc = source.WellValidationLayoutShortDesc
        target.LogHistory = source.LogHistory
        target.ModifyReason = source.ModifyReason
        target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.RunMode = source.RunMode
        target.PlateHeadersCustomFunction = source.PlateHeadersCustomFunction
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.TransactionId = source.TransactionId
        ' Target's previous Attributes, InfoFields, AccessRights, Samples, InfoCards and Wells
        ' values are replaced outright, not merged with the source's entries. After this step,
        ' both objects hold the same values, which for reference types means the same instances.
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.InfoCards = source.InfoCards
        target.Wells = source.Wells
        target.PlateIdAttribute = source.PlateIdAttribute
        target.PlateWorklistTaskId = source.PlateWorklistTaskId
        ' Returning the target passed in, rather than a new object, lets one call serve both as a
        ' statement that fills target and as an expression whose result can be used directly.
        Return target
    End Function

    ''' <summary>
    ''' Copies the same member set as the PlateFullDTO overload plus ShouldSaveChanges. Overloads
    ''' are chosen by the argument's declared type at compile time, so the type of the variable
    ''' passed in, not the runtime object, decides which member list is copied.
    ''' </summary>
    Public Shared Function Copy(source As PlateGridRowDTO) As PlateGridRowDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' As with the plate overload, only the properties assigned below come from source, and
        ' every other member keeps its constructor value.
        Dim target As New PlateGridRowDTO
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.TemplateId = source.TemplateId
        target.TemplateShortDescription = source.TemplateShortDescription
        target.TemplateVersion = source.TemplateVersion
        target.StatusStyle1 = source.StatusStyle1
        target.PlateHeaderCF = source.PlateHeaderCF
        target.CreatedBy = source.CreatedBy
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Priority = source.Priority
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.Responsible = source.Responsible
        target.CreatedByUsername = source.CreatedByUsername
        target.SampleCounter = source.SampleCounter
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.MaxColumns = source.MaxColumns
        target.FreeSlots = source.FreeSlots
        target.Complete = source.Complete
        target.ValidationCF = source.ValidationCF
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.WellAssignmentLayoutId = source.WellAssignmentLayoutId
        target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
        target.WellDataEntryLayoutId = source.WellDataEntryLayoutId
        target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
        target.WellValidationLayoutId = source.WellValidationLayoutId
        target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
        target.WellAssignmentLayoutShortDesc = source.WellAssignmentLayoutShortDesc
        target.WellDataEntryLayoutShortDesc = source.WellDataEntryLayoutShortDesc
        target.WellValidationLayoutShortDesc = source.WellValidationLayoutShortDesc
        target.LogHistory = source.LogHistory
        target.ModifyReason = source.ModifyReason
        target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.RunMode = source.RunMode
        target.PlateHeadersCustomFunction = source.PlateHeadersCustomFunction
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.TransactionId = source.TransactionId
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.InfoCards = source.InfoCards
        target.Wells = source.Wells
        target.PlateIdAttribute = source.PlateIdAttribute
        target.PlateWorklistTaskId = source.PlateWorklistTaskId
        ' ShouldSaveChanges is the one member copied here that the PlateFullDTO overloads do not
        ' copy. Without this line, every new grid row would carry the constructor's value for it,
        ' whatever the source held.
        target.ShouldSaveChanges = source.ShouldSaveChanges
        Return target
    End Function

    ''' <summary>
    ''' Works the same way as the in-place PlateFullDTO overload: normalize the counter, return
    ''' Nothing on a break or a missing argument, otherwise overwrite target and return it.
    ''' </summary>
    Public Shared Function Copy(source As PlateGridRowDTO, target As PlateGridRowDTO, ParamArray counter() As Integer) As PlateGridRowDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' As in the other in-place overloads, a missing source or target yields Nothing, and the
        ' rows below are never reached.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ID = source.ID
        target.CodeMask = source.CodeMask
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.TemplateId = source.TemplateId
        target.TemplateShortDescription = source.TemplateShortDescription
        target.TemplateVersion = source.TemplateVersion
        target.StatusStyle1 = source.StatusStyle1
        target.PlateHeaderCF = source.PlateHeaderCF
        target.CreatedBy = source.CreatedBy
        target.ExecutionStartDate = source.ExecutionStartDate
        target.ExecutionEndDate = source.ExecutionEndDate
        target.DueDate = source.DueDate
        target.Priority = source.Priority
        target.Date1 = source.Date1
        target.Date2 = source.Date2
        target.Date3 = source.Date3
        target.Date4 = source.Date4
        target.Date5 = source.Date5
        target.Responsible = source.Responsible
        target.CreatedByUsername = source.CreatedByUsername
        target.SampleCounter = source.SampleCounter
        target.MinRows = source.MinRows
        target.MaxRows = source.MaxRows
        target.MaxColumns = source.MaxColumns
        target.FreeSlots = source.FreeSlots
        target.Complete = source.Complete
        target.ValidationCF = source.ValidationCF
        target.LastComment = source.LastComment
        target.Comment = source.Comment
        target.WellAssignmentLayoutId = source.WellAssignmentLayoutId
        target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
        target.WellDataEntryLayoutId = source.WellDataEntryLayoutId
        target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
        target.WellValidationLayoutId = source.WellValidationLayoutId
        target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
        target.WellAssignmentLayoutShortDesc = source.WellAssignmentLayoutShortDesc
        target.WellDataEntryLayoutShortDesc = source.WellDataEntryLayoutShortDesc
        target.WellValidationLayoutShortDesc = source.WellValidationLayoutShortDesc
        target.LogHistory = source.LogHistory
        target.ModifyReason = source.ModifyReason
        target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
        target.LifeCycleDescription = source.LifeCycleDescription
        target.LifecycleVersion = source.LifecycleVersion
        target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
        target.RunMode = source.RunMode
        target.PlateHeadersCustomFunction = source.PlateHeadersCustomFunction
        target.ObjectType = source.ObjectType
        target.LifeCycle = source.LifeCycle
        target.Active = source.Active
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
        target.TransactionId = source.TransactionId
        target.Attributes = source.Attributes
        target.InfoFields = source.InfoFields
        target.AccessRights = source.AccessRights
        target.Samples = source.Samples
        target.InfoCards = source.InfoCards
        target.Wells = source.Wells
        target.PlateIdAttribute = source.PlateIdAttribute
        target.PlateWorklistTaskId = source.PlateWorklistTaskId
        ' Keeping ShouldSaveChanges in this list makes an in-place copy match a new-instance copy.
        ' Without it, target would keep its old value for this member while every other property
        ' changed.
        target.ShouldSaveChanges = source.ShouldSaveChanges
        Return target
    End Function

    ''' <summary>
    ''' Creates a measurement range record from source, carrying over its identity, parent ID and
    ''' version, the four limit members and Unit. A Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As MeasurementRangesDTO) As MeasurementRangesDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' A fresh instance is created, so later writes to the returned object do not reach
        ' source's own members. Reference-type member values are still shared, as everywhere in
        ' these overloads.
        Dim target As New MeasurementRangesDTO
        target.ID = source.ID
        target.ComponentName = source.ComponentName
        target.ParentId = source.ParentId
        target.ParentVersion = source.ParentVersion
        ' LDtct, LDtrm, HDtrm and HDtct are copied one by one, and nothing here compares them.
        ' Whatever ordering or consistency the source's limits have is reproduced exactly in the
        ' copy.
        target.LDtct = source.LDtct
        target.LDtrm = source.LDtrm
        target.HDtrm = source.HDtrm
        target.HDtct = source.HDtct
        target.Unit = source.Unit
        Return target
    End Function

    ''' <summary>
    ''' In-place range copy with the same counter, break and null rules as the other target-taking
    ''' overloads. The returned object is the caller's target, not a new one.
    ''' </summary>
    Public Shared Function Copy(source As MeasurementRangesDTO, target As MeasurementRangesDTO, ParamArray counter() As Integer) As MeasurementRangesDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        ' On a break or a missing argument, target's existing limits and Unit stay as they were,
        ' because the return happens before any assignment.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.ComponentName = source.ComponentName
        target.ParentId = source.ParentId
        target.ParentVersion = source.ParentVersion
        target.LDtct = source.LDtct
        target.LDtrm = source.LDtrm
        target.HDtrm = source.HDtrm
        target.HDtct = source.HDtct
        target.Unit = source.Unit
        Return target
    End Function

    ''' <summary>
    ''' ComponentDTO contributes only ID and ComponentName here, so the new instance is filled with
    ''' exactly those two members from source and everything else stays at constructor defaults.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDTO) As ComponentDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' A fresh object is built even though only two members are set, so the caller can change
        ' the copy without altering the source's own ID and ComponentName.
        Dim target As New ComponentDTO
        target.ID = source.ID
        target.ComponentName = source.ComponentName
        Return target
    End Function

    ''' <summary>
    ''' In-place component copy: after the counter and null checks, target's ID and ComponentName
    ''' are overwritten, and target is returned so the call can be chained.
    ''' </summary>
    Public Shared Function Copy(source As ComponentDTO, target As ComponentDTO, ParamArray counter() As Integer) As ComponentDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.ComponentName = source.ComponentName
        Return target
    End Function

    ''' <summary>
    ''' Builds a new ContactImageDTO carrying ID, Description, CreationDate, CreatedBy, ToolTip and
    ''' Data from source, or returns Nothing for a Nothing source.
    ''' </summary>
    Public Shared Function Copy(source As ContactImageDTO) As ContactImageDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target As New ContactImageDTO
        target.ID = source.ID
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.CreatedBy = source.CreatedBy
        target.ToolTip = source.ToolTip
        ' Data is assigned as it stands, not cloned. If it holds an array or another reference
        ' type, the copy and the source share one object, and a write into it through either one
        ' is visible through both.
        target.Data = source.Data
        Return target
    End Function

    ''' <summary>
    ''' In-place image copy following the shared pattern: counter handling first, then the null
    ''' guard, then member writes onto the caller's target.
    ''' </summary>
    Public Shared Function Copy(source As ContactImageDTO, target As ContactImageDTO, ParamArray counter() As Integer) As ContactImageDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.Description = source.Description
        target.CreationDate = source.CreationDate
        target.CreatedBy = source.CreatedBy
        target.ToolTip = source.ToolTip
        ' Data on target is replaced by the source's value, not merged with it. Target's earlier
        ' Data is simply no longer referenced from target.
        target.Data = source.Data
        Return target
    End Function

    ''' <summary>
    ''' Builds a new LayoutDetailDTO, copying the layout keys, sequence and aggregate, every column
    ''' setting, the display settings and the localization members.
    ''' </summary>
    Public Shared Function Copy(source As LayoutDetailDTO) As LayoutDetailDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' Only the members assigned below come from source, and any other LayoutDetailDTO member
        ' keeps its constructor value.
        Dim target As New LayoutDetailDTO
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.LayoutType = source.LayoutType
        target.ShortDescription = source.ShortDescription
        target.Sequence = source.Sequence
        target.Aggregate = source.Aggregate
        target.ColumnID = source.ColumnID
        target.ColumnType = source.ColumnType
        target.ColumnIDDescription = source.ColumnIDDescription
        target.ColumnTypeDescription = source.ColumnTypeDescription
        target.ColumnLength = source.ColumnLength
        target.ColumnOrder = source.ColumnOrder
        target.ColumnAscending = source.ColumnAscending
        target.ColumnAlignmentHeader = source.ColumnAlignmentHeader
        target.ColumnAlignment = source.ColumnAlignment
        target.ColumnHidden = source.ColumnHidden
        target.ColumnProtected = source.ColumnProtected
        target.ColumnFrozen = source.ColumnFrozen
        target.ColumnResizable = source.ColumnResizable
        target.ColumnFilterable = source.ColumnFilterable
        target.DisplayFormat = source.DisplayFormat
        target.DisplayStyle = source.DisplayStyle
        target.DisplayTitle = source.DisplayTitle
        target.DisplayType = source.DisplayType
        target.DisplayWidth = source.DisplayWidth
        ' DynamicAttributeIds, Translations and LocalizableProperties are assigned directly. If
        ' they are collections, editing translations on the copy also edits them on the source.
        target.DynamicAttributeIds = source.DynamicAttributeIds
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        Return target
    End Function

    ''' <summary>
    ''' In-place layout detail copy using the same counter, break and null handling as the other
    ''' target-taking overloads. target is returned unchanged in identity.
    ''' </summary>
    Public Shared Function Copy(source As LayoutDetailDTO, target As LayoutDetailDTO, ParamArray counter() As Integer) As LayoutDetailDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Writes run in the same order as in the new-instance overload. Keeping the two lists
        ' aligned ensures both overloads produce equal member values from the same source.
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.LayoutType = source.LayoutType
        target.ShortDescription = source.ShortDescription
        target.Sequence = source.Sequence
        target.Aggregate = source.Aggregate
        target.ColumnID = source.ColumnID
        target.ColumnType = source.ColumnType
        target.ColumnIDDescription = source.ColumnIDDescription
        target.ColumnTypeDescription = source.ColumnTypeDescription
        target.ColumnLength = source.ColumnLength
        target.ColumnOrder = source.ColumnOrder
        target.ColumnAscending = source.ColumnAscending
        target.ColumnAlignmentHeader = source.ColumnAlignmentHeader
        target.ColumnAlignment = source.ColumnAlignment
        target.ColumnHidden = source.ColumnHidden
        target.ColumnProtected = source.ColumnProtected
        target.ColumnFrozen = source.ColumnFrozen
        target.ColumnResizable = source.ColumnResizable
        target.ColumnFilterable = source.ColumnFilterable
        target.DisplayFormat = source.DisplayFormat
        target.DisplayStyle = source.DisplayStyle
        target.DisplayTitle = source.DisplayTitle
        target.DisplayType = source.DisplayType
        target.DisplayWidth = source.DisplayWidth
        target.DynamicAttributeIds = source.DynamicAttributeIds
        ' Target's Translations reference is replaced, not merged, so any entries target held
        ' before are no longer reachable through it after this line.
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        Return target
    End Function

    ''' <summary>
    ''' Same member list as the LayoutDetailDTO overload plus POS_X and POS_Y. A
    ''' BomHeaderLayoutDetailDTO passed through a variable declared with another type would bind to
    ''' that type's overload instead.
    ''' </summary>
    Public Shared Function Copy(source As BomHeaderLayoutDetailDTO) As BomHeaderLayoutDetailDTO
        If source Is Nothing Then
            Return Nothing
        End If

        ' A new instance is created and filled in place of reusing source, so later changes to the
        ' copy's own value members leave source alone.
        Dim target As New BomHeaderLayoutDetailDTO
        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.LayoutType = source.LayoutType
        target.ShortDescription = source.ShortDescription
        target.Sequence = source.Sequence
        target.Aggregate = source.Aggregate
        target.ColumnID = source.ColumnID
        target.ColumnType = source.ColumnType
        target.ColumnIDDescription = source.ColumnIDDescription
        target.ColumnTypeDescription = source.ColumnTypeDescription
        target.ColumnLength = source.ColumnLength
        target.ColumnOrder = source.ColumnOrder
        target.ColumnAscending = source.ColumnAscending
        target.ColumnAlignmentHeader = source.ColumnAlignmentHeader
        target.ColumnAlignment = source.ColumnAlignment
        target.ColumnHidden = source.ColumnHidden
        target.ColumnProtected = source.ColumnProtected
        target.ColumnFrozen = source.ColumnFrozen
        target.ColumnResizable = source.ColumnResizable
        target.ColumnFilterable = source.ColumnFilterable
        target.DisplayFormat = source.DisplayFormat
        target.DisplayStyle = source.DisplayStyle
        target.DisplayTitle = source.DisplayTitle
        target.DisplayType = source.DisplayType
        target.DisplayWidth = source.DisplayWidth
        target.DynamicAttributeIds = source.DynamicAttributeIds
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' POS_X and POS_Y are the only members that set this overload apart from the
        ' LayoutDetailDTO one. Dropping them would leave every copied BOM header detail at
        ' constructor positions.
        target.POS_X = source.POS_X
        target.POS_Y = source.POS_Y
        Return target
    End Function

    ''' <summary>
    ''' In-place BOM header detail copy following the shared counter and null rules, with the
    ''' returned object being the caller's own target.
    ''' </summary>
    Public Shared Function Copy(source As BomHeaderLayoutDetailDTO, target As BomHeaderLayoutDetailDTO, ParamArray counter() As Integer) As BomHeaderLayoutDetailDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.Layout = source.Layout
        target.LayoutVersion = source.LayoutVersion
        target.LayoutType = source.LayoutType
        target.ShortDescription = source.ShortDescription
        target.Sequence = source.Sequence
        target.Aggregate = source.Aggregate
        target.ColumnID = source.ColumnID
        target.ColumnType = source.ColumnType
        target.ColumnIDDescription = source.ColumnIDDescription
        target.ColumnTypeDescription = source.ColumnTypeDescription
        target.ColumnLength = source.ColumnLength
        target.ColumnOrder = source.ColumnOrder
        target.ColumnAscending = source.ColumnAscending
        target.ColumnAlignmentHeader = source.ColumnAlignmentHeader
        target.ColumnAlignment = source.ColumnAlignment
        target.ColumnHidden = source.ColumnHidden
        target.ColumnProtected = source.ColumnProtected
        target.ColumnFrozen = source.ColumnFrozen
        target.ColumnResizable = source.ColumnResizable
        target.ColumnFilterable = source.ColumnFilterable
        target.DisplayFormat = source.DisplayFormat
        target.DisplayStyle = source.DisplayStyle
        target.DisplayTitle = source.DisplayTitle
        target.DisplayType = source.DisplayType
        target.DisplayWidth = source.DisplayWidth
        target.DynamicAttributeIds = source.DynamicAttributeIds
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        ' Both position members are overwritten with the source's values, so after a successful
        ' call target sits at exactly the source's POS_X and POS_Y.
        target.POS_X = source.POS_X
        target.POS_Y = source.POS_Y
        Return target
    End Function

    ''' <summary>
    ''' Builds a new LayoutHeaderDTO from source, carrying over identity, version, lifecycle and
    ''' status details, effective dates, LogHistory and UNIQUE_ID. A Nothing source gives Nothing.
    ''' </summary>
    Public Shared Function Copy(source As LayoutHeaderDTO) As LayoutHeaderDTO
        If source Is Nothing Then
            Return Nothing
        End If

        Dim target As New LayoutHeaderDTO
        ' ID and ObjectVersion are both copied, so the new header refers to the same versioned
        ' layout as the source. Callers that want a new identity have to change these afterwards.
        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.LayoutType = source.LayoutType
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        ' EffectiveFrom and EffectiveTill are copied as they stand, with no check of their order,
        ' so the copy keeps exactly the source's validity window.
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        Return target
    End Function

    ''' <summary>
    ''' In-place layout header copy: counter handling, then the break and null guards, then all
    ''' header members written onto target.
    ''' </summary>
    Public Shared Function Copy(source As LayoutHeaderDTO, target As LayoutHeaderDTO, ParamArray counter() As Integer) As LayoutHeaderDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        target.ID = source.ID
        target.ObjectVersion = source.ObjectVersion
        target.ShortDescription = source.ShortDescription
        target.LayoutType = source.LayoutType
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.Status = source.Status
        target.StatusDescription = source.StatusDescription
        target.StatusStyle1 = source.StatusStyle1
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.LogHistory = source.LogHistory
        target.UNIQUE_ID = source.UNIQUE_ID
        ' Like every in-place overload here, it hands back the same target it was given, now
        ' holding the source's header values, so the call can be used in an expression.
        Return target
    End Function

End Class
