' Declares the entities that worksheet creation list task keys can filter on, handing the mapper,
' translator and localizable property getter to TaskKeyConfiguration unchanged.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class WorkSheetCreationListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' RndvWt is Main under the label "WorksheetType", and RndvWtAu is the Attribute
            ' entity.
            Return {
                    GetFilterable(GetType(RndvWt), "WorksheetType", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvWtAu), "Attribute", TaskKeyEntityType.Attribute)
                }
        End Function

    End Class
End Namespace
