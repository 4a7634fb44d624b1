' Extends the frame info profile header with child attributes and the translation data that
' IConfigurationalDTOWithTranslations requires. It holds no logic of its own, and each list stays
' Nothing until a caller assigns it.
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Namespace Belmebex.Model
Public Class FrameInfoProfileFullDTO : Inherits FrameInfoProfileHeaderDTO
    Implements IConfigurationalDTOWithTranslations

    <ChildObject()>
    Public Property Attributes As IEnumerable(Of AttributeDTO)

    Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
    Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

End Class


End Namespace
