' Maps a task type code to the TaskKeyConfiguration subclass that describes that task's filterable
' entities. Every branch passes the same mapper, translator and localizable property getter
' through, and only the select dialog branch also receives the template. A code that is not listed
' falls back by its suffix to the request list or request creation configuration. Otherwise the
' call fails with a business exception.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports System.Resources

Namespace Task

    Public Class TaskKeyConfigurationFactory

        ''' <summary>
        ''' aTemplate defaults to an empty string and is read only for "selectDialog", so callers
        ''' for other task types can omit it.
        ''' </summary>
        Public Shared Function GetTaskKeyConfiguration(ByVal aTaskType As String, ByVal aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, ByVal aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter, Optional aTemplate As String = "") As TaskKeyConfiguration

            ' Each matched code yields a new instance, so no configuration object is shared
            ' between calls.
            Select Case aTaskType
                Case "chlist"
                    Return New ChartListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "eqlist"
                    Return New EquipmentListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "dclist"
                    Return New DocumentListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "framelist"
                    Return New FrameListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "iplist"
                    Return New InfoProfileListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "materiallist"
                    Return New MaterialListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "melist"
                    Return New MethodListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "rqcreate"
                    ' Request codes map to RequestCreationListEntities and RequestListEntities,
                    ' the same classes the suffix fallback below returns.
                    Return New RequestCreationListEntities(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "rqlist"
                    Return New RequestListEntities(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "sclist"
                    Return New SampleListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "sccreate"
                    Return New SampleCreationListEntities(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "specapproval"
                    Return New SpecApprovalListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "speccreate"
                    Return New SpecCreationListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "speclist"
                    Return New SpecificationListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "wscreate"
                    Return New WorkSheetCreationListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "wslist"
                    Return New WorkSheetListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "complist"
                    Return New ComponentListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "aulist"
                    Return New AttributeListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "schlist"
                    Return New SchedulerListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "schtlist"
                    Return New SchedulerTemplateListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "schevlist"
                    Return New SchedulerEventListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "palist"
                    Return New ParameterListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "pclist"
                    Return New PricebookConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                ' This is the one code written in mixed case, and the one whose properties come
                ' from the template instead of entity types.
                Case "selectDialog"
                    Return New SelectDialogConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter, aTemplate)
                Case "wflist"
                    Return New WorkflowListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "plcreate"
                    Return New PlateCreationListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case "pllist"
                    Return New PlateListConfiguration(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                Case Else
                    ' In VB, comparing a string with = Nothing is true for both a null and an
                    ' empty string. Both are therefore rejected here, before EndsWith could be
                    ' called on a null reference.
                    If aTaskType = Nothing Then
                        ' For a null or empty code, the interpolated message shows nothing where
                        ' the code would be.
                        Throw New BusinessException($"Task type {aTaskType} not supported")
                    ElseIf aTaskType.EndsWith("list") Then
                        Return New RequestListEntities(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                    ElseIf aTaskType.EndsWith("create") Then
                        Return New RequestCreationListEntities(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
                    Else
                        ' A code with neither suffix, such as "xyz", fails here, and the code is
                        ' included in the message.
                        Throw New BusinessException($"Task type {aTaskType} not supported")
                    End If
            End Select

        End Function

    End Class


End Namespace
