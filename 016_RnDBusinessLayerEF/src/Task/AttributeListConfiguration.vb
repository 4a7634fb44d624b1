' Configures task key filter metadata for one entity: the three collaborators go unchanged to
' TaskKeyConfiguration, and RndvAu is reported as the sole supported entity, labelled "Attribute"
' and typed as Main.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Task
    Public Class AttributeListConfiguration
        Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            Return {GetFilterable(GetType(RndvAu), "Attribute", TaskKeyEntityType.Main)}
        End Function
    End Class
End Namespace
