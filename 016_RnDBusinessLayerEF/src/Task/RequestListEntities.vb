' Declares the entities a request list task key can filter on; TaskKeyConfiguration gets the three
' constructor collaborators unchanged and works from this list.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class RequestListEntities
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' Seven entries: RequestRecord is Main, RndvRqAu is Attribute, RndvRqIi is InfoField
            ' and RndvRqLo is Location, while the components, parameters and parameter values
            ' entries are tagged Main too, so the kind alone does not single out the request
            ' itself.
            Return {
                    GetFilterable(GetType(RequestRecord), "Request", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvRqAu), "Attribute", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvRqIi), "InfoField", TaskKeyEntityType.InfoField),
                    GetFilterable(GetType(RndvRqLo), "Location", TaskKeyEntityType.Location),
                    GetFilterable(GetType(RndvFmRolledupComp), "Components", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvRqIiPpsgRow), "Parameters", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvRqIiPpsgCell), "ParameterValues", TaskKeyEntityType.Main)
                }
        End Function

    End Class
End Namespace
