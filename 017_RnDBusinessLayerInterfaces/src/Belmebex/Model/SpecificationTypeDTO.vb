' Describes a specification type with its effective dates, lifecycle and status fields, plus a
' full variant that adds translations and approval statuses. SpecificationTypeFullDTO inherits
' every base property, so code that accepts SpecificationTypeDTO can take either class.
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Namespace Belmebex.Model
Public Class SpecificationTypeDTO : Inherits BaseDTO
    Implements IHasId, IDTOWithLifecycle, IAssignableToWorkspaceDTO
    Public Property ID As Decimal? Implements IHasId.ID
    Public Property ShortDescription As String
    Public Property Description As String
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?
    Public Property LogHistory As NullableBool
    ''' <summary>
    ''' Non-nullable, unlike ID, so an instance whose value was never assigned reports zero here.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    ''' <summary>
    ''' Always reports SpecificationType, and the setter ignores any value, so writes leave it
    ''' unchanged.
    ''' </summary>
    Public Property ObjectType As ObjectType
        Get
            Return ObjectType.SpecificationType
        End Get
        Set(value As ObjectType)
        End Set
    End Property

    Public Property RelevantToRegulatoryRollUp As NullableBool

    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

    Public Property LifeCycleDescription As String

    Public Property StatusStyle1 As String
    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As Decimal?

    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

    Public Property Active As NullableBool
    ''' <summary>
    ''' A plain stored value here, unlike MaterialDTO, where AllowModify is computed from IsActive.
    ''' </summary>
    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String

End Class
Public Class SpecificationTypeFullDTO : Inherits SpecificationTypeDTO
    Implements IConfigurationalDTOWithTranslations

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

    ''' <summary>
    ''' Not part of the translation interface; it holds approval statuses alongside the full record.
    ''' </summary>
    <PreventCustomExport>
    <IgnoreValidation>
    Public Property ApprovalStatuses As List(Of ApprovalStatusInfo)
End Class
End Namespace
