' Declares the entities that a component list task key can be filtered on, passing the mapper,
' translator and localizable property getter straight to TaskKeyConfiguration.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class ComponentListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' RndvComp is the Main entity and RndvCompAu is added beside it as the Attribute kind,
            ' so two entries are returned in this order.
            Return {GetFilterable(GetType(RndvComp), "Component", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvCompAu), "Attribute", TaskKeyEntityType.Attribute)}
        End Function
    End Class
End Namespace
