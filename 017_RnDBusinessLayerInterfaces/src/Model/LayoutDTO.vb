' Data-transfer shapes for layouts: a full layout that adds detail rows, BOM header detail rows,
' preferences and translation data to the inherited header fields, and a type record pairing a
' description with a LayoutType value.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Utilities

Imports Newtonsoft.Json

Namespace Model
Public Class LayoutFullDTO
    Inherits LayoutHeaderDTO
    Implements Interfaces.IConfigurationalDTOWithTranslations
    Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)
    Public Property BomHeaderLayoutDetails As IEnumerable(Of BomHeaderLayoutDetailDTO)
    ''' <summary>
    ''' Translations and LocalizableProperties satisfy IConfigurationalDTOWithTranslations, so code
    ''' working through that interface reads and writes these two lists.
    ''' </summary>
    Public Property Translations As List(Of TranslationDTO) Implements Interfaces.IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements Interfaces.IConfigurationalDTOWithTranslations.LocalizableProperties
    Public Property Preferences As List(Of LayoutPreferenceDTO)
End Class
Public Class LayoutTypeDTO
    Inherits RnD.Common.Interfaces.BaseDTO
    Public Property Description As String
    Public Property LayoutType As LayoutType
End Class
End Namespace
