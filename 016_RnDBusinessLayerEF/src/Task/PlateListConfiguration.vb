' Lists the entities a plate list task key can filter by, leaving construction and all other logic
' to TaskKeyConfiguration through the passed-through mapper, translator and localizable property
' getter.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class PlateListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' Three entries, one per entity kind used here: Main for RndvPl, Attribute for
            ' RndvPlAu and InfoField for RndvPlIi; the string is the label handed to
            ' GetFilterable.
            Return {
                GetFilterable(GetType(RndvPl), "Plate", TaskKeyEntityType.Main),
                GetFilterable(GetType(RndvPlAu), "Attribute", TaskKeyEntityType.Attribute),
                GetFilterable(GetType(RndvPlIi), "InfoField", TaskKeyEntityType.InfoField)
            }
        End Function
    End Class
End Namespace
