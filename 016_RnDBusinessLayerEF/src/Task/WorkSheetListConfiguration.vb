' Lists the filterable entities for worksheet list task keys; the constructor only forwards its
' three collaborators to TaskKeyConfiguration.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class WorkSheetListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            ' One entry per kind used here: RndvWs as Main, RndvWsAu as Attribute and RndvWsIi as
            ' InfoField, in that order.
            Return {
                    GetFilterable(GetType(RndvWs), "Worksheet", TaskKeyEntityType.Main),
                    GetFilterable(GetType(RndvWsAu), "Attribute", TaskKeyEntityType.Attribute),
                    GetFilterable(GetType(RndvWsIi), "InfoField", TaskKeyEntityType.InfoField)
                }
        End Function
    End Class
End Namespace
