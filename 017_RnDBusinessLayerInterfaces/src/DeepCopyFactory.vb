' Clones data-transfer objects for plate types, request templates and method cells by copying
' their properties one at a time. Each type has up to two Copy overloads. The one-argument form
' builds a fresh instance from the source. The form that takes an existing target overwrites that
' target in place and returns the same object. The in-place form first passes its optional counter
' through HandleCounter and ShouldBreak, both members of the partial DeepCopy class, and returns
' Nothing without writing anything when ShouldBreak reports true. Most properties are assigned
' directly; only three properties of MethodCellHeaderDTO are routed through further Copy
' overloads.
Imports System.Linq
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

  ''' <summary>
  ''' Overwrites target with source's header values and returns that same target instance, not a new
  ''' one. Callers may omit counter: VB then passes an empty Integer array, so Copy(a, b) hands {}
  ''' to HandleCounter, while Copy(a, b, 3) hands it {3}. Properties not assigned below keep
  ''' whatever target already held.
  ''' </summary>
  Public Shared Function Copy(source As PlateTypeHeaderDTO, target As PlateTypeHeaderDTO, ParamArray counter as Integer()) As PlateTypeHeaderDTO
  ' The ParamArray is replaced with HandleCounter's result before ShouldBreak inspects it. The
  ' updated array goes nowhere else, because this overload makes no nested copy.
  counter = HandleCounter(counter)
  ' The break check comes before the null checks and before any assignment. A break therefore
  ' returns Nothing and leaves target exactly as it was. By the return value alone, a caller
  ' cannot tell this outcome apart from a Nothing source or target.
  If (ShouldBreak(counter)) Then Return Nothing 
  ' If either argument is Nothing, the method also returns Nothing and writes no properties,
  ' instead of failing on the first assignment.
  If source Is Nothing OrElse target Is Nothing Then Return Nothing
    ' Each value is read from source and written to target without conversion or validation.
    ' Target is never read, so its previous values have no influence on the copy.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    ' ID and ObjectVersion are copied along with the rest, so target ends up carrying the same
    ' identity and version values as source.
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.ShortDescription = source.ShortDescription
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Description = source.Description
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.MinRows = source.MinRows
    target.MaxRows = source.MaxRows
    target.MaxColumns = source.MaxColumns
    target.PlateCodeMask = source.PlateCodeMask
    target.PlateCodeMaskVersion = source.PlateCodeMaskVersion
    target.PlateLifeCycle = source.PlateLifeCycle
    target.PlateLifeCycleVersion = source.PlateLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.ModifyReason = source.ModifyReason
    target.PlateTypeClass = source.PlateTypeClass
    target.LogHistory = source.LogHistory
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.RunMode = source.RunMode
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.WellAssignmentLayout = source.WellAssignmentLayout
    target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
    target.WellDataEntryLayout = source.WellDataEntryLayout
    target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
    target.WellValidationLayout = source.WellValidationLayout
    target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
    target.PlateHeaderCF = source.PlateHeaderCF
    target.FillingPatternCF = source.FillingPatternCF
    target.ResultValidationCF = source.ResultValidationCF
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.UNIQUE_ID = source.UNIQUE_ID
  ' Returning target rather than a new object lets a caller test the result against Nothing to
  ' learn whether the copy ran.
  Return target
End Function

''' <summary>
''' Builds a new PlateTypeFullDTO. It uses the same scalar assignments as the header copier, plus
''' six more properties from Attributes to InfoProfiles. This form takes no counter, so it never
''' stops early; it returns Nothing only when source is Nothing.
''' </summary>
Public Shared Function Copy(source As PlateTypeFullDTO) As PlateTypeFullDTO 
      ' A Nothing source returns before the constructor runs, so no empty object is created.
      If source Is Nothing Then Return Nothing
    ' Because the target is freshly constructed, any property not assigned below holds whatever
    ' the parameterless constructor set, not a value from source.
    Dim target As New PlateTypeFullDTO()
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
    target.MinRows = source.MinRows
    target.MaxRows = source.MaxRows
    target.MaxColumns = source.MaxColumns
    target.PlateCodeMask = source.PlateCodeMask
    target.PlateCodeMaskVersion = source.PlateCodeMaskVersion
    target.PlateLifeCycle = source.PlateLifeCycle
    target.PlateLifeCycleVersion = source.PlateLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.ModifyReason = source.ModifyReason
    target.PlateTypeClass = source.PlateTypeClass
    target.LogHistory = source.LogHistory
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.RunMode = source.RunMode
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.WellAssignmentLayout = source.WellAssignmentLayout
    target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
    target.WellDataEntryLayout = source.WellDataEntryLayout
    target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
    target.WellValidationLayout = source.WellValidationLayout
    target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
    target.PlateHeaderCF = source.PlateHeaderCF
    target.FillingPatternCF = source.FillingPatternCF
    target.ResultValidationCF = source.ResultValidationCF
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.UNIQUE_ID = source.UNIQUE_ID
    ' These six properties are assigned as they stand rather than passed through a DeepCopy.Copy
    ' overload, unlike the nested objects in the MethodCellHeaderDTO copier. The new object
    ' therefore holds exactly what source's getters return.
    target.Attributes = source.Attributes
    target.WellDefinitions = source.WellDefinitions
    target.AccessRights = source.AccessRights
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.InfoProfiles = source.InfoProfiles
  Return target
End Function

''' <summary>
''' In-place counterpart of the previous overload. It writes the same properties, including the six
''' trailing ones, into the caller's target, behind the same counter and null guards as the header
''' form.
''' </summary>
Public Shared Function Copy(source As PlateTypeFullDTO, target As PlateTypeFullDTO, ParamArray counter as Integer()) As PlateTypeFullDTO
  counter = HandleCounter(counter)
  ' When ShouldBreak is true, target is not touched at all, so a break never leaves a partially
  ' copied object behind.
  If (ShouldBreak(counter)) Then Return Nothing 
  If source Is Nothing OrElse target Is Nothing Then Return Nothing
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
    target.MinRows = source.MinRows
    target.MaxRows = source.MaxRows
    target.MaxColumns = source.MaxColumns
    target.PlateCodeMask = source.PlateCodeMask
    target.PlateCodeMaskVersion = source.PlateCodeMaskVersion
    target.PlateLifeCycle = source.PlateLifeCycle
    target.PlateLifeCycleVersion = source.PlateLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.ModifyReason = source.ModifyReason
    target.PlateTypeClass = source.PlateTypeClass
    target.LogHistory = source.LogHistory
    target.LifeCycleDescription = source.LifeCycleDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.RunMode = source.RunMode
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.WellAssignmentLayout = source.WellAssignmentLayout
    target.WellAssignmentLayoutVersion = source.WellAssignmentLayoutVersion
    target.WellDataEntryLayout = source.WellDataEntryLayout
    target.WellDataEntryLayoutVersion = source.WellDataEntryLayoutVersion
    target.WellValidationLayout = source.WellValidationLayout
    target.WellValidationLayoutVersion = source.WellValidationLayoutVersion
    target.PlateHeaderCF = source.PlateHeaderCF
    target.FillingPatternCF = source.FillingPatternCF
    target.ResultValidationCF = source.ResultValidationCF
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.UNIQUE_ID = source.UNIQUE_ID
    ' The properties from here on exist only in the full copiers; the plate header overload stops
    ' at UNIQUE_ID.
    target.Attributes = source.Attributes
    target.WellDefinitions = source.WellDefinitions
    target.AccessRights = source.AccessRights
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.InfoProfiles = source.InfoProfiles
  ' The returned reference is the caller's own target object, now updated.
  Return target
End Function

''' <summary>
''' Creates a new RequestTemplateFullDTO. It copies the same field list as the request template
''' header copier, plus nine more properties from Attributes to AssignedFormulationLayout. With no
''' counter, it returns Nothing only for a Nothing source.
''' </summary>
Public Shared Function Copy(source As RequestTemplateFullDTO) As RequestTemplateFullDTO 
      If source Is Nothing Then Return Nothing
    ' Any property left unassigned below keeps the value the parameterless constructor gave it.
    Dim target As New RequestTemplateFullDTO()
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Description = source.Description
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.IsTemplate = source.IsTemplate
    target.ConfirmUserId = source.ConfirmUserId
    target.NumberOfPlannedRequests = source.NumberOfPlannedRequests
    target.FrequencyType = source.FrequencyType
    target.FrequencyValue = source.FrequencyValue
    target.FrequencyUnit = source.FrequencyUnit
    target.InvertFrequency = source.InvertFrequency
    target.LastScheduled = source.LastScheduled
    target.LastCount = source.LastCount
    target.LastValue = source.LastValue
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.AllowAnySampleType = source.AllowAnySampleType
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.HasFormulaWorkbench = source.HasFormulaWorkbench
    target.AllowNewSample = source.AllowNewSample
    target.AddSampleTypeParameterProfile = source.AddSampleTypeParameterProfile
    target.PlannedResponsible = source.PlannedResponsible
    target.SampleCodeMask = source.SampleCodeMask
    target.ShortDescription = source.ShortDescription
    target.RequestCodeMask = source.RequestCodeMask
    target.RequestLifeCycle = source.RequestLifeCycle
    target.RequestLifeCycleVersion = source.RequestLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.InheritGroupKey = source.InheritGroupKey
    target.RequestTemplateClass = source.RequestTemplateClass
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.ModifyReason = source.ModifyReason
    target.RequestTemplateType = source.RequestTemplateType
    target.RequestTemplateTypeParent = source.RequestTemplateTypeParent
    target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
    target.CONTEXT = source.CONTEXT
    target.RequestTemplateContextDescription = source.RequestTemplateContextDescription
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    ' Attributes and the eight properties after it are assigned directly. No element-wise loop or
    ' nested Copy call is involved, and no counter is consulted for them.
    target.Attributes = source.Attributes
    target.LocationTypes = source.LocationTypes
    target.ChildRequests = source.ChildRequests
    target.SampleTypes = source.SampleTypes
    target.InfoProfiles = source.InfoProfiles
    target.AccessRights = source.AccessRights
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    ' AssignedFormulationLayout is the last property this overload sets; the header copiers do not
    ' assign it.
    target.AssignedFormulationLayout = source.AssignedFormulationLayout
  Return target
End Function

''' <summary>
''' Uses the same property list as the one-argument full copier, but writes into an existing target
''' under the counter check. A break, or a Nothing argument, returns Nothing and leaves target
''' unchanged.
''' </summary>
Public Shared Function Copy(source As RequestTemplateFullDTO, target As RequestTemplateFullDTO, ParamArray counter as Integer()) As RequestTemplateFullDTO
  counter = HandleCounter(counter)
  ' As in the other in-place overloads, this check runs before any property is written.
  If (ShouldBreak(counter)) Then Return Nothing 
  If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Description = source.Description
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.IsTemplate = source.IsTemplate
    target.ConfirmUserId = source.ConfirmUserId
    target.NumberOfPlannedRequests = source.NumberOfPlannedRequests
    target.FrequencyType = source.FrequencyType
    target.FrequencyValue = source.FrequencyValue
    target.FrequencyUnit = source.FrequencyUnit
    target.InvertFrequency = source.InvertFrequency
    target.LastScheduled = source.LastScheduled
    target.LastCount = source.LastCount
    target.LastValue = source.LastValue
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.AllowAnySampleType = source.AllowAnySampleType
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.HasFormulaWorkbench = source.HasFormulaWorkbench
    target.AllowNewSample = source.AllowNewSample
    target.AddSampleTypeParameterProfile = source.AddSampleTypeParameterProfile
    target.PlannedResponsible = source.PlannedResponsible
    target.SampleCodeMask = source.SampleCodeMask
    target.ShortDescription = source.ShortDescription
    target.RequestCodeMask = source.RequestCodeMask
    target.RequestLifeCycle = source.RequestLifeCycle
    target.RequestLifeCycleVersion = source.RequestLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.InheritGroupKey = source.InheritGroupKey
    target.RequestTemplateClass = source.RequestTemplateClass
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.ModifyReason = source.ModifyReason
    target.RequestTemplateType = source.RequestTemplateType
    target.RequestTemplateTypeParent = source.RequestTemplateTypeParent
    target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
    target.CONTEXT = source.CONTEXT
    target.RequestTemplateContextDescription = source.RequestTemplateContextDescription
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
    ' The nine full-only properties are written last, after all the header-level values are in
    ' place on target.
    target.Attributes = source.Attributes
    target.LocationTypes = source.LocationTypes
    target.ChildRequests = source.ChildRequests
    target.SampleTypes = source.SampleTypes
    target.InfoProfiles = source.InfoProfiles
    target.AccessRights = source.AccessRights
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.AssignedFormulationLayout = source.AssignedFormulationLayout
  ' The caller gets back its own target, not a copy of it.
  Return target
End Function

''' <summary>
''' Builds a new RequestTemplateHeaderDTO holding only the header-level fields, which are the same
''' list the full copier starts with. None of the nine extra properties are involved.
''' </summary>
Public Shared Function Copy(source As RequestTemplateHeaderDTO) As RequestTemplateHeaderDTO 
      If source Is Nothing Then Return Nothing
    Dim target As New RequestTemplateHeaderDTO()
    ' The ID and ObjectVersion copied below give the new object the same identity values as
    ' source.
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Description = source.Description
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.IsTemplate = source.IsTemplate
    target.ConfirmUserId = source.ConfirmUserId
    target.NumberOfPlannedRequests = source.NumberOfPlannedRequests
    target.FrequencyType = source.FrequencyType
    target.FrequencyValue = source.FrequencyValue
    target.FrequencyUnit = source.FrequencyUnit
    target.InvertFrequency = source.InvertFrequency
    target.LastScheduled = source.LastScheduled
    target.LastCount = source.LastCount
    target.LastValue = source.LastValue
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.AllowAnySampleType = source.AllowAnySampleType
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.HasFormulaWorkbench = source.HasFormulaWorkbench
    target.AllowNewSample = source.AllowNewSample
    target.AddSampleTypeParameterProfile = source.AddSampleTypeParameterProfile
    target.PlannedResponsible = source.PlannedResponsible
    target.SampleCodeMask = source.SampleCodeMask
    target.ShortDescription = source.ShortDescription
    target.RequestCodeMask = source.RequestCodeMask
    target.RequestLifeCycle = source.RequestLifeCycle
    target.RequestLifeCycleVersion = source.RequestLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.InheritGroupKey = source.InheritGroupKey
    target.RequestTemplateClass = source.RequestTemplateClass
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.ModifyReason = source.ModifyReason
    target.RequestTemplateType = source.RequestTemplateType
    target.RequestTemplateTypeParent = source.RequestTemplateTypeParent
    target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
    target.CONTEXT = source.CONTEXT
    target.RequestTemplateContextDescription = source.RequestTemplateContextDescription
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
  Return target
End Function

''' <summary>
''' In-place header copy. The counter is handled as in the other in-place overloads, and the
''' property list matches the one-argument header form.
''' </summary>
Public Shared Function Copy(source As RequestTemplateHeaderDTO, target As RequestTemplateHeaderDTO, ParamArray counter as Integer()) As RequestTemplateHeaderDTO
  counter = HandleCounter(counter)
  If (ShouldBreak(counter)) Then Return Nothing 
  ' Reached only when ShouldBreak returned false. Both arguments must then be non-Nothing for any
  ' property to be written.
  If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.Description = source.Description
    target.DescriptionDocument = source.DescriptionDocument
    target.DescriptionDocumentVersion = source.DescriptionDocumentVersion
    target.IsTemplate = source.IsTemplate
    target.ConfirmUserId = source.ConfirmUserId
    target.NumberOfPlannedRequests = source.NumberOfPlannedRequests
    target.FrequencyType = source.FrequencyType
    target.FrequencyValue = source.FrequencyValue
    target.FrequencyUnit = source.FrequencyUnit
    target.InvertFrequency = source.InvertFrequency
    target.LastScheduled = source.LastScheduled
    target.LastCount = source.LastCount
    target.LastValue = source.LastValue
    target.Priority = source.Priority
    target.LabelFormat = source.LabelFormat
    target.AllowAnySampleType = source.AllowAnySampleType
    target.AllowAnyInfoProfile = source.AllowAnyInfoProfile
    target.HasFormulaWorkbench = source.HasFormulaWorkbench
    target.AllowNewSample = source.AllowNewSample
    target.AddSampleTypeParameterProfile = source.AddSampleTypeParameterProfile
    target.PlannedResponsible = source.PlannedResponsible
    target.SampleCodeMask = source.SampleCodeMask
    target.ShortDescription = source.ShortDescription
    target.RequestCodeMask = source.RequestCodeMask
    target.RequestLifeCycle = source.RequestLifeCycle
    target.RequestLifeCycleVersion = source.RequestLifeCycleVersion
    target.InheritAttribute = source.InheritAttribute
    target.InheritGroupKey = source.InheritGroupKey
    target.RequestTemplateClass = source.RequestTemplateClass
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.ModifyReason = source.ModifyReason
    target.RequestTemplateType = source.RequestTemplateType
    target.RequestTemplateTypeParent = source.RequestTemplateTypeParent
    target.RequestTemplateTypeDescription = source.RequestTemplateTypeDescription
    target.CONTEXT = source.CONTEXT
    target.RequestTemplateContextDescription = source.RequestTemplateContextDescription
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.StatusDescription = source.StatusDescription
    target.Status = source.Status
    target.UNIQUE_ID = source.UNIQUE_ID
  ' Returns the caller's target, so Copy(src, dst) with both arguments set yields dst itself.
  Return target
End Function

''' <summary>
''' Copies the five properties of an AssignableRequestTemplateDTO into a new instance. It returns
''' Nothing only for a Nothing source.
''' </summary>
Public Shared Function Copy(source As AssignableRequestTemplateDTO) As AssignableRequestTemplateDTO 
      If source Is Nothing Then Return Nothing
    Dim target As New AssignableRequestTemplateDTO()
    target.ID = source.ID
    target.Version = source.Version
    target.Description = source.Description
    ' ExistingRequests is assigned directly, just like the scalar values around it.
    target.ExistingRequests = source.ExistingRequests
    target.ShortDescription = source.ShortDescription
  Return target
End Function

''' <summary>
''' In-place variant for the same five properties. When ShouldBreak is true, or when source or
''' target is Nothing, it returns Nothing and writes nothing.
''' </summary>
Public Shared Function Copy(source As AssignableRequestTemplateDTO, target As AssignableRequestTemplateDTO, ParamArray counter as Integer()) As AssignableRequestTemplateDTO
  counter = HandleCounter(counter)
  If (ShouldBreak(counter)) Then Return Nothing 
  If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.ID = source.ID
    target.Version = source.Version
    target.Description = source.Description
    target.ExistingRequests = source.ExistingRequests
    target.ShortDescription = source.ShortDescription
  Return target
End Function

''' <summary>
''' Copies ID, Version and Count into a new AssignedRequestTemplateDTO, or returns Nothing when
''' source is Nothing.
''' </summary>
Public Shared Function Copy(source As AssignedRequestTemplateDTO) As AssignedRequestTemplateDTO 
      If source Is Nothing Then Return Nothing
    Dim target As New AssignedRequestTemplateDTO()
    target.ID = source.ID
    target.Version = source.Version
    target.Count = source.Count
  Return target
End Function

''' <summary>
''' Writes ID, Version and Count into the given target after the usual counter and null checks, then
''' returns that same target.
''' </summary>
Public Shared Function Copy(source As AssignedRequestTemplateDTO, target As AssignedRequestTemplateDTO, ParamArray counter as Integer()) As AssignedRequestTemplateDTO
  counter = HandleCounter(counter)
  If (ShouldBreak(counter)) Then Return Nothing 
  If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.ID = source.ID
    target.Version = source.Version
    target.Count = source.Count
  Return target
End Function

''' <summary>
''' Builds a new MethodCellHeaderDTO from source. Unlike every other overload shown, it routes three
''' properties through further DeepCopy.Copy calls and assigns the rest directly. This overload
''' takes no counter, so it never consults ShouldBreak, and each nested call goes to whichever
''' one-argument overload matches that property's type.
''' </summary>
Public Shared Function Copy(source As MethodCellHeaderDTO) As MethodCellHeaderDTO 
      If source Is Nothing Then Return Nothing
    Dim target As New MethodCellHeaderDTO()
    ' Values such as PositionX, WinSizeX, MaxX or TabIndexNumber are copied as they are, with no
    ' range or consistency checks, so target mirrors source exactly for these fields.
    target.SampleId = source.SampleId
    target.ParameterGroup = source.ParameterGroup
    target.ParameterGroupNode = source.ParameterGroupNode
    target.Parameter = source.Parameter
    target.ParameterNode = source.ParameterNode
    target.Method = source.Method
    target.MethodNode = source.MethodNode
    target.Cell = source.Cell
    target.ColumnGroup = source.ColumnGroup
    target.RadioButtonGroup = source.RadioButtonGroup
    target.CellId = source.CellId
    target.CellNode = source.CellNode
    target.TabIndexNumber = source.TabIndexNumber
    target.Reanalysis = source.Reanalysis
    target.DisplayTitle = source.DisplayTitle
    target.ValueF = source.ValueF
    target.ValueS = source.ValueS
    target.Value_R = source.Value_R
    target.CellType = source.CellType
    target.PositionX = source.PositionX
    target.PositionY = source.PositionY
    target.Align = source.Align
    target.WinSizeX = source.WinSizeX
    target.WinSizeY = source.WinSizeY
    target.IsProtected = source.IsProtected
    target.IsMandatory = source.IsMandatory
    target.IsHidden = source.IsHidden
    target.InputType = source.InputType
    target.SaveType = source.SaveType
    target.Unit = source.Unit
    target.Format = source.Format
    target.Equipment = source.Equipment
    target.EquipmentVersion = source.EquipmentVersion
    target.Component = source.Component
    target.Dilution = source.Dilution
    target.CalculationType = source.CalculationType
    target.CalculationFormula = source.CalculationFormula
    target.MaxX = source.MaxX
    target.MaxY = source.MaxY
    target.MultiSelected = source.MultiSelected
    target.IsOutput = source.IsOutput
    target.IsInput = source.IsInput
    target.ValueList = source.ValueList
    target.Version = source.Version
    target.Sequence = source.Sequence
    ' SpinInformation goes through the Copy overload selected by its declared type, so target
    ' receives whatever that overload returns instead of a direct assignment from source.
    target.SpinInformation = DeepCopy.Copy(source.SpinInformation)
    ' InputIdentifier and OutputIdentifier are handled the same way. Because these are
    ' one-argument calls, no counter is threaded into them.
    target.InputIdentifier = DeepCopy.Copy(source.InputIdentifier)
    target.OutputIdentifier = DeepCopy.Copy(source.OutputIdentifier)
    ' From here on, direct assignment resumes. SpreadSheet, DocumentHeaders and LayoutDetails are
    ' taken straight from source without passing through a Copy overload.
    target.SpreadSheet = source.SpreadSheet
    target.LookUpPtr = source.LookUpPtr
    target.SqlValue = source.SqlValue
    target.InputPP = source.InputPP
    target.InputPPVersion = source.InputPPVersion
    target.InputPR = source.InputPR
    target.InputPRVersion = source.InputPRVersion
    target.InputMT = source.InputMT
    target.InputMTVersion = source.InputMTVersion
    target.InputSource = source.InputSource
    target.SavePP = source.SavePP
    target.SavePPVersion = source.SavePPVersion
    target.SavePR = source.SavePR
    target.SavePRVersion = source.SavePRVersion
    target.SaveMT = source.SaveMT
    target.SaveMTVersion = source.SaveMTVersion
    target.SaveID = source.SaveID
    target.CreateNew = source.CreateNew
    target.ValidationFunction = source.ValidationFunction
    target.PostActionFunction = source.PostActionFunction
    target.CommentRequired = source.CommentRequired
    target.Comment = source.Comment
    target.ValidationIsOverruled = source.ValidationIsOverruled
    target.DocumentHeaders = source.DocumentHeaders
    target.LayoutId = source.LayoutId
    target.LayoutDetails = source.LayoutDetails
  ' Returns the newly built object. For a Nothing source, the method has already returned Nothing
  ' before any nested Copy ran.
  Return target
End Function

End Class
