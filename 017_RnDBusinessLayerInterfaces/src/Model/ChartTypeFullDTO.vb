' Extends the chart type header with attributes, access rights, styles and translation data.
' Translations and LocalizableProperties satisfy IConfigurationalDTOWithTranslations.
' EvaluateNestedTypes converts the possibly deferred Attributes and Styles sequences into lists.
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model
    <HasUpshotModel("Validation.ChartType")>
    Public Class ChartTypeFullDTO
        Inherits ChartTypeHeaderDTO
        Implements IConfigurationalDTOWithTranslations
        Implements IEnumeratorEvaluator


        Public Property Attributes As IEnumerable(Of AttributeDTO)
        <PreventCustomExport>
        Public Property AccessRights As List(Of AccessRightDTO)
        Public Property Styles As IEnumerable(Of StyleDto)
        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations
        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If
            ' Each sequence is checked on its own, so a Nothing Styles stays Nothing while
            ' Attributes is still converted.
            If Styles IsNot Nothing Then
                Styles = Styles.ToList()
            End If
        End Sub

    End Class
End Namespace
