' Builds a task key configuration for select dialogs whose filterable properties come from a
' template string instead of entity types. The factory passes the template in. In the
' AddAdditionalProperties hook, each substitution expression parsed from the template becomes one
' property of a single synthetic "selectDialog" entity.
Imports RnD.BusinessLayer.EF.TaskFilters
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators

Namespace Task

    Public Class SelectDialogConfiguration : Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter, aTemplate As String)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
            Template = aTemplate
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' No entity types are filterable here; all properties are added in
            ' AddAdditionalProperties instead.
            Return {}
        End Function

        Private Property Template As String

        Protected Overrides Sub AddAdditionalProperties(lTaskKeyConfigurationDTO As TaskKeyConfigurationDTO)
            ' The dialog is built with Nothing and used here only to parse the substitutions out
            ' of the template.
            Dim lTaskSelectDialog As New TaskSelectDialog(Nothing)
            Dim lSubstitutions As List(Of SubstitutionExpression) = lTaskSelectDialog.GetSubstitutions(Template)
            Dim lEntityFilterMetadataDTO As New EntityFilterMetadataDTO With {.EntityName = "selectDialog", .EntityDisplayName = "selectDialog", .EntityType = "selectDialog"}
            For Each lSubstitution In lSubstitutions
                ' The substitution's template text serves as both the name and the display name,
                ' and the property is flagged as localizable.
                Dim lEntityPropertyDTO As New EntityPropertyDTO With {.Localizable = True, .PropertyDisplayName = lSubstitution.Template, .PropertyName = lSubstitution.Template, .PropertyType = "selectDialog"}
                lEntityFilterMetadataDTO.Properties.Add(lEntityPropertyDTO)
            Next
            ' The entity is added even when the template yields no substitutions, leaving it with
            ' an empty property list.
            lTaskKeyConfigurationDTO.SupportedEntities.Add(lEntityFilterMetadataDTO)
        End Sub

    End Class

End Namespace
