' Extends the equipment type header with its linked equipment entries and translation data,
' exposing Translations and LocalizableProperties through IConfigurationalDTOWithTranslations for
' translation handling.
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Utilities

Namespace Model
Public Class EquipmentTypeFullDTO
    Inherits EquipmentTypeHeaderDTO
    Implements IConfigurationalDTOWithTranslations

    Public Property Equipments As IEnumerable(Of EquipmentTypeLinkDTO)
    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
End Class
End Namespace
