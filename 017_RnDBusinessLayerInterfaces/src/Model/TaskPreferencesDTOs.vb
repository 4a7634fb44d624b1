' These classes describe task preference options: a name, a default display value, the possible
' values and a display type. UserTaskPreferenceOptionDTO extends an option with the user's current
' value. The configuration classes wrap lists of options, and those lists stay Nothing until they
' are assigned.
Imports System.Collections.Generic

Namespace Model
  Public Class TaskPreferenceConfigurationDTO

    Public Property PreferenceOptions As List(Of TaskPreferenceOptionDTO)

  End Class

  Public Class UserTaskPreferenceConfigurationDTO

    Public Property PreferenceOptions As List(Of UserTaskPreferenceOptionDTO)

  End Class

  Public Class TaskPreferenceOptionDTO

    Public Property PreferenceName As String

    Public Property DefaultDisplayValue As String

    Public Property Values As List(Of PossibleTaskPreferenceDTO)

    ''' <summary>
    ''' An option whose display type is never set is shown as "dropDown".
    ''' </summary>
    Public Property DisplayType As String = "dropDown"
  End Class

  Public Class TaskDefaultPreferenceOptionDTO

    Public Property PreferenceName As String

    Public Property DefaultDisplayValue As String

    ''' <summary>
    ''' Without a parameterless constructor, every instance must be created with both values.
    ''' </summary>
    Public Sub New(aPreferenceName As String, aDefaultDisplayValue As String)
      PreferenceName = aPreferenceName
      DefaultDisplayValue = aDefaultDisplayValue
    End Sub

  End Class

  Public Class UserTaskPreferenceOptionDTO
    Inherits TaskPreferenceOptionDTO

    Public Property CurrentValue As String

  End Class

  Public Class PossibleTaskPreferenceDTO


    Public Property DisplayValue As String
    Public Property PreferenceValue As String

  End Class
End Namespace
