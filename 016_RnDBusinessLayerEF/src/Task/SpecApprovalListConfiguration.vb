' Defines what a specification approval list task key can filter on, with eleven entries, the
' longest list among these configurations. Construction only forwards the mapper, translator and
' localizable property getter to TaskKeyConfiguration, so the override below is the whole
' behaviour of the class.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task

    Public Class SpecApprovalListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' Eight entries are Main, including frame, location, both contexts, components,
            ' parameter rows and parameter cells; RndvMaterialAu and RndvSpAu are the two
            ' Attribute entries, and RndvSpIi is the only InfoField.
            Return {
                    GetFilterable(GetType(RndvSp), "Specification", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvFr), "Frame", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvLo), "Location", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvSpContext), "SpecificationContext", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvContext), "Context", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvMaterialAu), "MaterialAttribute", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvSpAu), "Attribute", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvSpIi), "InfoField", TaskKeyEntityType.InfoField),
                    GetFilterable(GetType(RndvSpIiComp), "Components", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvSpIiPpsgRow), "Parameters", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvSpIiPpsgCell), "ParameterValues", TaskKeyEntityType.Main)
                }
        End Function

    End Class
End Namespace
