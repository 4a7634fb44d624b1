' Full status record for configuration use: it adds modification and history flags to
' StatusTypeDTO and, through IConfigurationalDTOWithTranslations, carries localizable property
' pairs and their translations.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities

Namespace Model
    Public Class StatusDTO : Inherits StatusTypeDTO : Implements IConfigurationalDTOWithTranslations

        Public Property SsAllowModify As AllowModify
        Public Property LogHistory As NullableBool

        ''' <summary>
        ''' Neither list has an initializer, so both start as Nothing and must be assigned before
        ''' items are added.
        ''' </summary>
        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

    End Class
End Namespace
