' Supplies the filterable entities for the workflow list task type. Its three collaborators go
' straight to the base configuration, and this class only chooses which entity types are offered.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF

Namespace Task

    Public Class WorkflowListConfiguration : Inherits TaskKeyConfiguration

        Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
            MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
        End Sub

        ''' <summary>
        ''' There are two entries: RndvWf as the main entity labelled "Workflow", and RndvWfAu
        ''' labelled "Attribute" with the attribute entity kind.
        ''' </summary>
        Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
            Return {
                GetFilterable(GetType(RndvWf), "Workflow", TaskKeyEntityType.Main),
                GetFilterable(GetType(RndvWfAu), "Attribute", TaskKeyEntityType.Attribute)
            }
        End Function

    End Class

End Namespace
