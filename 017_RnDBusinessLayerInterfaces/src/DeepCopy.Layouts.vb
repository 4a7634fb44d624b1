' Copies the layout DTOs property by property. Each type has an allocating Copy and an overwriting
' Copy, and the overwriting one shares the counter guard used by the other DeepCopy parts. The
' allocating form never looks at a counter. The overwriting form checks the counter before the
' null test and returns the target it was given.
Partial Public Class DeepCopy

  Public Shared Function Copy(source As Model.LayoutFullDTO) As Model.LayoutFullDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.LayoutFullDTO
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

    ' The five collection-like members are assigned directly instead of going through another Copy
    ' overload, so the copy receives whatever the source getter returns; no nested element is
    ' cloned here.
    target.LayoutDetails = source.LayoutDetails
    target.BomHeaderLayoutDetails = source.BomHeaderLayoutDetails
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.Preferences = source.Preferences

    Return target
  End Function
  ''' <summary>
  ''' Overwrites target in place. If ShouldBreak trips or either argument is Nothing, target keeps
  ''' every old value, including ID and UNIQUE_ID.
  ''' </summary>
  Public Shared Function Copy(source As Model.LayoutFullDTO, target As Model.LayoutFullDTO, ParamArray counter() As Integer) As Model.LayoutFullDTO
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

    target.LayoutDetails = source.LayoutDetails
    target.BomHeaderLayoutDetails = source.BomHeaderLayoutDetails
    target.Translations = source.Translations
    target.LocalizableProperties = source.LocalizableProperties
    target.Preferences = source.Preferences

    Return target
  End Function

  ''' <summary>
  ''' LayoutTypeDTO carries two properties here, so its copy is a plain two-field transfer; a
  ''' Nothing source returns Nothing.
  ''' </summary>
  Public Shared Function Copy(source As Model.LayoutTypeDTO) As Model.LayoutTypeDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.LayoutTypeDTO
    target.Description = source.Description
    target.LayoutType = source.LayoutType

    Return target
  End Function
  ''' <summary>
  ''' Uses the same guard order as the full layout overload; for instance, a call with target
  ''' Nothing still consults ShouldBreak before returning Nothing.
  ''' </summary>
  Public Shared Function Copy(source As Model.LayoutTypeDTO, target As Model.LayoutTypeDTO, ParamArray counter() As Integer) As Model.LayoutTypeDTO
    counter = HandleCounter(counter)
    If ShouldBreak(counter) Then Return Nothing
    If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.Description = source.Description
    target.LayoutType = source.LayoutType

    Return target
  End Function

End Class
