' Each class builds the set of preference options that one task type offers, by overriding
' GetPreferences to return a TaskPreferenceConfigurationDTO whose PreferenceOptions list holds
' layout choices, task choices, fixed-choice options with localized labels, and checkbox options.
' The constructors pass their providers to the TaskPreferenceConfiguration base, and one
' request-creation overload also keeps a task type. Most entries come from helpers on the base
' class, and the sample list also reads the base's mPreferenceProvider. Options appear in the
' order they are added, so reordering a list changes the order in which callers receive them. Two
' builders vary their output: the sample list adds options only when a post-preparation context
' preference has values, and request creation merges extra task choices into its request-list task
' option.
Imports Ninject
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Helpers
Imports RnD.Common.Localization

Namespace Task
''' <summary>
''' Preferences for the sample list task: fixed layout and task options, a conditional group tied to
''' the post-preparation context preference, and a trailing checkbox option.
''' </summary>
Public Class SampleListPreferenceConfiguration : Inherits TaskPreferenceConfiguration
    ''' <summary>
    ''' The four constructor overloads match base-class overloads and only forward their arguments.
    ''' They differ only in whether task-preference and user-task-preference providers and a context
    ''' provider are supplied.
    ''' </summary>
    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aContextProvider As IContextProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aContextProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider, aContextProvider As IContextProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider, aContextProvider)
    End Sub

    ''' <summary>
    ''' The first seven entries are always present. The conditional block and the checkbox option
    ''' are appended afterwards, so their positions come after that fixed part.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Dim lPreferences = New TaskPreferenceConfigurationDTO
        lPreferences.PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
            GetLayoutPreferenceOption(Preferences.sclistScLy.ToString(), LayoutType.SampleList),
            GetLayoutPreferenceOption(Preferences.SC_STR_LY_PR.ToString(), LayoutType.SAMPLE_STORAGE_LAYOUT),
            GetLayoutPreferenceOption(Preferences.SC_WS_LY_PR.ToString(), LayoutType.WorkSheetList),
            GetLayoutPreferenceOption(Preferences.SC_LIST_STP_LY_PR.ToString(), LayoutType.BASIC_STEP_LAYOUT),
            GetLayoutPreferenceOption(Preferences.SC_LIST_GRID_LY_PR.ToString(), LayoutType.NO_COUNT_GRID_LAYOUT),
            GetLayoutPreferenceOption(Preferences.SC_LIST_PLT_GRID_LY_PR.ToString(), LayoutType.NO_COUNT_PLATE_GRID_LAYOUT),
            GetTaskPreferenceOption(Preferences.sclistTk.ToString(), LayoutType.SampleList.GetDescription())
        }

        ' The preference name is computed once and reused for both the lookup and the context
        ' option, so the two always refer to the same preference.
        Dim lPostPrepScPreference = Preferences.SC_POST_PREP_CTX_PR.ToString()
        ' A one-element list is passed because the provider looks up values for a list of names.
        ' Only whether any values come back is used here, not the values themselves.
        Dim lPostPrepSc = mPreferenceProvider.GetPreferenceValues(New List(Of String) From {lPostPrepScPreference})
        ' Both a Nothing result and an empty result skip the block. With no values, the list ends
        ' with 8 entries (7 fixed plus the checkbox). With values, it ends with 13 (7 fixed, 5
        ' from this block, then the checkbox).
        If lPostPrepSc IsNot Nothing AndAlso lPostPrepSc.Count <> 0 Then
            lPreferences.PreferenceOptions.Add(GetLayoutPreferenceOption(Preferences.RPL_TYPE_PR.ToString(), LayoutType.REPLICATES_BOARD))
            lPreferences.PreferenceOptions.Add(GetLayoutPreferenceOption(Preferences.DC_LY_PR.ToString(), LayoutType.DATA_COLLECTION_LAYOUT))
            lPreferences.PreferenceOptions.Add(GetLayoutPreferenceOption(Preferences.CREATE_SC_LY_PR.ToString(), LayoutType.SampleCreation))
            lPreferences.PreferenceOptions.Add(GetLayoutPreferenceOption(Preferences.SC_SS_LY_PR.ToString(), LayoutType.DERIVATIVE_SAMPLE_SHIPPING_LAYOUT))
            ' The context option is built from the same name that was queried and is placed after
            ' the four extra layout options.
            lPreferences.PreferenceOptions.Add(GetContextPreferenceOption(lPostPrepScPreference))
        End If

        ' This is appended after the conditional block in both branches, so the checkbox option is
        ' always the last entry.
        lPreferences.PreferenceOptions.Add(GetPreferenceCheckBoxPossibleValues(Preferences.SC_ACTIVE_CHECKBOX_SELECTION_ENABLED.ToString()))
        Return lPreferences
    End Function
End Class

''' <summary>
''' Preferences for the sample creation task: its layout, when samples are placed, and which sample
''' list task to use.
''' </summary>
Public Class SampleCreationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' The second option is a fixed three-way choice. Each value pairs a localized label, looked up
    ''' by resource key, with the description of a LayoutEntry member, which becomes the stored
    ''' value. The sample list task option comes last.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Return New TaskPreferenceConfigurationDTO With {
                .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                    GetLayoutPreferenceOption(Preferences.sccreateScLy.ToString(), LayoutType.SampleCreation),
                    New TaskPreferenceOptionDTO() With {
                        .PreferenceName = Preferences.scCreatePg.ToString(),
                        .Values = New List(Of PossibleTaskPreferenceDTO) From {
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_OnSampleCreation_"),
                                .PreferenceValue = LayoutEntry.Sample_Creation.GetDescription()
                            },
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_WhenInfoAvailable_"),
                                .PreferenceValue = LayoutEntry.When_Info_Available.GetDescription()
                            },
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_ManualAssignment_"),
                                .PreferenceValue = LayoutEntry.Manual_Assignment.GetDescription()
                            }
                        }
                    },
                    GetTaskPreferenceOption(Preferences.sclistTk.ToString(), LayoutType.SampleList.GetDescription())
                }
            }
    End Function
End Class

''' <summary>
''' Preferences for the request creation task. When a task type is supplied, its task choices are
''' merged into the request list task option.
''' </summary>
Public Class RequestCreationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    ''' <summary>
    ''' Only the four-argument constructor sets this field. The other overloads leave it Nothing,
    ''' which makes GetPreferences skip the merge.
    ''' </summary>
    Private ReadOnly mTaskType As String
    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskType As String)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
        mTaskType = aTaskType
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' The request list task option is built first and kept in a local so its Values can be
    ''' extended before it is placed, last, in the options list.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Dim lPreferenceConfiguration = New TaskPreferenceConfigurationDTO
        Dim lRqListTasktPreference = GetTaskPreferenceOption(Preferences.rqlistTk.ToString(), LayoutType.RequestList.GetDescription())

        ' mTaskType is passed as both the preference name and the layout description for the extra
        ' lookup.
        If mTaskType IsNot Nothing Then
            Dim lRqTaskTypetPreference = GetTaskPreferenceOption(mTaskType, mTaskType)
            ' The integer Count is converted to Boolean, so any non-zero count passes. For
            ' example, 0 values skips the merge, while 3 values appends all three.
            If (lRqTaskTypetPreference.Values.Count) Then
                ' The appended values follow the request list values already present. AddRange
                ' does not remove duplicates, so a value offered by both lookups appears twice.
                lRqListTasktPreference.Values.AddRange(lRqTaskTypetPreference.Values)
            End If
        End If

        ' The options are the request creation layout, then a fixed three-way choice of when
        ' samples are created, each with a localized label and a LayoutEntry description as its
        ' value, and finally the possibly merged task option.
        lPreferenceConfiguration.PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                GetLayoutPreferenceOption(Preferences.rqcreateRqLy.ToString(), LayoutType.RequestCreation),
                New TaskPreferenceOptionDTO() With {
                    .PreferenceName = Preferences.rqCreateSc.ToString(),
                    .Values = New List(Of PossibleTaskPreferenceDTO) From {
                        New PossibleTaskPreferenceDTO() With {
                            .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_OnRequestCreation_"),
                            .PreferenceValue = LayoutEntry.Request_Creation.GetDescription()
                        },
                        New PossibleTaskPreferenceDTO() With {
                            .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_WhenInfoAvailable_"),
                            .PreferenceValue = LayoutEntry.When_Info_Available.GetDescription()
                        },
                        New PossibleTaskPreferenceDTO() With {
                            .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_ManualAssignment_"),
                            .PreferenceValue = LayoutEntry.Manual_Assignment.GetDescription()
                        }
                    }
                },
                lRqListTasktPreference
            }
        Return lPreferenceConfiguration
    End Function
End Class

''' <summary>
''' Preferences for the request list task, covering request, sample, storage, shipping, data
''' collection, workflow and plate layouts, plus the checkbox option.
''' </summary>
Public Class RequestListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' All seventeen entries are unconditional: sixteen layout options followed by the checkbox
    ''' option. The replicate board, data collection and derivative-shipping layouts depend on a
    ''' context preference in the sample list but are always present here. Some layout types are
    ''' offered under two preference names: REQUEST_SAMPLE_SHIPPING_LAYOUT for RQ_SAMPLE_SS_LY_PR
    ''' and RQ_SS_LY_PR, and NO_COUNT_PLATE_GRID_LAYOUT for SC_LIST_PLT_GRID_LY_PR and PLT_GRID_PL.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Dim lPreferences = New TaskPreferenceConfigurationDTO
        lPreferences.PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
            GetLayoutPreferenceOption(Preferences.rqlistRqLy.ToString(), LayoutType.RequestList),
            GetLayoutPreferenceOption(Preferences.RQ_STR_LY_PR.ToString(), LayoutType.STORAGE_LAYOUT_TREE),
            GetLayoutPreferenceOption(Preferences.RPL_TYPE_PR.ToString(), LayoutType.REPLICATES_BOARD),
            GetLayoutPreferenceOption(Preferences.RQ_SAMPLE_SS_LY_PR.ToString(), LayoutType.REQUEST_SAMPLE_SHIPPING_LAYOUT),
            GetLayoutPreferenceOption(Preferences.rqlistScLy.ToString(), LayoutType.SampleList),
            GetLayoutPreferenceOption(Preferences.SC_STR_LY_PR.ToString(), LayoutType.SAMPLE_STORAGE_LAYOUT),
            GetLayoutPreferenceOption(Preferences.SC_LIST_GRID_LY_PR.ToString(), LayoutType.NO_COUNT_GRID_LAYOUT),
            GetLayoutPreferenceOption(Preferences.SC_LIST_PLT_GRID_LY_PR.ToString(), LayoutType.NO_COUNT_PLATE_GRID_LAYOUT),
            GetLayoutPreferenceOption(Preferences.DC_LY_PR.ToString(), LayoutType.DATA_COLLECTION_LAYOUT),
            GetLayoutPreferenceOption(Preferences.RQ_DC_LY_PR.ToString(), LayoutType.REQUEST_DATA_COLLECTION_LAYOUT),
            GetLayoutPreferenceOption(Preferences.SC_SS_LY_PR.ToString(), LayoutType.DERIVATIVE_SAMPLE_SHIPPING_LAYOUT),
            GetLayoutPreferenceOption(Preferences.RQ_SS_LY_PR.ToString(), LayoutType.REQUEST_SAMPLE_SHIPPING_LAYOUT),
            GetLayoutPreferenceOption(Preferences.RQ_WF_LY_PR.ToString(), LayoutType.REQ_WF_LAYOUT),
            GetLayoutPreferenceOption(Preferences.PLT_GRID_PL.ToString(), LayoutType.NO_COUNT_PLATE_GRID_LAYOUT),
            GetLayoutPreferenceOption(Preferences.PLT_BOARD_PL.ToString(), LayoutType.PLT_BOARD_PL),
            GetLayoutPreferenceOption(Preferences.RQ_LIST_ACT_LY_PR.ToString(), LayoutType.BASIC_STEP_LAYOUT),
            GetPreferenceCheckBoxPossibleValues(Preferences.SC_ACTIVE_CHECKBOX_SELECTION_ENABLED.ToString())
        }
        Return lPreferences
    End Function
End Class

''' <summary>
''' Preferences for the worksheet creation task: its layout, the worksheet list task, and when
''' worksheet information is captured.
''' </summary>
Public Class WorksheetCreationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' The task option comes before the fixed choice here. The fixed choice has only two values,
    ''' with no manual-assignment entry, unlike the sample, request and plate creation choices.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Return New TaskPreferenceConfigurationDTO With {
                .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                    GetLayoutPreferenceOption(Preferences.wscreateWsLy.ToString(), LayoutType.WorkSheetCreation),
                    GetTaskPreferenceOption(Preferences.wslistTk.ToString(), LayoutType.WorkSheetList.GetDescription()),
                    New TaskPreferenceOptionDTO() With {
                        .PreferenceName = Preferences.wsCreateSc.ToString(),
                        .Values = New List(Of PossibleTaskPreferenceDTO) From {
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_OnWorksheetCreation_"),
                                .PreferenceValue = LayoutEntry.Worksheet_Creation.GetDescription()
                            },
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_WhenInfoAvailable_"),
                                .PreferenceValue = LayoutEntry.When_Info_Available.GetDescription()
                            }
                        }
                    }
                }
            }
    End Function
End Class

''' <summary>
''' Preferences for the worksheet list task, limited to a single layout option.
''' </summary>
Public Class WorksheetListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' Returns a list with exactly one entry, the worksheet list layout option.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Return New TaskPreferenceConfigurationDTO With {
                .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                    GetLayoutPreferenceOption(Preferences.wslistWsLy.ToString(), LayoutType.WorkSheetList)
                }
            }
    End Function
End Class

''' <summary>
''' Preferences for the plate creation task: its layout, the plate list task, and a three-way choice
''' of when plates are created.
''' </summary>
Public Class PlateCreationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' The task option is second and the fixed choice third. Each choice value pairs a localized
    ''' label with a LayoutEntry description as its stored value.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Return New TaskPreferenceConfigurationDTO With {
                .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                    GetLayoutPreferenceOption(Preferences.plcreatePlLy.ToString(), LayoutType.PlateCreation),
                    GetTaskPreferenceOption(Preferences.pllistTk.ToString(), LayoutType.PlateList.GetDescription()),
                    New TaskPreferenceOptionDTO() With {
                        .PreferenceName = Preferences.plCreateSc.ToString(),
                        .Values = New List(Of PossibleTaskPreferenceDTO) From {
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_OnPlateCreation_"),
                                .PreferenceValue = LayoutEntry.Plate_Creation.GetDescription()
                            },
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_WhenInfoAvailable_"),
                                .PreferenceValue = LayoutEntry.When_Info_Available.GetDescription()
                            },
                            New PossibleTaskPreferenceDTO() With {
                                .DisplayValue = ResourceStringWrapper.Instance.GetResourceString("_ManualAssignment_"),
                                .PreferenceValue = LayoutEntry.Manual_Assignment.GetDescription()
                            }
                        }
                    }
                }
            }
    End Function
End Class

''' <summary>
''' Preferences for the plate list task, limited to a single layout option.
''' </summary>
Public Class PlateListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)
    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider, aTaskProvider As ITaskProvider, aPreferenceProvider As IPreferenceProvider, aTaskPreferenceProvider As ITaskPreferenceProvider, aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
        MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

    ''' <summary>
    ''' Returns a list with exactly one entry, the plate list layout option.
    ''' </summary>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
        Return New TaskPreferenceConfigurationDTO With {
                .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                    GetLayoutPreferenceOption(Preferences.pllistPlLy.ToString(), LayoutType.PlateList)
                }
            }
    End Function
End Class

End Namespace
