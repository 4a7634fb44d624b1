' Carries one language's localized values: a LanguageId plus a list of string key-value pairs,
' exposed through ITranslation.
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model

Public Class TranslationDTO
    Inherits BaseDTO
    Implements ITranslation

    Public Property LanguageId As Decimal Implements ITranslation.LanguageId
    Public Property LocalizedProperties As System.Collections.Generic.List(Of RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements ITranslation.LocalizedProperties
End Class
End Namespace
