' Supplies the filterable entities for sample creation list task keys, passing the mapper,
' translator and localizable property getter unchanged to TaskKeyConfiguration.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class SampleCreationListEntities
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' SampleTypeRecord is the Main entity, with RndvStAu as Attribute and RndvStLo as
            ' Location, three entries in all.
            Return {
                    GetFilterable(GetType(SampleTypeRecord), "SampleType", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvStAu), "Attribute", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvStLo), "Location", TaskKeyEntityType.Location)}
        End Function

    End Class

End Namespace
