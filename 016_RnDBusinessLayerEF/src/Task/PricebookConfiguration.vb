' Configures price book task keys: GetSupportedEntities names three filterable entities, and
' AddAdditionalProperties then appends one extra string property to the RndvPc entry of the built
' TaskKeyConfigurationDTO.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task

    Public Class PricebookConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            Return {
                    GetFilterable(GetType(RndvPc), "Price", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvPcAu), "Attribute", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvContext), "Context", TaskKeyEntityType.Main)
                }
        End Function

        Protected Overrides Sub AddAdditionalProperties(lTaskKeyConfigurationDTO As TaskKeyConfigurationDTO)
            For Each lEntity As EntityFilterMetadataDTO In lTaskKeyConfigurationDTO.SupportedEntities
                ' Matches on the short type name, for example "RndvPc" with no namespace; other
                ' entities are left untouched, and if none matches nothing is added.
                If lEntity.EntityName = GetType(RndvPc).Name Then
                    ' There is no check for an existing entry, so calling this twice on one DTO
                    ' adds PC_OBJ_DESCRIPTION twice; PropertyType holds the text "String".
                    lEntity.Properties.Add(
                        New EntityPropertyDTO() With {.PropertyName = "PC_OBJ_DESCRIPTION",
                                                    .PropertyType = GetType(String).Name,
                                                    .PropertyDisplayName = PropertyMapper.Map("PC_OBJ_DESCRIPTION"),
                                                    .Localizable = False})
                End If
            Next
        End Sub

    End Class
End Namespace
