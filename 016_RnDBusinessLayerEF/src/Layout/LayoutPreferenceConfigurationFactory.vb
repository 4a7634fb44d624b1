' Picks the preference configuration for a layout named by string and gives it the layout and
' preference providers; only the plate-well layout has its own class, and every other name,
' including Nothing, gets an empty configuration.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums

Namespace Layout
    Public Class LayoutPreferenceConfigurationFactory
        Public Shared Function GetLayoutConfiguration(aLayoutType As String,
                                                      aLayoutProvider As ILayoutProvider,
                                                      aPreferenceProvider As IPreferenceProvider) As LayoutPreferenceConfiguration
            Select Case aLayoutType
                ' Compares against the enum member's name text, so the caller must pass the name
                ' "PlateWell" rather than a description or number.
                Case LayoutType.PlateWell.ToString
                    Return New PlateWellLayoutPreferenceConfiguration(aLayoutProvider, aPreferenceProvider)

                Case Else
                    Return New EmptyPreferenceConfiguration(aLayoutProvider, aPreferenceProvider)
            End Select
        End Function
    End Class
End Namespace
