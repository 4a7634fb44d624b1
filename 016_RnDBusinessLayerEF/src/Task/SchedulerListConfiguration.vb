' Names the filterable entities for scheduler list task keys and forwards its three collaborators
' to TaskKeyConfiguration unchanged.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class SchedulerListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' RndvScht appears as a second Main entity labelled "SchedulerType", and the attribute
            ' entry uses the plural label "Attributes", unlike the "Attribute" label used in the
            ' other configurations.
            Return {
                    GetFilterable(GetType(RndvSch), "Scheduler", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvSchAu), "Attributes", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvScht), "SchedulerType", TaskKeyEntityType.Main)}
        End Function
    End Class
End Namespace
