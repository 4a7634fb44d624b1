' Builds the preference options offered for a layout and marks in each the display value that
' matches what is stored for it. A subclass supplies the options through GetPreferences.
' LoadConfiguration passes them to PopulateDefaultValues, which asks the preference provider for
' the stored values of all option names in one call and copies each matching DisplayValue into
' DefaultDisplayValue. PlateWellLayoutPreferenceConfiguration offers two plate-well options, while
' EmptyPreferenceConfiguration offers none.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout
    Public MustInherit Class LayoutPreferenceConfiguration
        Protected ReadOnly mLayoutProvider As ILayoutProvider
        Protected ReadOnly mPreferenceProvider As IPreferenceProvider

        ''' <summary>
        ''' Must return a DTO whose PreferenceOptions list is not Nothing, since
        ''' PopulateDefaultValues enumerates it without a check.
        ''' </summary>
        Protected MustOverride Function GetPreferences() As LayoutPreferenceConfigurationDTO

        Public Sub New(aLayoutProvider As ILayoutProvider, aPreferenceProvider As IPreferenceProvider)
            mLayoutProvider = aLayoutProvider
            mPreferenceProvider = aPreferenceProvider
        End Sub

        ''' <summary>
        ''' Both subclasses here build a new DTO on each call, so the defaults follow the values
        ''' stored at the time of the call.
        ''' </summary>
        Public Function LoadConfiguration() As LayoutPreferenceConfigurationDTO
            Return PopulateDefaultValues(GetPreferences())
        End Function

        Private Function PopulateDefaultValues(aPreferences As LayoutPreferenceConfigurationDTO) As LayoutPreferenceConfigurationDTO
            ' One provider call covers every option, and its result is read like a dictionary
            ' keyed by preference name.
            Dim lDefaultValues = mPreferenceProvider.GetPreferenceValues(aPreferences.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList)
            For Each lPreferenceOption In aPreferences.PreferenceOptions
                Dim lPersistedValue As String = Nothing
                ' For a name with no stored value lPersistedValue stays Nothing, and VB string =
                ' treats Nothing as an empty string, so it then matches only an option whose
                ' PreferenceValue is empty.
                lDefaultValues.TryGetValue(lPreferenceOption.PreferenceName, lPersistedValue)
                ' The first entry whose PreferenceValue equals the stored one wins; for example a
                ' stored "0" for plWellAllCells selects the entry built from NullableBool.False
                ' and copies that enum name as DefaultDisplayValue.
                Dim lValue = lPreferenceOption.Values.FirstOrDefault(Function(pref) pref.PreferenceValue = lPersistedValue)
                ' With no match DefaultDisplayValue keeps whatever the option already held rather
                ' than being cleared.
                If (lValue IsNot Nothing) Then
                    lPreferenceOption.DefaultDisplayValue = lValue.DisplayValue
                End If
            Next

            Return aPreferences
        End Function

    End Class

    ''' <summary>
    ''' Offers plWellAllCells, stored as "1" or "0" and shown by the NullableBool True and False
    ''' names, and plWellDisplayLayout, whose three WellVisualizationMode choices are shown by enum
    ''' name but stored as their GetDescription text.
    ''' </summary>
    Public Class PlateWellLayoutPreferenceConfiguration
        Inherits LayoutPreferenceConfiguration

        Public Sub New(aLayoutProvider As ILayoutProvider, aPreferenceProvider As IPreferenceProvider)
            MyBase.New(aLayoutProvider, aPreferenceProvider)
        End Sub

        Protected Overrides Function GetPreferences() As LayoutPreferenceConfigurationDTO
            Return New LayoutPreferenceConfigurationDTO() With {
                .PreferenceOptions = New List(Of LayoutPreferenceOptionDTO) From {
                    New LayoutPreferenceOptionDTO() With {
                        .PreferenceName = CType(Global.RnD.Common.Enums.Preferences.plWellAllCells, Global.RnD.Common.Enums.Preferences).ToString() _
                       , .Values = New List(Of PossibleLayoutPreferenceDTO) From {
                            New PossibleLayoutPreferenceDTO() _
                                    With {
                                       .DisplayValue = CType(Global.RnD.Common.Enums.NullableBool.True, Global.RnD.Common.Enums.NullableBool).ToString(),
                                       .PreferenceValue = "1"
                                    },
                            New PossibleLayoutPreferenceDTO() _
                                    With {
                                       .DisplayValue = CType(Global.RnD.Common.Enums.NullableBool.False, Global.RnD.Common.Enums.NullableBool).ToString(),
                                       .PreferenceValue = "0"
                                    }
                       }
                    },
                    New LayoutPreferenceOptionDTO() With {
                        .PreferenceName = CType(Global.RnD.Common.Enums.Preferences.plWellDisplayLayout, Global.RnD.Common.Enums.Preferences).ToString() _
                       , .Values = New List(Of PossibleLayoutPreferenceDTO) From {
                            New PossibleLayoutPreferenceDTO() _
                                    With {
                                       .DisplayValue = CType(Global.RnD.Common.Enums.WellVisualizationMode.DoseConcentration, Global.RnD.Common.Enums.WellVisualizationMode).ToString(),
                                       .PreferenceValue = CType(Global.RnD.Common.Enums.WellVisualizationMode.DoseConcentration, Global.RnD.Common.Enums.WellVisualizationMode).GetDescription()
                                    },
                            New PossibleLayoutPreferenceDTO() _
                                    With {
                                       .DisplayValue = CType(Global.RnD.Common.Enums.WellVisualizationMode.Color, Global.RnD.Common.Enums.WellVisualizationMode).ToString(),
                                       .PreferenceValue = CType(Global.RnD.Common.Enums.WellVisualizationMode.Color, Global.RnD.Common.Enums.WellVisualizationMode).GetDescription()
                                    },
                            New PossibleLayoutPreferenceDTO() _
                                    With {
                                       .DisplayValue = CType(Global.RnD.Common.Enums.WellVisualizationMode.Color_Dose, Global.RnD.Common.Enums.WellVisualizationMode).ToString(),
                                       .PreferenceValue = CType(Global.RnD.Common.Enums.WellVisualizationMode.Color_Dose, Global.RnD.Common.Enums.WellVisualizationMode).GetDescription()
                                    }
                       }
                    }
                }
            }


        End Function

    End Class

    ''' <summary>
    ''' Used for a layout without preferences: loading passes an empty name list to the provider and
    ''' returns a DTO with no options.
    ''' </summary>
    Public Class EmptyPreferenceConfiguration
        Inherits LayoutPreferenceConfiguration

        Public Sub New(aLayoutProvider As ILayoutProvider, aPreferenceProvider As IPreferenceProvider)
            MyBase.New(aLayoutProvider, aPreferenceProvider)
        End Sub

        Protected Overrides Function GetPreferences() As LayoutPreferenceConfigurationDTO
            Return New LayoutPreferenceConfigurationDTO() With {
                .PreferenceOptions = New List(Of LayoutPreferenceOptionDTO)
            }
        End Function
    End Class
End Namespace
