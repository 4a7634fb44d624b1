' Data-transfer shapes for a location: a header carrying identity, descriptions, time zone,
' effective period and lifecycle/status fields, and a full variant that adds localizable
' properties, translations and allergens. Because the full class inherits the header, code written
' against the header's interfaces accepts either.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
Public Class LocationHeaderDTO
    Inherits BaseDTO
    Implements IDTOWithLifecycle, IAssignableToWorkspaceDTO, IHasDescriptionsDTO

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Separate from UNIQUE_ID, which is the value exposed through the workspace-assignment
    ''' interface.
    ''' </summary>
    Public Property ID As Decimal
    Public Property ShortDescription As String Implements IHasDescriptionsDTO.ShortDescription
    Public Property Description As String Implements IHasDescriptionsDTO.Description
    Public Property LocationType As Decimal?
    Public Property TimeZone As String
    Public Property EffectiveFrom As DateTimeOffset?
    Public Property EffectiveTill As DateTimeOffset?
    Public Property LogHistory As NullableBool

    Public Property UNIQUE_ID As Decimal Implements IAssignableToWorkspaceDTO.UNIQUE_ID
    ''' <summary>
    ''' The getter always returns Location and the setter discards its value, so assigning
    ''' ObjectType, for example during deserialization, cannot change it.
    ''' </summary>
    Public Property ObjectType As ObjectType
        Get
            Return ObjectType.Location
        End Get
        Set(value As ObjectType)
        End Set
    End Property
    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
    Public Property LifeCycleDescription As String
    Public Property StatusStyle1 As String
    ''' <summary>
    ''' LifeCycle is the only property here that carries a validation attribute.
    ''' </summary>
    <MaxRangeDecimal(12, 0)> Public Property LifeCycle As Decimal?
    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
    Public Property Active As NullableBool
    Public Property AllowModify As AllowModify
    Public Property StatusDescription As String
End Class

Public Class LocationFullDTO
    Inherits LocationHeaderDTO
    Implements IConfigurationalDTOWithTranslations
    ''' <summary>
    ''' The constructor leaves all three lists as Nothing, so callers must create them before adding
    ''' items.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property Allergens As List(Of Belmebex.Model.AllergenDTO)
End Class
End Namespace
