' Lists the entities that scheduler event list task keys can be filtered on; everything else is
' inherited from TaskKeyConfiguration.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class SchedulerEventListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' RndvSchEv is Main and RndvIe is the InfoField entity, labelled "InfoField".
            Return {GetFilterable(GetType(RndvSchEv), "SchedulerEvent", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvIe), "InfoField", TaskKeyEntityType.InfoField)}
        End Function
    End Class
End Namespace
