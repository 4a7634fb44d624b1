' Carries one component-group record with the same members as ComponentFunctionDTO: identity,
' descriptions, lifecycle, status, validity period, translations and workspace identifier. Only
' the fixed ObjectType differs, which here reports ComponentGroups.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Belmebex.Model

    Public Class ComponentGroupDTO
        Inherits BaseDTO
        Implements IHasId, IDTOWithLifecycle, IConfigurationalDTOWithTranslations, IAssignableToWorkspaceDTO
        Property ID As Decimal? Implements IHasId.ID
        Property ShortDescription As String
        Property Description As String
        Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Property LifeCycleDescription As String
        ''' <summary>
        ''' Defaults to 0 rather than Nothing, since the type is a plain Decimal.
        ''' </summary>
        Property UNIQUE_ID As Decimal = 0 Implements IAssignableToWorkspaceDTO.UNIQUE_ID
        ''' <summary>
        ''' The getter always returns ComponentGroups and assignments do nothing, so the reported
        ''' type cannot be changed.
        ''' </summary>
        Property ObjectType As ObjectType
            Get
                Return ObjectType.ComponentGroups
            End Get
            Set(value As ObjectType)

            End Set
        End Property

        Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        ''' <summary>
        ''' This validation attribute covers LifeCycle alone.
        ''' </summary>
        <Validation.Attributes.MaxRangeDecimal(12, 0)>
        Property LifeCycle As Decimal?
        Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Property Active As NullableBool

        Property AllowModify As AllowModify
        Property StatusDescription As String
        Property StatusStyle1 As String
        Property EffectiveFrom As DateTimeOffset?
        Property EffectiveTill As DateTimeOffset?
        Property LogHistory As NullableBool
    End Class
End Namespace
