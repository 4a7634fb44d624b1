' Extends the workflow template info profile header with child attributes and translation data. It
' implements the translations interface so that the texts can be localized alongside the header
' fields.
Imports RnD.Common
Imports RnD.Common.Attributes
Imports System.ComponentModel.DataAnnotations

Public Class WorkflowTemplateInfoProfileFullDTO
    Inherits WorkflowTemplateInfoProfileHeaderDTO
    Implements Model.Interfaces.IConfigurationalDTOWithTranslations

    ''' <summary>
    ''' The attributes that belong to this object.
    ''' </summary>
    <ChildObject>
    Public Property Attributes As IEnumerable(Of Model.AttributeDTO)

    Public Property Translations As List(Of Model.TranslationDTO) Implements Model.Interfaces.IConfigurationalDTOWithTranslations.Translations

    Public Property LocalizableProperties As List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements Model.Interfaces.IConfigurationalDTOWithTranslations.LocalizableProperties

End Class
