' Copies method definitions in two shapes, a header and a full form, each by building a new
' instance or by overwriting a supplied target. Both full-form overloads repeat the header's
' property assignments in the same order and then assign further members such as AccessRights and
' Competences. A new shared property therefore has to be added in all four methods to be carried
' over. Most members are assigned as is, and AssignedDocument is the only one routed through
' another Copy overload. The target overloads pass counter through HandleCounter and ShouldBreak
' first and return the target they were given.
Partial Public Class DeepCopy 
    ''' <summary>
    ''' Builds a fresh header object; a Nothing source gives Nothing rather than an empty header.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.MethodDefinitionHeaderDTO) As Model.MethodDefinitionHeaderDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.MethodDefinitionHeaderDTO
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ObjectId = source.ObjectId
        result.ObjectVersion = source.ObjectVersion
        result.Description = source.Description
        result.Sequence = source.Sequence
        result.LogHistory = source.LogHistory
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.StatusStyle1 = source.StatusStyle1
        result.AutoCreateCells = source.AutoCreateCells
        result.ResultEditable = source.ResultEditable
        result.Executor = source.Executor
        result.Format = source.Format
        result.IsCurrent = source.IsCurrent
        ' EffectiveFrom and EffectiveTill are copied independently, and nothing here checks that
        ' the range is ordered.
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Unit = source.Unit
        result.IsTemplate = source.IsTemplate
        result.SampleLifyCycleId = source.SampleLifyCycleId
        result.ConfirmComplete = source.ConfirmComplete
        result.AutoRecalculate = source.AutoRecalculate
        result.ShortDescription = source.ShortDescription
        result.InheritAttribute = source.InheritAttribute
        result.LastComment = source.LastComment
        result.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        result.StatusDescription = source.StatusDescription
        ' Status and StatusDescription are copied separately, so the description is whatever
        ' source carried and is not derived from Status.
        result.Status = source.Status
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.UNIQUE_ID = source.UNIQUE_ID
        Return result
    End Function

	''' <summary>
	''' Overwrites the supplied header in place; if counter is omitted, the ParamArray delivers an
	''' empty array to HandleCounter.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.MethodDefinitionHeaderDTO, ByVal target As Model.MethodDefinitionHeaderDTO, ParamArray counter() As Integer) As Model.MethodDefinitionHeaderDTO
		counter = HandleCounter(counter)
		' A ShouldBreak stop returns Nothing before target is touched.
		If ShouldBreak(counter) Then Return Nothing

        ' If either argument is Nothing the call returns Nothing and target keeps its earlier
        ' values.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ObjectId = source.ObjectId
        target.ObjectVersion = source.ObjectVersion
        target.Description = source.Description
        target.Sequence = source.Sequence
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.AutoCreateCells = source.AutoCreateCells
        target.ResultEditable = source.ResultEditable
        target.Executor = source.Executor
        target.Format = source.Format
        target.IsCurrent = source.IsCurrent
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Unit = source.Unit
        target.IsTemplate = source.IsTemplate
        target.SampleLifyCycleId = source.SampleLifyCycleId
        target.ConfirmComplete = source.ConfirmComplete
        target.AutoRecalculate = source.AutoRecalculate
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.LastComment = source.LastComment
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        ' Returns the very object passed as target, not a new one.
        Return target
    End Function

    ''' <summary>
    ''' Builds a new full method definition by copying the header-level properties in the same order
    ''' as above, then the related members.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.MethodDefinitionFullDTO) As Model.MethodDefinitionFullDTO
        If source Is Nothing Then Return Nothing
        Dim result As New Model.MethodDefinitionFullDTO
        result.AllowModify = source.AllowModify
        result.AccessRight = source.AccessRight
        result.ObjectId = source.ObjectId
        result.ObjectVersion = source.ObjectVersion
        result.Description = source.Description
        result.Sequence = source.Sequence
        result.LogHistory = source.LogHistory
        result.LifeCycle = source.LifeCycle
        result.LifecycleVersion = source.LifecycleVersion
        result.LifeCycleDescription = source.LifeCycleDescription
        result.StatusStyle1 = source.StatusStyle1
        result.AutoCreateCells = source.AutoCreateCells
        result.ResultEditable = source.ResultEditable
        result.Executor = source.Executor
        result.Format = source.Format
        result.IsCurrent = source.IsCurrent
        result.EffectiveFrom = source.EffectiveFrom
        result.EffectiveTill = source.EffectiveTill
        result.Unit = source.Unit
        result.IsTemplate = source.IsTemplate
        result.SampleLifyCycleId = source.SampleLifyCycleId
        result.ConfirmComplete = source.ConfirmComplete
        result.AutoRecalculate = source.AutoRecalculate
        result.ShortDescription = source.ShortDescription
        result.InheritAttribute = source.InheritAttribute
        result.LastComment = source.LastComment
        result.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        result.StatusDescription = source.StatusDescription
        result.Status = source.Status
        ' Active is copied as is, and no state transition or validation happens during the copy.
        result.Active = source.Active
        result.AllowModify = source.AllowModify
        result.UNIQUE_ID = source.UNIQUE_ID
        ' AccessRights and the members after it, up to MeasurementRanges, are assigned directly,
        ' so the result holds the same values as source. Where these are reference types, a change
        ' made through one object is visible through the other.
        result.AccessRights = source.AccessRights
        result.Attributes = source.Attributes
        result.MethodCells = source.MethodCells
        result.EquipmentTypes = source.EquipmentTypes
        result.Translations = source.Translations
        result.LocalizableProperties = source.LocalizableProperties
        result.MeasurementRanges = source.MeasurementRanges
        ' AssignedDocument is the only member here passed to another Copy overload, which is
        ' chosen at compile time from its declared type.
        result.AssignedDocument = Copy(source.AssignedDocument)
        result.Competences = source.Competences
        Return result
    End Function

	''' <summary>
	''' Fills an existing full method definition; apart from the counter gate and the null checks,
	''' it makes the same assignments as the single-argument overload, in the same order.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.MethodDefinitionFullDTO, ByVal target As Model.MethodDefinitionFullDTO, ParamArray counter() As Integer) As Model.MethodDefinitionFullDTO
		counter = HandleCounter(counter)
		' Returns Nothing before any write when ShouldBreak stops the copy.
		If ShouldBreak(counter) Then Return Nothing

        ' A Nothing value for either argument returns Nothing and leaves target as it was.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.AllowModify = source.AllowModify
        target.AccessRight = source.AccessRight
        target.ObjectId = source.ObjectId
        target.ObjectVersion = source.ObjectVersion
        target.Description = source.Description
        target.Sequence = source.Sequence
        target.LogHistory = source.LogHistory
        target.LifeCycle = source.LifeCycle
        target.LifecycleVersion = source.LifecycleVersion
        target.LifeCycleDescription = source.LifeCycleDescription
        target.StatusStyle1 = source.StatusStyle1
        target.AutoCreateCells = source.AutoCreateCells
        target.ResultEditable = source.ResultEditable
        target.Executor = source.Executor
        target.Format = source.Format
        target.IsCurrent = source.IsCurrent
        target.EffectiveFrom = source.EffectiveFrom
        target.EffectiveTill = source.EffectiveTill
        target.Unit = source.Unit
        target.IsTemplate = source.IsTemplate
        target.SampleLifyCycleId = source.SampleLifyCycleId
        target.ConfirmComplete = source.ConfirmComplete
        target.AutoRecalculate = source.AutoRecalculate
        target.ShortDescription = source.ShortDescription
        target.InheritAttribute = source.InheritAttribute
        target.LastComment = source.LastComment
        target.IsCreatedAfterFixRendering = source.IsCreatedAfterFixRendering
        target.StatusDescription = source.StatusDescription
        target.Status = source.Status
        target.Active = source.Active
        target.AllowModify = source.AllowModify
        target.UNIQUE_ID = source.UNIQUE_ID
        ' These members are assigned directly, so target and source hold the same values for them
        ' afterwards. The nested Copy call for AssignedDocument below is made without counter, so
        ' HandleCounter and ShouldBreak do not see that step.
        target.AccessRights = source.AccessRights
        target.Attributes = source.Attributes
        target.MethodCells = source.MethodCells
        target.EquipmentTypes = source.EquipmentTypes
        target.Translations = source.Translations
        target.LocalizableProperties = source.LocalizableProperties
        target.MeasurementRanges = source.MeasurementRanges
        ' As in the single-argument overload, AssignedDocument goes through Copy, so target gets
        ' its own copy rather than the value source holds.
        target.AssignedDocument = Copy(source.AssignedDocument)
        target.Competences = source.Competences
        ' Returns the caller's own target instance, not a new object.
        Return target
    End Function

End Class
