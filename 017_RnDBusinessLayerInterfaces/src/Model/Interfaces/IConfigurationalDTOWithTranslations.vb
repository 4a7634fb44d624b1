' Marks a base DTO that carries a list of translation records plus its localizable properties as
' string key-value pairs.
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities

Namespace Model.Interfaces

    Public Interface IConfigurationalDTOWithTranslations
        Inherits IBaseDTO


#Region "Properties"

        Property Translations() As List(Of TranslationDTO)

        Property LocalizableProperties() As List(Of CustomKeyValuePair(Of String, String))

#End Region

    End Interface

End Namespace
