' Builds the choice lists and preselected values that a task-preference screen shows. A subclass
' supplies the set of preference options through GetPreferences, building each one with the
' protected helpers: layouts of a type, active tasks of a type, active contexts, or a fixed 0/1
' checkbox pair, each turned into display/value pairs. The public Load methods match stored
' preference values against those pairs by exact string equality to mark defaults. For one user
' task preference the stored value is looked up task-level first, then general, and the user's own
' value for the task id and version becomes the current value. Which providers are usable depends
' on the constructor used.
Imports RnD.Common.Enums
Imports RnD.Security
Imports RnD.Security.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.RequestTemplate
Imports RnD.Common.Utils

Namespace Task
    ''' <summary>
    ''' Each constructor assigns only the providers it receives; the rest stay Nothing, so a
    ''' subclass must pick an overload that covers every helper and Load method it will reach.
    ''' </summary>
    Public MustInherit Class TaskPreferenceConfiguration

#Region "|   Constructor   |"

        ''' <summary>
        ''' Set only by the four- and six-parameter constructors; GetContextPreferenceOption needs
        ''' it.
        ''' </summary>
        Protected ReadOnly mContextProvider As IContextProvider
        Protected ReadOnly mLayoutProvider As ILayoutProvider
        Protected ReadOnly mTaskProvider As ITaskProvider
        Protected ReadOnly mPreferenceProvider As IPreferenceProvider
        ''' <summary>
        ''' These two are set only by the five- and six-parameter constructors, and only
        ''' LoadConfigurationForUserTaskPreference uses them.
        ''' </summary>
        Protected ReadOnly mTaskPreferenceProvider As ITaskPreferenceProvider
        Protected ReadOnly mUserTaskPreferenceProvider As IUserTaskPreferenceProvider
        Protected ReadOnly mRequestTemplate As IRequestTemplate

        Public Sub New(
                      aLayoutProvider As ILayoutProvider,
                      aTaskProvider As ITaskProvider,
                      aPreferenceProvider As IPreferenceProvider)
            mLayoutProvider = aLayoutProvider
            mTaskProvider = aTaskProvider
            mPreferenceProvider = aPreferenceProvider
        End Sub

        Public Sub New(
                      aLayoutProvider As ILayoutProvider,
                      aTaskProvider As ITaskProvider,
                      aPreferenceProvider As IPreferenceProvider,
                      aContextProvider As IContextProvider)
            mLayoutProvider = aLayoutProvider
            mTaskProvider = aTaskProvider
            mPreferenceProvider = aPreferenceProvider
            mContextProvider = aContextProvider
        End Sub

        Public Sub New(
                      aLayoutProvider As ILayoutProvider,
                      aTaskProvider As ITaskProvider,
                      aPreferenceProvider As IPreferenceProvider,
                      aTaskPreferenceProvider As ITaskPreferenceProvider,
                      aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
            mLayoutProvider = aLayoutProvider
            mTaskProvider = aTaskProvider
            mPreferenceProvider = aPreferenceProvider
            mTaskPreferenceProvider = aTaskPreferenceProvider
            mUserTaskPreferenceProvider = aUserTaskPreferenceProvider
        End Sub

        Public Sub New(
                     aLayoutProvider As ILayoutProvider,
                     aTaskProvider As ITaskProvider,
                     aPreferenceProvider As IPreferenceProvider,
                     aTaskPreferenceProvider As ITaskPreferenceProvider,
                     aUserTaskPreferenceProvider As IUserTaskPreferenceProvider,
                     aContextProvider As IContextProvider)
            mLayoutProvider = aLayoutProvider
            mTaskProvider = aTaskProvider
            mPreferenceProvider = aPreferenceProvider
            mTaskPreferenceProvider = aTaskPreferenceProvider
            mUserTaskPreferenceProvider = aUserTaskPreferenceProvider
            mContextProvider = aContextProvider
        End Sub

#End Region

#Region "|   Protected methods   |"

        ''' <summary>
        ''' GetPreferencesForUserTaskPref removes entries from the returned PreferenceOptions list
        ''' in place, so each call must return a new object for later loads to still see the full
        ''' set.
        ''' </summary>
        Protected MustOverride Function GetPreferences() As TaskPreferenceConfigurationDTO


        ''' <summary>
        ''' Each layout of the type becomes one choice: its short description is shown and its ID,
        ''' as a string, is what gets stored and later compared with saved preference values.
        ''' </summary>
        Protected Function GetLayoutPreferenceOption(aPreferenceName As String, aLayoutType As LayoutType) As TaskPreferenceOptionDTO

            Dim layoutList = mLayoutProvider.GetLayoutsByType(aLayoutType)

            Return New TaskPreferenceOptionDTO With
                {
                    .PreferenceName = aPreferenceName,
                    .Values = layoutList.Select(
                                Function(layout)
                                    Return New PossibleTaskPreferenceDTO With
                                        {
                                            .DisplayValue = layout.ShortDescription,
                                            .PreferenceValue = layout.ID.ToString()
                                        }
                                End Function).ToList()
                }
        End Function

        ''' <summary>
        ''' Only active tasks of the given type are offered, shown by short description and stored
        ''' by ID string, the same shape as layout options.
        ''' </summary>
        Protected Function GetTaskPreferenceOption(aPreferenceName As String, aTaskType As String) As TaskPreferenceOptionDTO

            Dim taskList = mTaskProvider.GetActiveTasksForTaskType(aTaskType)

            Return New TaskPreferenceOptionDTO With
                {
                    .PreferenceName = aPreferenceName,
                    .Values = taskList.Select(
                                Function(task)
                                    Return New PossibleTaskPreferenceDTO With
                                        {
                                            .DisplayValue = task.ShortDescription,
                                            .PreferenceValue = task.ID.ToString()
                                        }
                                End Function).ToList()
                }
        End Function

        ''' <summary>
        ''' Select-dialog preferences are an on/off setting, so they reuse the checkbox option
        ''' rather than a provider-backed list.
        ''' </summary>
        Protected Function GetSelectDialogPreferenceOption(aPreferenceName As String) As TaskPreferenceOptionDTO
            Return GetPreferenceCheckBoxPossibleValues(aPreferenceName)
        End Function

        ''' <summary>
        ''' The display text equals the stored value, so a saved "1" sets DefaultDisplayValue to
        ''' "1". Only this helper sets DisplayType; the others leave it unset.
        ''' </summary>
        Protected Function GetPreferenceCheckBoxPossibleValues(aPreferenceName As String) As TaskPreferenceOptionDTO
            Dim preferencePossibleValues As New List(Of PossibleTaskPreferenceDTO)
            preferencePossibleValues.Add(New PossibleTaskPreferenceDTO With
                                                {
                                                 .DisplayValue = "0",
                                                 .PreferenceValue = "0"
                                                })
            preferencePossibleValues.Add(New PossibleTaskPreferenceDTO With
                                                {
                                                 .DisplayValue = "1",
                                                 .PreferenceValue = "1"
                                                })
            Return New TaskPreferenceOptionDTO With
                {
                    .PreferenceName = aPreferenceName,
                    .Values = preferencePossibleValues,
                    .DisplayType = "checkBox"
                }
        End Function

        ''' <summary>
        ''' Contexts are shown by Description rather than ShortDescription, and stored by ID string.
        ''' </summary>
        Protected Function GetContextPreferenceOption(aPreferenceName As String) As TaskPreferenceOptionDTO

            Dim contextList = mContextProvider.GetActiveContexts()

            Return New TaskPreferenceOptionDTO With
            {
                .PreferenceName = aPreferenceName,
                .Values = contextList.Select(
                            Function(context)
                                Return New PossibleTaskPreferenceDTO With
                                    {
                                        .DisplayValue = context.Description,
                                        .PreferenceValue = context.ID.ToString()
                                    }
                            End Function).ToList()
            }
        End Function

#End Region

#Region "|   Public methods   |"

        ''' <summary>
        ''' Returns every option from the subclass, with DefaultDisplayValue filled only where a
        ''' saved value matches one of its choices.
        ''' </summary>
        Public Function LoadConfiguration() As TaskPreferenceConfigurationDTO
            Return PopulateDefaultValues(GetPreferences())
        End Function

        ''' <summary>
        ''' Produces only name/display pairs; a preference with no saved value, or one matching none
        ''' of its choices, is left out of the list.
        ''' </summary>
        Public Function LoadDefaultConfiguration() As List(Of TaskDefaultPreferenceOptionDTO)
            Return PopulateDefaultPreferenceValues(GetPreferences())
        End Function

        ''' <summary>
        ''' Narrows the subclass options to the one requested name, then resolves its default from
        ''' task or general values and its current value from the user's value for this task
        ''' version.
        ''' </summary>
        Public Function LoadConfigurationForUserTaskPreference(aPrefName As String, aTaskId As Decimal, aTaskVersion As Decimal) As UserTaskPreferenceConfigurationDTO
            Return PopulateDefaultValuesForUserTaskPref(GetPreferencesForUserTaskPref(aPrefName), aTaskId, aTaskVersion, aPrefName)
        End Function

        Private Function GetPreferencesForUserTaskPref(aPrefName As String) As TaskPreferenceConfigurationDTO
            Dim preferenceConfig = GetPreferences()
            ' Captured before the RemoveAll below, which would otherwise discard it; it is Nothing
            ' if the subclass defines no acLayout option.
            Dim acLayout = preferenceConfig.PreferenceOptions.FirstOrDefault(Function(x) x.PreferenceName = Preferences.acLayout.ToString())
            preferenceConfig.PreferenceOptions.RemoveAll(Function(x) x.PreferenceName <> aPrefName)
            ' A name such as "listRqLy5" that matches no option borrows the acLayout option's
            ' choices, so the list becomes just that option, still under the acLayout name.
            If Not preferenceConfig.PreferenceOptions.Any() AndAlso aPrefName.Contains("listRqLy") Then
                preferenceConfig.PreferenceOptions.Add(acLayout)
            End If
            Return preferenceConfig
        End Function


        Private Function PopulateDefaultValues(aPreferences As TaskPreferenceConfigurationDTO) As TaskPreferenceConfigurationDTO
            ' One batched lookup for all option names; the result is read as a dictionary keyed by
            ' preference name.
            Dim preferencesValues = mPreferenceProvider.GetPreferenceValues(aPreferences.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList())

            For Each preferenceOption As TaskPreferenceOptionDTO In aPreferences.PreferenceOptions
                Dim preferenceValue As String = Nothing
                ' A missing name leaves preferenceValue as Nothing, which matches no ID-based or
                ' 0/1 choice, so DefaultDisplayValue keeps whatever it had.
                preferencesValues.TryGetValue(preferenceOption.PreferenceName, preferenceValue)
                Dim preferenceDefaultValue = preferenceOption.Values.FirstOrDefault(Function(pref) pref.PreferenceValue = preferenceValue)
                If preferenceDefaultValue IsNot Nothing Then
                    preferenceOption.DefaultDisplayValue = preferenceDefaultValue.DisplayValue
                End If
            Next

            Return aPreferences
        End Function

        Private Function PopulateDefaultPreferenceValues(aPreferences As TaskPreferenceConfigurationDTO) As List(Of TaskDefaultPreferenceOptionDTO)
            Dim defaultConfig As New List(Of TaskDefaultPreferenceOptionDTO)
            Dim preferencesValues = mPreferenceProvider.GetPreferenceValues(aPreferences.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList())

            For Each preferenceOption As TaskPreferenceOptionDTO In aPreferences.PreferenceOptions
                Dim preferenceValue As String = Nothing
                preferencesValues.TryGetValue(preferenceOption.PreferenceName, preferenceValue)

                ' Same matching as PopulateDefaultValues, but the result goes into a separate flat
                ' list instead of onto the option.
                Dim preferenceDefaultValue = preferenceOption.Values.FirstOrDefault(Function(pref) pref.PreferenceValue = preferenceValue)
                If preferenceDefaultValue IsNot Nothing Then
                    defaultConfig.Add(New TaskDefaultPreferenceOptionDTO(preferenceOption.PreferenceName, preferenceDefaultValue.DisplayValue))
                End If
            Next
            Return defaultConfig
        End Function

        ''' <summary>
        ''' Always returns exactly one option, initially named aPrefName even when its choices came
        ''' from acLayout.
        ''' </summary>
        Private Function PopulateDefaultValuesForUserTaskPref(aPreferences As TaskPreferenceConfigurationDTO, aTaskId As Decimal, aTaskVersion As Decimal, aPrefName As String) As UserTaskPreferenceConfigurationDTO
            Dim modelConfig As UserTaskPreferenceConfigurationDTO = New UserTaskPreferenceConfigurationDTO()

            modelConfig.PreferenceOptions = New List(Of UserTaskPreferenceOptionDTO)

            Dim preferenceOption As UserTaskPreferenceOptionDTO = New UserTaskPreferenceOptionDTO()
            preferenceOption.PreferenceName = aPrefName
            ' If no option survived the filtering (unknown name without "listRqLy", or no acLayout
            ' option), FirstOrDefault yields Nothing and reading Values throws.
            preferenceOption.Values = aPreferences.PreferenceOptions.FirstOrDefault().Values

            modelConfig.PreferenceOptions.Add(preferenceOption)

            ' Task-specific values for aTaskId take priority; general preference values are used
            ' only when the task has none for this name.
            Dim preferencesValues = mTaskPreferenceProvider.GetPreferenceValues(modelConfig.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList(), aTaskId)
            If preferencesValues.Count < 1 Then preferencesValues = mPreferenceProvider.GetPreferenceValues(modelConfig.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList())
            ' For a "listRqLy" name with nothing stored, the option is renamed to the first
            ' option's name, which is acLayout after the substitution above, and both lookups are
            ' repeated under that name. The returned option then carries the acLayout name, not
            ' aPrefName.
            If preferencesValues.Count < 1 AndAlso aPrefName.Contains("listRqLy") Then
                Dim acLayoutName = aPreferences.PreferenceOptions.FirstOrDefault().PreferenceName
                preferenceOption.PreferenceName = acLayoutName
                preferencesValues = mTaskPreferenceProvider.GetPreferenceValues(modelConfig.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList(), aTaskId)
                If preferencesValues.Count < 1 Then preferencesValues = mPreferenceProvider.GetPreferenceValues(modelConfig.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList())
            End If
            ' User-level values are keyed by both task id and version and are read under the name
            ' after any rename above.
            Dim preferencesValuesActive = mUserTaskPreferenceProvider.GetPreferenceValues(modelConfig.PreferenceOptions.Select(Function(x) x.PreferenceName).ToList(), aTaskId, aTaskVersion)
            ' This is the same object as preferenceOption, so the updates below change the
            ' returned configuration directly.
            Dim selectedPreference = modelConfig.PreferenceOptions.FirstOrDefault

            Dim preferenceValue As String = Nothing
            Dim preferenceValueActive As String = Nothing

            ' The default and the current value come from separate lookups; either one can be set
            ' while the other stays empty.
            preferencesValues.TryGetValue(selectedPreference.PreferenceName, preferenceValue)

            Dim preferenceDefaultValue = selectedPreference.Values.FirstOrDefault(Function(pref) pref.PreferenceValue = preferenceValue)
            If preferenceDefaultValue IsNot Nothing Then
                selectedPreference.DefaultDisplayValue = preferenceDefaultValue.DisplayValue
            End If

            preferencesValuesActive.TryGetValue(selectedPreference.PreferenceName, preferenceValueActive)
            Dim preferenceCurrentValue = selectedPreference.Values.FirstOrDefault(Function(pref) pref.PreferenceValue = preferenceValueActive)

            If preferenceCurrentValue IsNot Nothing Then
                ' Unlike DefaultDisplayValue, CurrentValue holds the stored value (for example a
                ' layout ID string), not its display text.
                selectedPreference.CurrentValue = preferenceCurrentValue.PreferenceValue
            End If

            Return modelConfig
        End Function

#End Region

    End Class

End Namespace
