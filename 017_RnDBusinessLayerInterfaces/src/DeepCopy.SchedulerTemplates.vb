' Copies scheduler template DTOs, either into a new instance or over a caller's target. There is a
' full form with nested members and a header form without them. The overwriting overloads share a
' counter guard: HandleCounter normalises the optional counter, ShouldBreak may end the call with
' Nothing, and only then are the arguments checked for Nothing. The header lists repeat the scalar
' part of the full lists property for property.
Partial Public Class DeepCopy

  ''' <summary>
  ''' A Nothing source gives Nothing. Otherwise every property below is read from the source and
  ''' written, in order, to a freshly constructed DTO.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerTemplateFullDTO) As Model.SchedulerTemplateFullDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.SchedulerTemplateFullDTO
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    ' EffectiveFrom and EffectiveTill are copied as a pair with no check of their order, so the
    ' copy carries the same span as its source, even when EffectiveTill precedes EffectiveFrom.
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.SchedulerTask = source.SchedulerTask
    target.Description = source.Description
    target.LastCount = source.LastCount
    target.ShortDescription = source.ShortDescription
    target.InheritAttribute = source.InheritAttribute
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    ' The lifecycle ID travels with SchedulerLifeCycleVersion, so the copy stays tied to the same
    ' lifecycle version.
    target.SchedulerLifeCycleID = source.SchedulerLifeCycleID
    target.SchedulerLifeCycleVersion = source.SchedulerLifeCycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.LifeCycle = source.LifeCycle
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription

    ' UNIQUE_ID and CONTEXT are carried over, so the copy keeps the source's identifier and
    ' context instead of receiving new ones.
    target.UNIQUE_ID = source.UNIQUE_ID
    target.CONTEXT = source.CONTEXT

    ' Attributes, AccessRights, Translations, LocalizableProperties, AssignedFormulationLayout and
    ' EventTemplates are assigned directly, not passed through other Copy overloads. The copy
    ' therefore holds whatever the source getters return for them.
    target.Attributes = source.Attributes
    target.AccessRights = source.AccessRights
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.AssignedFormulationLayout = source.AssignedFormulationLayout
    target.EventTemplates = source.EventTemplates


    Return target
  End Function
  ''' <summary>
  ''' Overwrites an existing full template and returns that same object; passing no counter gives
  ''' HandleCounter an empty array.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerTemplateFullDTO, target As Model.SchedulerTemplateFullDTO, ParamArray counter() As Integer) As Model.SchedulerTemplateFullDTO
    counter = HandleCounter(counter)
    ' On a break the call returns before the null check and before any write, so target still
    ' shows its earlier state.
    If ShouldBreak(counter) Then Return Nothing
    If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.SchedulerTask = source.SchedulerTask
    target.Description = source.Description
    target.LastCount = source.LastCount
    target.ShortDescription = source.ShortDescription
    target.InheritAttribute = source.InheritAttribute
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.SchedulerLifeCycleID = source.SchedulerLifeCycleID
    target.SchedulerLifeCycleVersion = source.SchedulerLifeCycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.LifeCycle = source.LifeCycle
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription

    target.UNIQUE_ID = source.UNIQUE_ID
    target.CONTEXT = source.CONTEXT

    ' Nested members are overwritten wholesale. If target had its own EventTemplates, for example,
    ' they are replaced by what the source getter returns rather than merged.
    target.Attributes = source.Attributes
    target.AccessRights = source.AccessRights
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.AssignedFormulationLayout = source.AssignedFormulationLayout
    target.EventTemplates = source.EventTemplates

    Return target
  End Function

  ''' <summary>
  ''' The header form stops at UNIQUE_ID and CONTEXT; it has no nested members to assign.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerTemplateHeaderDTO) As Model.SchedulerTemplateHeaderDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.SchedulerTemplateHeaderDTO
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.SchedulerTask = source.SchedulerTask
    target.Description = source.Description
    target.LastCount = source.LastCount
    target.ShortDescription = source.ShortDescription
    target.InheritAttribute = source.InheritAttribute
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.SchedulerLifeCycleID = source.SchedulerLifeCycleID
    target.SchedulerLifeCycleVersion = source.SchedulerLifeCycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.LifeCycle = source.LifeCycle
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription

    target.UNIQUE_ID = source.UNIQUE_ID
    target.CONTEXT = source.CONTEXT


    Return target
  End Function
  ''' <summary>
  ''' The guard order matches the full overload: counter first, then the Nothing test, then the
  ''' writes.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerTemplateHeaderDTO, target As Model.SchedulerTemplateHeaderDTO, ParamArray counter() As Integer) As Model.SchedulerTemplateHeaderDTO
    counter = HandleCounter(counter)
    If ShouldBreak(counter) Then Return Nothing
    ' Nothing returned here means either a missing argument or the earlier break; target is
    ' unchanged in both cases.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ObjectVersion = source.ObjectVersion
    target.EffectiveFrom = source.EffectiveFrom
    target.EffectiveTill = source.EffectiveTill
    target.SchedulerTask = source.SchedulerTask
    target.Description = source.Description
    target.LastCount = source.LastCount
    target.ShortDescription = source.ShortDescription
    target.InheritAttribute = source.InheritAttribute
    target.LogHistory = source.LogHistory
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.SchedulerLifeCycleID = source.SchedulerLifeCycleID
    target.SchedulerLifeCycleVersion = source.SchedulerLifeCycleVersion
    target.StatusStyle1 = source.StatusStyle1
    target.Active = source.Active
    target.AllowModify = source.AllowModify
    target.LifeCycle = source.LifeCycle
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription

    target.UNIQUE_ID = source.UNIQUE_ID
    target.CONTEXT = source.CONTEXT


    Return target
  End Function

End Class
