' Creates a new PlateTypeHeaderDTO and fills it from an existing one, returning Nothing for a
' Nothing source. The single Copy here takes no counter, so HandleCounter and ShouldBreak are not
' involved, and the call always runs to the end once a source is given.
Partial Public Class DeepCopy

  Public Shared Function Copy(source As Model.PlateTypeHeaderDTO) As Model.PlateTypeHeaderDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.PlateTypeHeaderDTO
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
    ' Row and column limits are copied as they are. Nothing here checks that MinRows does not
    ' exceed MaxRows, so an inconsistent source yields an equally inconsistent copy.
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
    ' Each layout ID travels with its version property, so the copy refers to the same layout
    ' version as the source.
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

    ' UNIQUE_ID is copied as well, so the new object carries the source's identifier rather than a
    ' fresh one.
    target.UNIQUE_ID = source.UNIQUE_ID

    Return target
  End Function

End Class
