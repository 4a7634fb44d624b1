' Provides paired Copy overloads for document, input/output identifier, workspace, worksheet and
' barcode-selection DTOs as shared members of the partial DeepCopy class. For each type, the
' one-argument overload builds a new instance from the source and returns Nothing for a Nothing
' source. The overload that takes a target writes the source's properties onto that existing
' object and returns it. Before touching any property, the target overloads pass the counter
' through HandleCounter and stop with Nothing when ShouldBreak returns True. Only
' AssignedDocumentDTO's DocumentType and FileType and the response's Selection go through further
' Copy calls, and only in the one-argument overloads; every other property is assigned as is.
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' Builds a fresh AssignedDocumentDTO from source, so reassigning a property on the result
    ''' later leaves source untouched. A call with a single argument always binds here rather than
    ''' to the target overload, because that overload needs a second argument.
    ''' </summary>
    Public Shared Function Copy(source As AssignedDocumentDTO) As AssignedDocumentDTO
      ' A Nothing source yields Nothing rather than an empty DTO, so callers must check the result
      ' before dereferencing it.
      If source Is Nothing Then Return Nothing
      ' The object initializer runs its assignments in the listed order on the new instance.
      ' DocumentType and FileType call the one-argument Copy overloads that the compiler picks
      ' from those properties' types. Attributes, Data, AccessRights and the rest are assigned as
      ' is, without a Copy call, so any reference-typed value among them is shared with source.
      Return New AssignedDocumentDTO With
   {
          .ID = source.ID,
          .Version = source.Version,
          .EffectiveFrom = source.EffectiveFrom,
          .EffectiveTill = source.EffectiveTill,
          .Name = source.Name,
          .Description = source.Description,
          .CreationDate = source.CreationDate,
          .CreatedBy = source.CreatedBy,
          .CreatedByUsername = source.CreatedByUsername,
          .LastModified = source.LastModified,
          .ToolTip = source.ToolTip,
          .Url = source.Url,
          .LastCheckoutBy = source.LastCheckoutBy,
          .LastCheckoutUrl = source.LastCheckoutUrl,
          .CheckedOut = source.CheckedOut,
          .LastComment = source.LastComment,
          .Comment = source.Comment,
          .DocumentClass = source.DocumentClass,
          .DocumentTypeId = source.DocumentTypeId,
          .DocumentType = Copy(source.DocumentType),
          .FileTypeId = source.FileTypeId,
          .FileType = Copy(source.FileType),
          .TransactionId = source.TransactionId,
          .StatusStyle1 = source.StatusStyle1,
          .LifeCycle = source.LifeCycle,
          .LifecycleVersion = source.LifecycleVersion,
          .LifeCycleDescription = source.LifeCycleDescription,
          .LogHistory = source.LogHistory,
          .ShortDescription = source.ShortDescription,
          .AccessRights = source.AccessRights,
          .DataHash = source.DataHash,
          .Attributes = source.Attributes,
          .AllowModify = source.AllowModify,
          .Active = source.Active,
          .Status = source.Status,
          .StatusDescription = source.StatusDescription,
          .Data = source.Data,
          .Historic = source.Historic
   }
    End Function

    ''' <summary>
    ''' In-place variant: it overwrites the properties of an existing target with those of source
    ''' and hands back that same target, so the result is either target itself or Nothing. The
    ''' counter ParamArray may be omitted, and then it arrives as a zero-length array. For example,
    ''' Copy(a, b) fills b, while Copy(a, b, 3) does the same with counter holding the single
    ''' element 3.
    ''' </summary>
    Public Shared Function Copy(source As AssignedDocumentDTO, target As AssignedDocumentDTO,
      ParamArray counter() As Integer) As AssignedDocumentDTO
      ' HandleCounter receives the caller's counter array, and its return value replaces the local
      ' reference that ShouldBreak then tests. The two calls must therefore stay in this order.
      ' Because the parameter is passed ByVal, this reassignment does not replace a caller's own
      ' array variable.
      counter = HandleCounter(counter)
      ' When ShouldBreak returns True, the method exits before the null check and before any
      ' assignment. Target is left unchanged and Nothing is returned, which the caller cannot tell
      ' apart from a Nothing source or target.
      If ShouldBreak(counter) Then Return Nothing
      ' A Nothing source or target also returns Nothing without writing anything, so null input
      ' never leaves target half-updated.
      If source Is Nothing OrElse target Is Nothing Then Return Nothing
      ' Properties are written one at a time directly onto target. If a setter throws partway
      ' through, the properties already written stay changed and target is left mixing old and new
      ' values.
      target.ID = source.ID
      target.Version = source.Version
      target.EffectiveFrom = source.EffectiveFrom
      target.EffectiveTill = source.EffectiveTill
      target.Name = source.Name
      target.Description = source.Description
      target.CreationDate = source.CreationDate
      target.CreatedBy = source.CreatedBy
      target.CreatedByUsername = source.CreatedByUsername
      target.LastModified = source.LastModified
      target.ToolTip = source.ToolTip
      target.Url = source.Url
      target.LastCheckoutBy = source.LastCheckoutBy
      target.LastCheckoutUrl = source.LastCheckoutUrl
      target.CheckedOut = source.CheckedOut
      target.LastComment = source.LastComment
      target.Comment = source.Comment
      target.DocumentClass = source.DocumentClass
      target.DocumentTypeId = source.DocumentTypeId
      ' Unlike the one-argument overload, DocumentType and FileType are assigned directly here
      ' instead of going through Copy. If those are reference types, target and source end up
      ' pointing at the same nested objects.
      target.DocumentType = source.DocumentType
      target.FileTypeId = source.FileTypeId
      target.FileType = source.FileType
      target.TransactionId = source.TransactionId
      target.StatusStyle1 = source.StatusStyle1
      target.LifeCycle = source.LifeCycle
      target.LifecycleVersion = source.LifecycleVersion
      target.LifeCycleDescription = source.LifeCycleDescription
      target.LogHistory = source.LogHistory
      target.ShortDescription = source.ShortDescription
      target.AccessRights = source.AccessRights
      target.DataHash = source.DataHash
      target.Attributes = source.Attributes
      target.AllowModify = source.AllowModify
      target.Active = source.Active
      target.Status = source.Status
      target.StatusDescription = source.StatusDescription
      target.Data = source.Data
      target.Historic = source.Historic
      ' Returning target lets callers chain the call; Copy(a, b) with both non-Nothing and no
      ' break returns b, now holding a's values.
      Return target
    End Function

    ''' <summary>
    ''' Copies the fifteen InputOutputIdentifierDTO properties into a new instance. None of them is
    ''' routed through another Copy call, so the new object holds the same values as source,
    ''' including the same references for any reference-typed property.
    ''' </summary>
    Public Shared Function Copy(source As InputOutputIdentifierDTO) As InputOutputIdentifierDTO
      If source Is Nothing Then Return Nothing
      Return New InputOutputIdentifierDTO With
   {
          .Sample = source.Sample,
          .InputType = source.InputType,
          .OutputType = source.OutputType,
          .InputSource = source.InputSource,
          .SaveId = source.SaveId,
          .Description = source.Description,
          .ParameterGroup = source.ParameterGroup,
          .ParameterGroupShortDescription = source.ParameterGroupShortDescription,
          .ParameterGroupNode = source.ParameterGroupNode,
          .Parameter = source.Parameter,
          .ParameterShortDescription = source.ParameterShortDescription,
          .ParameterNode = source.ParameterNode,
          .Method = source.Method,
          .MethodShortDescription = source.MethodShortDescription,
          .MethodNode = source.MethodNode
   }
    End Function

    ''' <summary>
    ''' Uses the same guard sequence as the document overload: the counter is replaced by
    ''' HandleCounter's result, the method exits early when ShouldBreak returns True, and then it
    ''' returns Nothing on a missing source or target.
    ''' </summary>
    Public Shared Function Copy(source As InputOutputIdentifierDTO, target As InputOutputIdentifierDTO,
      ParamArray counter() As Integer) As InputOutputIdentifierDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
      If source Is Nothing OrElse target Is Nothing Then Return Nothing
      ' The fifteen assignments mirror the one-argument overload one for one, so a property added
      ' to the DTO needs adding in both places.
      target.Sample = source.Sample
      target.InputType = source.InputType
      target.OutputType = source.OutputType
      target.InputSource = source.InputSource
      target.SaveId = source.SaveId
      target.Description = source.Description
      target.ParameterGroup = source.ParameterGroup
      target.ParameterGroupShortDescription = source.ParameterGroupShortDescription
      target.ParameterGroupNode = source.ParameterGroupNode
      target.Parameter = source.Parameter
      target.ParameterShortDescription = source.ParameterShortDescription
      target.ParameterNode = source.ParameterNode
      target.Method = source.Method
      target.MethodShortDescription = source.MethodShortDescription
      target.MethodNode = source.MethodNode
      ' Target is returned only after every property has been written; the early exits above
      ' return Nothing instead.
      Return target
    End Function

    ''' <summary>
    ''' Builds the WorkspaceHeaderDTO through a local and separate statements rather than an object
    ''' initializer. The outcome is the same: a new instance whose properties come from source.
    ''' </summary>
    Public Shared Function Copy(source As WorkspaceHeaderDTO) As WorkspaceHeaderDTO
      If source Is Nothing Then Return Nothing
      ' A new instance is created only after the Nothing check, so a Nothing source never produces
      ' an empty WorkspaceHeaderDTO.
      Dim result = New WorkspaceHeaderDTO
      result.AllowModify = source.AllowModify
      result.AccessRight = source.AccessRight
      result.ShortDescription = source.ShortDescription
      result.Description = source.Description
      result.StatusStyle1 = source.StatusStyle1
      result.CreatedByUsername = source.CreatedByUsername
      result.CreatedBy = source.CreatedBy
      result.ContentNumber = source.ContentNumber
      result.ID = source.ID
      result.ObjectVersion = source.ObjectVersion
      result.LogHistory = source.LogHistory
      result.LifeCycle = source.LifeCycle
      result.Active = source.Active
      result.AllowModify = source.AllowModify
      result.StatusDescription = source.StatusDescription
      result.LifecycleVersion = source.LifecycleVersion
      result.Status = source.Status
      Return result
    End Function

    ''' <summary>
    ''' In-place counterpart for WorkspaceHeaderDTO. It is guarded by the same counter, ShouldBreak
    ''' and null checks, and it writes the same property list in the same order as the one-argument
    ''' overload.
    ''' </summary>
    Public Shared Function Copy(source As WorkspaceHeaderDTO, target As WorkspaceHeaderDTO,
      ParamArray counter() As Integer) As WorkspaceHeaderDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
      If source Is Nothing OrElse target Is Nothing Then Return Nothing
      target.AllowModify = source.AllowModify
      target.AccessRight = source.AccessRight
      target.ShortDescription = source.ShortDescription
      target.Description = source.Description
      target.StatusStyle1 = source.StatusStyle1
      target.CreatedByUsername = source.CreatedByUsername
      target.CreatedBy = source.CreatedBy
      target.ContentNumber = source.ContentNumber
      target.ID = source.ID
      target.ObjectVersion = source.ObjectVersion
      target.LogHistory = source.LogHistory
      target.LifeCycle = source.LifeCycle
      target.Active = source.Active
      target.AllowModify = source.AllowModify
      target.StatusDescription = source.StatusDescription
      target.LifecycleVersion = source.LifecycleVersion
      target.Status = source.Status
      ' The same target instance comes back, so the caller's reference and the return value are
      ' interchangeable after a successful copy.
      Return target
    End Function


    ''' <summary>
    ''' WorksheetHeaderDTO copy whose property list the WorksheetFullDTO and WorksheetGridRowDTO
    ''' overloads below repeat before adding their own. Those overloads do not call this one, so a
    ''' property added here is not picked up by them unless it is added there too.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetHeaderDTO) As WorksheetHeaderDTO
      If source Is Nothing Then Return Nothing
      ' The values are passed through unchanged with no conversion or checking. Priority, MinRows,
      ' MaxRows, FreeSlots and the Date1 to Date5 properties arrive in the result exactly as
      ' source holds them.
      Dim result = New WorksheetHeaderDTO
      result.AllowModify = source.AllowModify
      result.AccessRight = source.AccessRight
      result.ID = source.ID
      result.CodeMask = source.CodeMask
      result.Description = source.Description
      result.CreationDate = source.CreationDate
      result.TemplateId = source.TemplateId
      result.TemplateShortDescription = source.TemplateShortDescription
      result.TemplateVersion = source.TemplateVersion
      result.StatusStyle1 = source.StatusStyle1
      result.CreatedBy = source.CreatedBy
      result.ExecutionStartDate = source.ExecutionStartDate
      result.ExecutionEndDate = source.ExecutionEndDate
      result.DueDate = source.DueDate
      result.Priority = source.Priority
      result.Date1 = source.Date1
      result.Date2 = source.Date2
      result.Date3 = source.Date3
      result.Date4 = source.Date4
      result.Date5 = source.Date5
      result.Responsible = source.Responsible
      result.CreatedByUsername = source.CreatedByUsername
      result.SampleCounter = source.SampleCounter
      result.MinRows = source.MinRows
      result.MaxRows = source.MaxRows
      result.FreeSlots = source.FreeSlots
      result.Complete = source.Complete
      result.ValidationCF = source.ValidationCF
      result.DescriptionDocument = source.DescriptionDocument
      result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
      result.LastComment = source.LastComment
      result.WorksheetClass = source.WorksheetClass
      result.LogHistory = source.LogHistory
      result.ModifyReason = source.ModifyReason
      result.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
      result.LifeCycleDescription = source.LifeCycleDescription
      result.LifecycleVersion = source.LifecycleVersion
      result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
      result.RunMode = source.RunMode
      result.ObjectType = source.ObjectType
      result.LifeCycle = source.LifeCycle
      result.Active = source.Active
      result.Status = source.Status
      result.StatusDescription = source.StatusDescription
      result.AllowModify = source.AllowModify
      result.UNIQUE_ID = source.UNIQUE_ID
      result.HasDocumentsInInfofield = source.HasDocumentsInInfofield
      result.Comment = source.Comment
      Return result
    End Function

    ''' <summary>
    ''' In-place WorksheetHeaderDTO copy with the standard guards. It writes the same properties, in
    ''' the same order, as the one-argument overload above.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetHeaderDTO, target As WorksheetHeaderDTO,
      ParamArray counter() As Integer) As WorksheetHeaderDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
      If source Is Nothing OrElse target Is Nothing Then Return Nothing
      ' Writing starts only after all three guards pass, so target is either fully updated or not
      ' touched at all, barring an exception thrown by a setter.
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
      target.FreeSlots = source.FreeSlots
      target.Complete = source.Complete
      target.ValidationCF = source.ValidationCF
      target.DescriptionDocument = source.DescriptionDocument
      target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
      target.LastComment = source.LastComment
      target.WorksheetClass = source.WorksheetClass
      target.LogHistory = source.LogHistory
      target.ModifyReason = source.ModifyReason
      target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
      target.LifeCycleDescription = source.LifeCycleDescription
      target.LifecycleVersion = source.LifecycleVersion
      target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
      target.RunMode = source.RunMode
      target.ObjectType = source.ObjectType
      target.LifeCycle = source.LifeCycle
      target.Active = source.Active
      target.Status = source.Status
      target.StatusDescription = source.StatusDescription
      target.AllowModify = source.AllowModify
      target.UNIQUE_ID = source.UNIQUE_ID
      target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
      target.Comment = source.Comment
      Return target
    End Function

    ''' <summary>
    ''' WorksheetFullDTO copy: it writes every property the WorksheetHeaderDTO overload writes, in
    ''' the same order, then TransactionId, Attributes, InfoFields, AccessRights, Samples and
    ''' InfoCards. The header list is written out again here rather than delegated, so the two lists
    ''' are kept in step by hand.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetFullDTO) As WorksheetFullDTO
      If source Is Nothing Then Return Nothing
      Dim result = New WorksheetFullDTO
      result.AllowModify = source.AllowModify
      result.AccessRight = source.AccessRight
      result.ID = source.ID
      result.CodeMask = source.CodeMask
      result.Description = source.Description
      result.CreationDate = source.CreationDate
      result.TemplateId = source.TemplateId
      result.TemplateShortDescription = source.TemplateShortDescription
      result.TemplateVersion = source.TemplateVersion
      result.StatusStyle1 = source.StatusStyle1
      result.CreatedBy = source.CreatedBy
      result.ExecutionStartDate = source.ExecutionStartDate
      result.ExecutionEndDate = source.ExecutionEndDate
      result.DueDate = source.DueDate
      result.Priority = source.Priority
      result.Date1 = source.Date1
      result.Date2 = source.Date2
      result.Date3 = source.Date3
      result.Date4 = source.Date4
      result.Date5 = source.Date5
      result.Responsible = source.Responsible
      result.CreatedByUsername = source.CreatedByUsername
      result.SampleCounter = source.SampleCounter
      result.MinRows = source.MinRows
      result.MaxRows = source.MaxRows
      result.FreeSlots = source.FreeSlots
      result.Complete = source.Complete
      result.ValidationCF = source.ValidationCF
      result.DescriptionDocument = source.DescriptionDocument
      result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
      result.LastComment = source.LastComment
      result.WorksheetClass = source.WorksheetClass
      result.LogHistory = source.LogHistory
      result.ModifyReason = source.ModifyReason
      result.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
      result.LifeCycleDescription = source.LifeCycleDescription
      result.LifecycleVersion = source.LifecycleVersion
      result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
      result.RunMode = source.RunMode
      result.ObjectType = source.ObjectType
      result.LifeCycle = source.LifeCycle
      result.Active = source.Active
      result.Status = source.Status
      result.StatusDescription = source.StatusDescription
      result.AllowModify = source.AllowModify
      result.UNIQUE_ID = source.UNIQUE_ID
      result.HasDocumentsInInfofield = source.HasDocumentsInInfofield
      result.Comment = source.Comment
      ' The six properties beyond the header list are assigned as is rather than through Copy.
      ' Whatever source holds in Samples, InfoCards and the others is handed to the new DTO
      ' unchanged.
      result.TransactionId = source.TransactionId
      result.Attributes = source.Attributes
      result.InfoFields = source.InfoFields
      result.AccessRights = source.AccessRights
      result.Samples = source.Samples
      result.InfoCards = source.InfoCards
      Return result
    End Function

    ''' <summary>
    ''' In-place WorksheetFullDTO copy: the header property list followed by the same six extra
    ''' properties, behind the usual counter, ShouldBreak and null guards.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetFullDTO, target As WorksheetFullDTO,
      ParamArray counter() As Integer) As WorksheetFullDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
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
      target.FreeSlots = source.FreeSlots
      target.Complete = source.Complete
      target.ValidationCF = source.ValidationCF
      target.DescriptionDocument = source.DescriptionDocument
      target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
      target.LastComment = source.LastComment
      target.WorksheetClass = source.WorksheetClass
      target.LogHistory = source.LogHistory
      target.ModifyReason = source.ModifyReason
      target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
      target.LifeCycleDescription = source.LifeCycleDescription
      target.LifecycleVersion = source.LifecycleVersion
      target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
      target.RunMode = source.RunMode
      target.ObjectType = source.ObjectType
      target.LifeCycle = source.LifeCycle
      target.Active = source.Active
      target.Status = source.Status
      target.StatusDescription = source.StatusDescription
      target.AllowModify = source.AllowModify
      target.UNIQUE_ID = source.UNIQUE_ID
      target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
      target.Comment = source.Comment
      ' As in the one-argument overload, these six properties are assigned directly, so target
      ' receives source's values for them without any nested Copy.
      target.TransactionId = source.TransactionId
      target.Attributes = source.Attributes
      target.InfoFields = source.InfoFields
      target.AccessRights = source.AccessRights
      target.Samples = source.Samples
      target.InfoCards = source.InfoCards
      Return target
    End Function

    ''' <summary>
    ''' WorksheetGridRowDTO copy: the WorksheetFullDTO property list followed by ShouldSaveChanges.
    ''' It is written out again here rather than delegated to the Full overload.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetGridRowDTO) As WorksheetGridRowDTO
      If source Is Nothing Then Return Nothing
      Dim result = New WorksheetGridRowDTO
      result.AllowModify = source.AllowModify
      result.AccessRight = source.AccessRight
      result.ID = source.ID
      result.CodeMask = source.CodeMask
      result.Description = source.Description
      result.CreationDate = source.CreationDate
      result.TemplateId = source.TemplateId
      result.TemplateShortDescription = source.TemplateShortDescription
      result.TemplateVersion = source.TemplateVersion
      result.StatusStyle1 = source.StatusStyle1
      result.CreatedBy = source.CreatedBy
      result.ExecutionStartDate = source.ExecutionStartDate
      result.ExecutionEndDate = source.ExecutionEndDate
      result.DueDate = source.DueDate
      result.Priority = source.Priority
      result.Date1 = source.Date1
      result.Date2 = source.Date2
      result.Date3 = source.Date3
      result.Date4 = source.Date4
      result.Date5 = source.Date5
      result.Responsible = source.Responsible
      result.CreatedByUsername = source.CreatedByUsername
      result.SampleCounter = source.SampleCounter
      result.MinRows = source.MinRows
      result.MaxRows = source.MaxRows
      result.FreeSlots = source.FreeSlots
      result.Complete = source.Complete
      result.ValidationCF = source.ValidationCF
      result.DescriptionDocument = source.DescriptionDocument
      result.DescriptionDocumentVersion = source.DescriptionDocumentVersion
      result.LastComment = source.LastComment
      result.WorksheetClass = source.WorksheetClass
      result.LogHistory = source.LogHistory
      result.ModifyReason = source.ModifyReason
      result.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
      result.LifeCycleDescription = source.LifeCycleDescription
      result.LifecycleVersion = source.LifecycleVersion
      result.AllowAnyInfoProfile = source.AllowAnyInfoProfile
      result.RunMode = source.RunMode
      result.ObjectType = source.ObjectType
      result.LifeCycle = source.LifeCycle
      result.Active = source.Active
      result.Status = source.Status
      result.StatusDescription = source.StatusDescription
      result.AllowModify = source.AllowModify
      result.UNIQUE_ID = source.UNIQUE_ID
      result.HasDocumentsInInfofield = source.HasDocumentsInInfofield
      result.Comment = source.Comment
      result.TransactionId = source.TransactionId
      result.Attributes = source.Attributes
      result.InfoFields = source.InfoFields
      result.AccessRights = source.AccessRights
      result.Samples = source.Samples
      result.InfoCards = source.InfoCards
      ' ShouldSaveChanges is the only property this overload copies beyond the WorksheetFullDTO
      ' list.
      result.ShouldSaveChanges = source.ShouldSaveChanges
      Return result
    End Function

    ''' <summary>
    ''' In-place WorksheetGridRowDTO copy. It applies the same guards, then writes the Full list
    ''' plus ShouldSaveChanges onto target.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetGridRowDTO, target As WorksheetGridRowDTO,
      ParamArray counter() As Integer) As WorksheetGridRowDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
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
      target.FreeSlots = source.FreeSlots
      target.Complete = source.Complete
      target.ValidationCF = source.ValidationCF
      target.DescriptionDocument = source.DescriptionDocument
      target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
      target.LastComment = source.LastComment
      target.WorksheetClass = source.WorksheetClass
      target.LogHistory = source.LogHistory
      target.ModifyReason = source.ModifyReason
      target.HasAtLeastOneFixedPosElement = source.HasAtLeastOneFixedPosElement
      target.LifeCycleDescription = source.LifeCycleDescription
      target.LifecycleVersion = source.LifecycleVersion
      target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
      target.RunMode = source.RunMode
      target.ObjectType = source.ObjectType
      target.LifeCycle = source.LifeCycle
      target.Active = source.Active
      target.Status = source.Status
      target.StatusDescription = source.StatusDescription
      target.AllowModify = source.AllowModify
      target.UNIQUE_ID = source.UNIQUE_ID
      target.HasDocumentsInInfofield = source.HasDocumentsInInfofield
      target.Comment = source.Comment
      target.TransactionId = source.TransactionId
      target.Attributes = source.Attributes
      target.InfoFields = source.InfoFields
      target.AccessRights = source.AccessRights
      target.Samples = source.Samples
      target.InfoCards = source.InfoCards
      ' ShouldSaveChanges is written last, after all other properties, and is the only property
      ' beyond the Full list.
      target.ShouldSaveChanges = source.ShouldSaveChanges
      Return target
    End Function

    ''' <summary>
    ''' WorksheetDetailsRowDTO carries three copied properties, WorkSheetID, SampleID and RowNumber,
    ''' which are placed into a new instance through an object initializer.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetDetailsRowDTO) As WorksheetDetailsRowDTO
      If source Is Nothing Then Return Nothing
      Return New WorksheetDetailsRowDTO With
   {
          .WorkSheetID = source.WorkSheetID,
          .SampleID = source.SampleID,
          .RowNumber = source.RowNumber
   }
    End Function

    ''' <summary>
    ''' In-place WorksheetDetailsRowDTO copy. Its three assignments run only after the counter,
    ''' ShouldBreak and null checks let it through.
    ''' </summary>
    Public Shared Function Copy(source As WorksheetDetailsRowDTO, target As WorksheetDetailsRowDTO,
      ParamArray counter() As Integer) As WorksheetDetailsRowDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
      If source Is Nothing OrElse target Is Nothing Then Return Nothing
      target.WorkSheetID = source.WorkSheetID
      target.SampleID = source.SampleID
      target.RowNumber = source.RowNumber
      Return target
    End Function

    ''' <summary>
    ''' Copies the barcode scan response. Selection is the one nested value here passed through
    ''' DeepCopy.Copy, whose overload is chosen by the Selection property's type; TransactionId,
    ''' Message, MessageType and Refresh are assigned as is.
    ''' </summary>
    Public Shared Function Copy(source As BarcodeScanWorksheetSelectionReponseDTO) As BarcodeScanWorksheetSelectionReponseDTO
      If source Is Nothing Then Return Nothing
      Return New BarcodeScanWorksheetSelectionReponseDTO With
   {
          .TransactionId = source.TransactionId,
          .Message = source.Message,
          .MessageType = source.MessageType,
          .Refresh = source.Refresh,
          .Selection = DeepCopy.Copy(source.Selection)
   }
    End Function

    ''' <summary>
    ''' In-place response copy with the standard guards. A ShouldBreak result of True or a Nothing
    ''' argument returns Nothing and leaves target unchanged.
    ''' </summary>
    Public Shared Function Copy(source As BarcodeScanWorksheetSelectionReponseDTO, target As BarcodeScanWorksheetSelectionReponseDTO,
      ParamArray counter() As Integer) As BarcodeScanWorksheetSelectionReponseDTO
      counter = HandleCounter(counter)
      If ShouldBreak(counter) Then Return Nothing
      If source Is Nothing OrElse target Is Nothing Then Return Nothing
      target.TransactionId = source.TransactionId
      target.Message = source.Message
      target.MessageType = source.MessageType
      target.Refresh = source.Refresh
      ' Selection is assigned directly here instead of through Copy, so target receives the same
      ' Selection value that source holds.
      target.Selection = source.Selection
      Return target
    End Function

End Class
