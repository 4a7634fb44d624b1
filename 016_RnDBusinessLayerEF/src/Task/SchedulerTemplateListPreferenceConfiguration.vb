' Task preference configuration that offers a single layout option for the scheduler template
' list. GetPreferences gets it from the base class's GetLayoutPreferenceOption and ties it to
' LayoutType.SchedulerTemplateList. Both constructors pass their providers unchanged to
' TaskPreferenceConfiguration.
Imports RnD.BusinessLayer.EF.Task
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Task

  Public Class SchedulerTemplateListPreferenceConfiguration
    Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    ''' <summary>
    ''' This form also takes the task preference and user task preference providers. It forwards
    ''' them to the matching base constructor, which decides how they are used.
    ''' </summary>
    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' The option key is the name of Preferences.schtlistLy, so renaming that member
    ''' changes the key text.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      ' The layout type here is SchedulerTemplateList, not the SchedulerList used by the scheduler
      ' list configuration, so the two keep separate layout options.
      Return New TaskPreferenceConfigurationDTO With {
        .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
          GetLayoutPreferenceOption(Preferences.schtlistLy.ToString(), LayoutType.SchedulerTemplateList)
        }
      }
    End Function

  End Class
End Namespace
