' Carries one component-function record between layers: identity, descriptions, lifecycle and
' status fields, a validity period, translations and a workspace identifier, each reachable
' through the interfaces it implements. ObjectType is fixed at ComponentFunctions.
Option Strict On
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Belmebex.Model

    Public Class ComponentFunctionDTO
        Inherits BaseDTO
        Implements IHasId, IDTOWithLifecycle, IConfigurationalDTOWithTranslations, IAssignableToWorkspaceDTO

        Property ID As Decimal? Implements IHasId.ID
        Property ShortDescription As String
        Property Description As String
        Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
        Property LifeCycleDescription As String
        ''' <summary>
        ''' Not nullable, unlike ID, so a record that was never assigned a value reads as 0 here.
        ''' </summary>
        Property UNIQUE_ID As Decimal = 0 Implements IAssignableToWorkspaceDTO.UNIQUE_ID
        ''' <summary>
        ''' The getter always returns ComponentFunctions and the setter throws the value away, so a
        ''' serializer or caller that assigns it cannot change the type.
        ''' </summary>
        Property ObjectType As ObjectType
            Get
                Return ObjectType.ComponentFunctions
            End Get
            Set(value As ObjectType)

            End Set
        End Property

        Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        ''' <summary>
        ''' The validation attribute applies only to LifeCycle, not to LifecycleVersion or Status.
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
