' Supplies the filterable entities for plate creation list task keys; everything except the entity
' list comes from TaskKeyConfiguration, which receives the three constructor collaborators as they
' are.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class PlateCreationListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' Two entries: RndvPlt as Main under the label "PlateType", and RndvPltAu as the
            ' Attribute entity.
            Return {
                    GetFilterable(GetType(RndvPlt), "PlateType", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvPltAu), "Attribute", TaskKeyEntityType.Attribute)}
        End Function

    End Class

End Namespace
