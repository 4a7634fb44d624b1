Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports System.ComponentModel.DataAnnotations


''' <summary>
''' Record of one scheduled maintenance intervention on a piece of equipment. Its translations
''' are carried through IConfigurationalDTOWithTranslations.
''' </summary>
Public Class InterventionDTO
    Inherits BaseDTO
    Implements IConfigurationalDTOWithTranslations

#Region " Properties "

    ''' <summary>
    ''' EquipmentId, Version and InterventionId are the only required properties and the only
    ''' ones tagged IgnoreCompareAttribute. The other properties have neither tag.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12)>
    <IgnoreCompareAttribute>
    Public Property EquipmentId As Decimal?

    <Required>
    <MaxRangeDecimal(12)>
    <IgnoreCompareAttribute>
    Public Property Version As Decimal?

    <Required>
    <MaxLength(20)>
    <IgnoreCompareAttribute>
    Public Property InterventionId As String

    Public Property Sequence As Decimal?

    Public Property Severity As Decimal?

    <MaxLength(80)>
    Public Property Description As String

    ''' <summary>
    ''' CalValue, CalTimeValue, FrequencyValue, LastCount, GraceValue, WarningLevel and
    ''' UpfrontValue are non-nullable. A value that is absent or null in the JSON reads as 0,
    ''' not Nothing, so a true zero cannot be told apart from a missing one.
    ''' </summary>
    Public Property CalValue As Decimal

    <MaxLength(20)>
    Public Property CalCost As String

    Public Property CalTimeValue As Decimal

    <MaxLength(20)>
    Public Property CalTimeUnit As String

    ''' <summary>
    ''' FrequencyType is a non-nullable enum, so an unset value becomes the member whose value
    ''' is zero.
    ''' </summary>
    Public Property FrequencyType As FrequencyType

    Public Property FrequencyValue As Decimal

    <MaxLength(20)>
    Public Property FrequencyUnit As String

    Public Property LastScheduled As DateTimeOffset?

    ''' <summary>
    ''' Last Count  attached to the intervention  that has been considered.
    ''' </summary>
    Public Property LastCount As Decimal

    ''' <summary>
    ''' Last Value  attached to the intervention, that has been considered. Or when the intervention type value is 'I' then the value specifies the value of the instance 
    '''  when it was created.
    ''' </summary>
    <MaxLength(40)>
    Public Property LastValue As String

    Public Property GraceValue As Decimal

    <MaxLength(20)>
    Public Property GraceUnit As String

    ''' <summary>
    ''' Warning Level which is used to calculate the allowable cal value  for the current value
    ''' </summary>
    <MaxRangeDecimal(1)>
    Public Property WarningLevel As Decimal

    ''' <summary>
    ''' Indicates that the user wanted to ge a warning in the dashboard when the upfront has expired
    ''' </summary>
    Public Property WarningUpfront As NullableBool

    ''' <summary>
    ''' Indicates that the user wanted to ge a warning in the dashboard when the grace has expired
    ''' </summary>
    Public Property WarningGrace As NullableBool

    Public Property UpfrontValue As Decimal

    <MaxLength(20)>
    Public Property UpfrontUnit As String

    ''' <summary>
    ''' Refers to a sampletypeId from the SampleTypes 
    ''' </summary>
    <MaxRangeDecimal(12)>
    Public Property SampleType As Decimal?

    ''' <summary>
    ''' Version of SampleTypeId 
    ''' </summary>
    <MaxRangeDecimal(12, 4)>
    Public Property SampleTypeVersion As Decimal?

    ''' <summary>
    ''' Refers to a MethodDefinition from the SampleTypeMethodsDefinition valid for the SampleType/Version 
    ''' </summary>
    <MaxRangeDecimal(12)>
    Public Property MethodDefinition As Decimal?

    ''' <summary>
    ''' Version of the MethodId 
    ''' </summary>
    <MaxRangeDecimal(12, 4)>
    Public Property MethodDefinitionVersion As Decimal?

    Public Property Sample As Decimal?

    Public Property ParameterGroup As Decimal?

    Public Property ParameterGroupNode As Decimal?

    Public Property Parameter As Decimal?

    Public Property ParameterNode As Decimal?

    Public Property Method As Decimal?

    Public Property MethodNode As Decimal?

    Public Property EventId As Decimal?

    Public Property UpfrontEventId As Decimal?

    Public Property GraceEventId As Decimal?

    ''' <summary>
    ''' custom calculation formula
    ''' </summary>
    <MaxLength(255)>
    Public Property FrequencyCustomFunction As String

#End Region

#Region "IConfigurationalDTOWithTranslations implementation"

    ''' <summary>
    ''' Translations and LocalizableProperties are not initialised here. They are Nothing until
    ''' a caller assigns a list.
    ''' </summary>
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

#End Region

End Class
