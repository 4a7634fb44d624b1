Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model
''' <summary>
''' Individual task details - used when reading a specific task from database
''' </summary>
Public Class TaskDefinitionFullDTO
    Inherits TaskDefinitionHeaderDTO
    Implements IConfigurationalDTOWithTranslations

    ''' <summary>
    ''' Contains specific keys that this task operates on
    ''' </summary>
    Public Property TaskKeys As IEnumerable(Of TaskKeyDTO)

    ''' <summary>
    ''' All variable level translations (description, uom, unique values, ...)
    ''' </summary>
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

    ''' <summary>
    ''' Localizable properties - keys = property name, value is label to be localized
    ''' </summary>
    Public Property LocalizableProperties As List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

    ''' <summary>
    ''' Lists/List of values specified for specific task preference keys
    ''' </summary>
    Public Property Preferences As IEnumerable(Of TaskPreferenceDTO)


    ''' <summary>
    ''' Unlike Translations and LocalizableProperties, these collections are not part of
    ''' IConfigurationalDTOWithTranslations and stay Nothing until set.
    ''' </summary>
    Public Property DefaultPreferenceValues As IEnumerable(Of TaskDefaultPreferenceOptionDTO)

    Public Property Reports As IEnumerable(Of TaskReportDTO)
    ''' <summary>
    ''' Task expression
    ''' </summary>
    Public Property Expression() As String
    ''' <summary>
    ''' Same TaskPreferenceDTO shape as Preferences but held as a List and kept as a separate
    ''' collection.
    ''' </summary>
    Public Property RqClassesLayouts As List(Of TaskPreferenceDTO)
End Class
End Namespace
