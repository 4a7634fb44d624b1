' Lifecycle data for transfer and validation: LifeCycleDTO carries identity, version, status and
' validity window, with data-annotation and custom range attributes for validation code, and
' exposes Status, LifecycleVersion and UNIQUE_ID through IDTOWithLifecycle and
' IAssignableToWorkspaceDTO. LifeCycleFullDTO adds statuses, status transitions, lifecycle types
' and translation data. Nearly every LifeCycleDTO property is declared Shadows, so a reference
' typed as the base class reaches any same-named base member, not these.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common

Namespace Model
Public Class LifeCycleDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, IAssignableToWorkspaceDTO


    <Required()>
    <MaxRangeDecimal(12, 0)>
    Public Shadows Property ID As Decimal


    <MaxLength(20)>
    Public Shadows Property Name As String

    <MaxLength(80)>
    Public Shadows Property Description As String
    Public Shadows Property ShortDescription As String

    Public Property AllowModify As AllowModify

    ''' <summary>
    ''' Nullable yet Required: a Nothing value fails Required validation, so a version must be
    ''' supplied before the object passes.
    ''' </summary>
    <Required()>
    <MaxRangeDecimal(12, 4)>
    Public Shadows Property Version As Nullable(Of Decimal)

    Public Shadows Property InitialStatus As Nullable(Of Decimal)
    Public Shadows Property StatusAfterReanalysis As Nullable(Of Decimal)
    Public Shadows Property IsCurentVersion As Enums.NullableBool
    Public Shadows Property EffectiveFrom As Nullable(Of DateTimeOffset)
    Public Shadows Property EffectiveTill As Nullable(Of DateTimeOffset)
    Public Shadows Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID

    Public Shadows Property LifeCycle As Nullable(Of Decimal)
    <MaxRangeDecimal(12, 4)>
    Public Shadows Property LifecycleVersion As Nullable(Of Decimal) Implements IDTOWithLifecycle.LifecycleVersion
    Public Shadows Property LifeCycleDescription As String


    Public Shadows Property Status As Nullable(Of Decimal) Implements IDTOWithLifecycle.Status
    Public Shadows Property StatusDescription As String
    <MaxLength(255)>
    Public Shadows Property StatusStyle1 As String
    Public Shadows Property IsTemplate As Enums.NullableBool
    Public Shadows Property LogHistory As Enums.NullableBool

    Shadows Property Active As NullableBool

    ''' <summary>
    ''' The getter always returns ObjectType.LifeCycle and the setter discards its value, so
    ''' assigning or deserializing another type leaves the reported type unchanged.
    ''' </summary>
    Public Shadows Property ObjectType As ObjectType
        Get
            Return Enums.ObjectType.LifeCycle
        End Get
        Set(value As ObjectType)
        End Set
    End Property
End Class

Public Class LifeCycleFullDTO
    Inherits LifeCycleDTO
    Implements Interfaces.IConfigurationalDTOWithTranslations

    ''' <summary>
    ''' Statuses and LifeCycleTypes are shadowed enumerables, while StatusTransitions is a List that
    ''' callers can add transitions to in place.
    ''' </summary>
    Public Shadows Property Statuses As IEnumerable(Of LifeCycleStatusDTO)
    Public Property StatusTransitions As List(Of StatusTransitionDTO)
    Public Shadows Property LifeCycleTypes As IEnumerable(Of LifeCycleTypeDTO)

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

End Class
End Namespace
