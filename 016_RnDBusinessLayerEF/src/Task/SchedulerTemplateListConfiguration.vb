' Supplies one filterable entity for scheduler template list task keys: RndvScht as Main under the
' label "SchedulerTemplate", the same type SchedulerListConfiguration lists as "SchedulerType".
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class SchedulerTemplateListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            Return {GetFilterable(GetType(RndvScht), "SchedulerTemplate", TaskKeyEntityType.Main)}
        End Function

    End Class
End Namespace
