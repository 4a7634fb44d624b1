' Two factories turn a task type key into a new TaskPreferenceConfiguration subclass instance,
' choosing the class from the key. The first builds each configuration from the layout, task and
' general preference providers. The second passes the task preference and user task preference
' providers as well. Keys with no explicit case go through suffix rules: a key ending in "list"
' gets the request list configuration, one ending in "create" gets the request creation
' configuration, and anything else gets the empty configuration. Neither factory keeps state, so
' each call returns a fresh object that the caller owns.
Namespace Task

''' <summary>
''' Factory that builds configurations from the layout, task and general preference providers only.
''' </summary>
Public Class TaskPreferenceConfigurationFactory

    ''' <summary>
    ''' The result is never Nothing, because each Case and each fallback branch assigns a new
    ''' instance. aContextProvider is used only for the "sclist" key and is ignored for every other
    ''' key.
    ''' </summary>
    Public Shared Function GetTaskKeyConfiguration(ByVal aTaskType As String, ByVal aLayoutProvider As ILayoutProvider,
                                              ByVal aTaskProvider As ITaskProvider, ByVal aPreferenceProvider As IPreferenceProvider, ByVal aContextProvider As IContextProvider) As TaskPreferenceConfiguration
        Dim wConfiguration As TaskPreferenceConfiguration
        ' Explicit keys are tested before the Case Else suffix rules. For example, "sclist" gets
        ' the sample list configuration and "schevlist" gets the empty configuration, instead of
        ' the request list fallback that their "list" ending would otherwise select.
        Select Case aTaskType

            Case "chlist"
                'Chart
                wConfiguration = New ChartListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "eqlist"
                'Equipment
                wConfiguration = New EquipmentListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "dclist"
                'Documentation
                wConfiguration = New DocumentListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "framelist"
                'Frame
                wConfiguration = New FrameListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "iplist"
                'Info Profile
                wConfiguration = New InfoProfileListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "materiallist"
                'Material
                wConfiguration = New MaterialListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "melist"
                'Methods
                wConfiguration = New MethodListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "rqlist"
                'Request
                wConfiguration = New RequestListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "rqcreate"
                'Request creation/edition page
                wConfiguration = New RequestCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "sccreate"
                'Sample
                wConfiguration = New SampleCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            ' Sample list is the only configuration that receives aContextProvider. Changing its
            ' constructor affects only this branch.
            Case "sclist"
                'Sample
                wConfiguration = New SampleListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aContextProvider)
            ' "speclist" and "specapproval" build the same SpecificationPreferenceConfiguration
            ' class, so the two task types share one configuration shape.
            Case "speclist"
                'Specification
                wConfiguration = New SpecificationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "specapproval"
                'Specification approval
                wConfiguration = New SpecificationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "speccreate"
                'Specification creation/duplication
                wConfiguration = New SpecificationCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "wslist"
                'Worksheet
                wConfiguration = New WorksheetListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "wscreate"
                'Worksheet creation/edit
                wConfiguration = New WorksheetCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "complist"
                'Components
                wConfiguration = New ComponentListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "aulist"
                'Attributes
                wConfiguration = New AttributeListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "schlist"
                'Schedules
                wConfiguration = New SchedulerListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "schtlist"
                'Schedule templates
                wConfiguration = New SchedulerTemplateListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "palist"
                'Parameters
                wConfiguration = New ParameterListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "pclist"
                'Pricebooks
                wConfiguration = New PricebookPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "selectDialog"
                'Select dialog
                wConfiguration = New SelectDialogPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "wflist"
                'Workflows
                wConfiguration = New WorkflowListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "pllist"
                'Plates
                wConfiguration = New PlateListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case "plcreate"
                'Plate creation/edit
                wConfiguration = New PlateCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            ' Scheduler events need an explicit case. Without it, the "list" suffix would send
            ' them to RequestListPreferenceConfiguration.
            Case "schevlist"
                'SchedulerEvents
                wConfiguration = New EmptyPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            ' A Nothing key also lands here, because Visual Basic treats Nothing as equal to "" in
            ' string comparison. That keeps Nothing away from the EndsWith calls below, which
            ' would throw on a null reference.
            Case ""
                wConfiguration = New EmptyPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
            Case Else
                ' Unknown list keys such as "xyzlist" fall back to the request list configuration.
                ' A key that ends in both "list" and "create" cannot exist, so the order of these
                ' two tests only matters for readability.
                If aTaskType.EndsWith("list") Then
                    wConfiguration = New RequestListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
                ElseIf aTaskType.EndsWith("create") Then
                    'Approximate the most relevant list type based on the create task type.
                    Dim wListType As String = aTaskType.Remove(aTaskType.Length - 6) & "list"
                    ' Only this fallback passes a derived list type as a fourth argument. The
                    ' explicit "rqcreate" case uses the three-argument constructor.
                    wConfiguration = New RequestCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, wListType)
                Else
                    ' Any key without a known suffix gets the empty configuration rather than
                    ' Nothing, so callers need no null check.
                    wConfiguration = New EmptyPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider)
                End If
        End Select

        ' wConfiguration is definitely assigned here, because every Select branch and every If
        ' branch sets it.
        Return wConfiguration
    End Function

End Class

''' <summary>
''' Factory for user-level preferences. It mirrors the key mapping above and forwards the task
''' preference and user task preference providers to every constructor.
''' </summary>
Public Class UserTaskPreferenceConfigurationFactory

    ''' <summary>
    ''' Every path builds a new configuration, so the result is never Nothing. This factory has no
    ''' cases for "speccreate" or "selectDialog". "speccreate" goes to the create
    ''' fallback, and "selectDialog" to the empty configuration.
    ''' </summary>
    Public Shared Function GetTaskKeyConfiguration(ByVal aTaskType As String, ByVal aLayoutProvider As ILayoutProvider,
                                              ByVal aTaskProvider As ITaskProvider, ByVal aPreferenceProvider As IPreferenceProvider,
                                              ByVal aTaskPreferenceProvider As ITaskPreferenceProvider, ByVal userTaskPreferenceProvider As IUserTaskPreferenceProvider, ByVal aContextProvider As IContextProvider) As TaskPreferenceConfiguration
        ' Assigned on every branch below before it is returned.
        Dim wConfiguration As TaskPreferenceConfiguration
        ' Explicit keys are matched before the suffix fallbacks in Case Else, the same as in the
        ' first factory, so keys like "schevlist" escape the "list" rule.
        Select Case aTaskType

            Case "chlist"
                'Chart
                wConfiguration = New ChartListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "eqlist"
                'Equipment
                wConfiguration = New EquipmentListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "dclist"
                'Documentation
                wConfiguration = New DocumentListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "framelist"
                'Frame
                wConfiguration = New FrameListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "iplist"
                'Info Profile
                wConfiguration = New InfoProfileListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "materiallist"
                'Material
                wConfiguration = New MaterialListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "melist"
                'Methods
                wConfiguration = New MethodListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "rqlist"
                'Request
                wConfiguration = New RequestListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "rqcreate"
                'Request
                wConfiguration = New RequestCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "sccreate"
                'Sample
                wConfiguration = New SampleCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            ' As in the first factory, only the sample list configuration receives
            ' aContextProvider, appended after the two user-level providers.
            Case "sclist"
                'Sample
                wConfiguration = New SampleListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider, aContextProvider)
            Case "speclist"
                'Specification
                wConfiguration = New SpecificationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            ' Approval reuses the specification list configuration class, with the same providers
            ' as "speclist".
            Case "specapproval"
                'Specification approval
                wConfiguration = New SpecificationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "wslist"
                'Worksheet
                wConfiguration = New WorksheetListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "wscreate"
                'Worksheet creation/edit
                wConfiguration = New WorksheetCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "pllist"
                'Plates
                wConfiguration = New PlateListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "plcreate"
                'Plate creation/edit
                wConfiguration = New PlateCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "complist"
                'Components
                wConfiguration = New ComponentListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "aulist"
                'Attributes
                wConfiguration = New AttributeListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "schlist"
                'Schedules
                wConfiguration = New SchedulerListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "schtlist"
                'Schedule templates
                wConfiguration = New SchedulerTemplateListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "palist"
                'Parameters
                wConfiguration = New ParameterListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "pclist"
                'Pricebooks
                wConfiguration = New PricebookPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case "wflist"
                'Workflows
                wConfiguration = New WorkflowListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            ' Kept explicit so scheduler events get an empty configuration rather than the request
            ' list that the "list" suffix would choose.
            Case "schevlist"
                'SchedulerEvents
                wConfiguration = New EmptyPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            ' A Nothing key also matches this case, since Visual Basic compares Nothing equal to
            ' "". The EndsWith calls below therefore never see a null reference.
            Case ""
                wConfiguration = New EmptyPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
            Case Else
                ' Unknown list keys fall back to the request list configuration, together with the
                ' user-level providers.
                If aTaskType.EndsWith("list") Then
                    wConfiguration = New RequestListPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
                ElseIf aTaskType.EndsWith("create") Then
                    ' Unlike the first factory, this creation fallback derives no list type from
                    ' the key. For example, "abccreate" builds the same configuration as
                    ' "rqcreate", and "speccreate" follows this path as well.
                    wConfiguration = New RequestCreationPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
                Else
                    ' Keys with neither suffix get the empty configuration.
                    wConfiguration = New EmptyPreferenceConfiguration(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, userTaskPreferenceProvider)
                End If
        End Select

        ' Returns the newly built instance. Nothing is cached, so two calls with the same key give
        ' two separate objects.
        Return wConfiguration
    End Function


End Class

End Namespace
