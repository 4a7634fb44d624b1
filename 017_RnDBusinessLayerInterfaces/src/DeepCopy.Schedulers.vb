' Copies scheduler DTOs, either into a new instance or over an existing target. The full form also
' carries access rights and attributes, and the header form does not. The overwriting overloads
' run the shared counter through HandleCounter and stop with Nothing when ShouldBreak says so,
' before looking at their arguments. CreationDate and CreatedBy are copied from the source, not
' refreshed, so a copy records the source's creator and date.
Partial Public Class DeepCopy

  ''' <summary>
  ''' Returns Nothing for a Nothing source. Otherwise it returns a new SchedulerFullDTO whose
  ''' assigned properties equal the source's, with the rest left at constructor defaults.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerFullDTO) As Model.SchedulerFullDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.SchedulerFullDTO
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ShortDescription = source.ShortDescription
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.CreatedBy = source.CreatedBy
    ' SchedulerTemplate is copied with its version and short description, so the copy points at
    ' the same template version as the source.
    target.SchedulerTemplate = source.SchedulerTemplate
    target.SchedulerTemplateVersion = source.SchedulerTemplateVersion
    target.SchedulerTemplateShortDescription = source.SchedulerTemplateShortDescription
    target.SchedulerGroup = source.SchedulerGroup
    target.SchedulerGroupDescription = source.SchedulerGroupDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.CreatedByUsername = source.CreatedByUsername
    ' ObjectType is copied rather than derived, so the copy reports whatever type the source held.
    target.ObjectType = source.ObjectType
    ' LifeCycle, Status and StatusDescription come across together, so the copy shows the same
    ' lifecycle state and label as the source.
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.AllowModify = source.AllowModify
    target.LogHistory = source.LogHistory

    ' AccessRights and Attributes are assigned directly rather than through other Copy overloads;
    ' nothing here copies their elements.
    target.AccessRights = source.AccessRights
    target.Attributes = source.Attributes

    Return target
  End Function
  ''' <summary>
  ''' Writes into target and returns it; with no counter argument, ParamArray supplies an empty
  ''' array before HandleCounter runs.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerFullDTO, target As Model.SchedulerFullDTO, ParamArray counter() As Integer) As Model.SchedulerFullDTO
    counter = HandleCounter(counter)
    ' A break returns Nothing before the null test, leaving target with all its earlier values.
    If ShouldBreak(counter) Then Return Nothing
    If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ShortDescription = source.ShortDescription
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.CreatedBy = source.CreatedBy
    target.SchedulerTemplate = source.SchedulerTemplate
    target.SchedulerTemplateVersion = source.SchedulerTemplateVersion
    target.SchedulerTemplateShortDescription = source.SchedulerTemplateShortDescription
    target.SchedulerGroup = source.SchedulerGroup
    target.SchedulerGroupDescription = source.SchedulerGroupDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.CreatedByUsername = source.CreatedByUsername
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.AllowModify = source.AllowModify
    target.LogHistory = source.LogHistory

    ' These assignments replace target's own AccessRights and Attributes outright. For example, a
    ' target holding three attributes ends up with whatever the source holds, not a merge.
    target.AccessRights = source.AccessRights
    target.Attributes = source.Attributes

    Return target
  End Function

  ''' <summary>
  ''' The header variant assigns the same scalar properties as SchedulerFullDTO and has no
  ''' AccessRights or Attributes to carry.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerHeaderDTO) As Model.SchedulerHeaderDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.SchedulerHeaderDTO
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ShortDescription = source.ShortDescription
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.CreatedBy = source.CreatedBy
    target.SchedulerTemplate = source.SchedulerTemplate
    target.SchedulerTemplateVersion = source.SchedulerTemplateVersion
    target.SchedulerTemplateShortDescription = source.SchedulerTemplateShortDescription
    target.SchedulerGroup = source.SchedulerGroup
    target.SchedulerGroupDescription = source.SchedulerGroupDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.CreatedByUsername = source.CreatedByUsername
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.AllowModify = source.AllowModify
    target.LogHistory = source.LogHistory


    Return target
  End Function
  ''' <summary>
  ''' Follows the same counter-then-null order as the full overload and returns the target it was
  ''' given on success.
  ''' </summary>
  Public Shared Function Copy(source As Model.SchedulerHeaderDTO, target As Model.SchedulerHeaderDTO, ParamArray counter() As Integer) As Model.SchedulerHeaderDTO
    counter = HandleCounter(counter)
    If ShouldBreak(counter) Then Return Nothing
    ' If either argument is Nothing, the call ends with Nothing and no writes.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.AllowModify = source.AllowModify
    target.AccessRight = source.AccessRight
    target.ID = source.ID
    target.ShortDescription = source.ShortDescription
    target.Description = source.Description
    target.CreationDate = source.CreationDate
    target.CreatedBy = source.CreatedBy
    target.SchedulerTemplate = source.SchedulerTemplate
    target.SchedulerTemplateVersion = source.SchedulerTemplateVersion
    target.SchedulerTemplateShortDescription = source.SchedulerTemplateShortDescription
    target.SchedulerGroup = source.SchedulerGroup
    target.SchedulerGroupDescription = source.SchedulerGroupDescription
    target.LifecycleVersion = source.LifecycleVersion
    target.LifeCycleDescription = source.LifeCycleDescription
    target.StatusStyle1 = source.StatusStyle1
    target.CreatedByUsername = source.CreatedByUsername
    target.ObjectType = source.ObjectType
    target.LifeCycle = source.LifeCycle
    target.Active = source.Active
    target.Status = source.Status
    target.StatusDescription = source.StatusDescription
    target.AllowModify = source.AllowModify
    target.LogHistory = source.LogHistory


    Return target
  End Function

End Class
