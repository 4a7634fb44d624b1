' Carries an allergen record between layers as plain data: its identifiers, descriptions,
' lifecycle and status values, translations, active and history flags, and an effective date
' window. The interfaces it implements let shared code handle it wherever it works with IDs,
' lifecycles, translated configuration or workspace assignment. Its only logic is the fixed
' ObjectType.
Option Strict On
Option Explicit On

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Belmebex.Model
Public Class AllergenDTO
    Inherits BaseDTO
    Implements IHasId
    Implements IDTOWithLifecycle
    Implements IConfigurationalDTOWithTranslations
    Implements IAssignableToWorkspaceDTO

    Public Property ID As Decimal? Implements IHasId.ID
    Public Property ShortDescription As String
    Public Property Description As String
    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
    Public Property LifeCycleDescription As String
    ''' <summary>
    ''' Unlike the nullable ID, UNIQUE_ID is a plain Decimal, so it reads 0 until it is assigned.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
    Public Property ObjectType As ObjectType
        Get
            ' The getter always returns Allergen, and the setter throws away any value, so no
            ' assignment can change the reported type.
            Return ObjectType.Allergen
        End Get
        Set(value As ObjectType)
            'Do nothing
        End Set
    End Property
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
    ''' <summary>
    ''' The validation attribute constrains LifeCycle with the arguments 12 and 0.
    ''' </summary>
    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As Decimal?
    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
    Public Property Active As NullableBool
    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String
    Public Property StatusStyle1 As String
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?
    Public Property LogHistory As NullableBool

End Class
End Namespace
