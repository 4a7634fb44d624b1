' Extends the event template header with access rights, styles and attributes. It also carries the
' translation list and localizable key-value pairs that the translations interface requires.
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Utilities

Namespace Model

Public Class EventTemplateFullDTO
    Inherits EventTemplateHeaderDTO
    Implements IConfigurationalDTOWithTranslations

    ''' <summary>
    ''' PreventCustomExport marks the access-rights list for exclusion from custom exports.
    ''' </summary>
    <PreventCustomExport>
    Public Property AccessRights As List(Of AccessRightDTO)
    Public Property Styles As IEnumerable(Of StyleDto)
    Public Property Attributes As IEnumerable(Of AttributeDTO)

    Public Property Translations As List(Of TranslationDTO) _
        Implements IConfigurationalDTOWithTranslations.Translations

    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) _
        Implements IConfigurationalDTOWithTranslations.LocalizableProperties

End Class
End Namespace
