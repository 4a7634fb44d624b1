' Task preference configuration that offers no options. Both constructors hand their providers
' straight to TaskPreferenceConfiguration, and GetPreferences returns a configuration with an
' empty option list.
Imports RnD.BusinessLayer.EF.Task
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Task

  Public Class EmptyPreferenceConfiguration
    Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub
    ''' <summary>
    ''' An empty list rather than Nothing lets callers enumerate PreferenceOptions without a null
    ''' check and get zero items.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO With {
        .PreferenceOptions = New List(Of TaskPreferenceOptionDTO)
        }
    End Function
  End Class
End Namespace
