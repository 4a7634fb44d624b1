' Supplies the filterable entities for specification creation list task keys, forwarding the
' constructor collaborators to TaskKeyConfiguration.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task

    Public Class SpecCreationListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' RndvFr is the Main entity labelled "Frame" and RndvFrAu is its Attribute entity; no
            ' InfoField or Location entry is listed.
            Return {
                    GetFilterable(GetType(RndvFr), "Frame", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvFrAu), "Attribute", TaskKeyEntityType.Attribute)}
        End Function

    End Class

End Namespace
