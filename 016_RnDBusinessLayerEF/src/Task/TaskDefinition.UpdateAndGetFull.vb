' Updates a stored task definition from an edited copy and its original, and builds full task
' definition objects from their stored parts. UpdateTaskDefinition first checks access rights. It
' then gives a brand-new task its ID, or refuses changes to a locked existing one. Next it merges
' RqClassesLayouts into Preferences on both copies. It rewrites the main record only when a
' comparison that skips the collection properties finds a difference. Related properties and
' translations are updated on every call. Both GetFull overloads split the stored preferences into
' RqClassesLayouts and Preferences by name, which is the split the update path joins back
' together.
Imports System.Collections.Generic
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common
Imports RnD.Common.Cache
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.Common.Utils
Imports RnD.BusinessLayer.EF.Filter
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF
Imports RnD.Customizations.Interfaces.SdkInterfaces
Imports System.Data.Entity
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Variables
Imports RnD.BusinessLayer.EF.Authorization
Imports System.Diagnostics

Namespace Task
Partial Public Class TaskDefinition
    Inherits BusinessObject
    Implements ITaskDefinition


    ''' <summary>
    ''' Both DTOs must have an ID and an ObjectVersion, because their Value is read directly. No
    ''' data is written until the authorization and read-only checks have passed.
    ''' </summary>
    Public Sub UpdateTaskDefinition(ByVal aNewtaskDefinition As TaskDefinitionFullDTO, ByVal aOldtaskDefinition As TaskDefinitionFullDTO) Implements ITaskDefinition.UpdateTaskDefinition
        Dim lWFeature As FunctionalAccessRights.FEATURE = FunctionalAccessRights.FEATURE.FEAR_UPDATE
        Dim lWTopic As FunctionalAccessRights.TOPIC = FunctionalAccessRights.TOPIC.TOPIC_TASK

        Dim lAuthorized = New Authorized(Session)

        ' A personal task, or one tied to a user, needs create rights on the personal document
        ' topic instead of update rights on the task topic. That topic is formed by adding the two
        ' topic values.
        If (aNewtaskDefinition.IsPersonalTask = ThreeState.Yes) OrElse (aNewtaskDefinition.UserId IsNot Nothing) Then
            lWFeature = FunctionalAccessRights.FEATURE.FEAR_CREATE
            lWTopic = FunctionalAccessRights.TOPIC.TOPIC_PERSONAL + FunctionalAccessRights.TOPIC.TOPIC_DOCUMENT
        End If

        ' Throws before any change is made, with the translated UnauthorizedNoUserFar message.
        If Not lAuthorized.CheckAuthorization(FunctionalAccessRights.APPLIC.FEAPPL_TASK_MANAGER,
                                               lWFeature,
                                               lWTopic) Then _
                                                       Throw New BusinessException(GetTranslatedException("UnauthorizedNoUserFar"))
        Dim lTaskSequenceUpdatedByAdmin As Boolean = False
        ' An ID of 0 with version 1 marks a new task. It gets the next sequence value, and every
        ' task key is pointed at that ID and version. The flag records this for
        ' UpdateRelatedProperties.
        If aNewtaskDefinition.ID.Value = 0 AndAlso aNewtaskDefinition.ObjectVersion.Value = 1 Then
            aNewtaskDefinition.ID = SequenceGenerator.GetSequence(Of RndvTk)()
            For Each lTaskKey As TaskKeyDTO In aNewtaskDefinition.TaskKeys
                lTaskKey.Task = aNewtaskDefinition.ID
                lTaskKey.Version = aNewtaskDefinition.ObjectVersion
            Next
            lTaskSequenceUpdatedByAdmin = True
        Else
            ' An existing task is looked up in RndvTk by the original ID and version. If no row
            ' exists, the update goes ahead. If more than one row matches, SingleOrDefault throws.
            Dim lTkernelEXP As RndvTk = (From lTk As RndvTk In Session.Context.RndvTk
                                            Where lTk.TK = aOldtaskDefinition.ID AndAlso lTk.VERSION = aOldtaskDefinition.ObjectVersion).SingleOrDefault()
            If (lTkernelEXP IsNot Nothing) AndAlso lTkernelEXP.ALLOW_MODIFY <> AllowModify.Yes Then
                Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
            End If
        End If


        ' GetFull returns layouts separately from Preferences, so they are joined here. This way
        ' the preference set passed on below holds both. Preferences must not be Nothing when
        ' layouts are present.
        If (aNewtaskDefinition.RqClassesLayouts IsNot Nothing AndAlso aNewtaskDefinition.RqClassesLayouts.Count > 0) Then
            Dim lMergedPrefs = aNewtaskDefinition.Preferences.Concat(aNewtaskDefinition.RqClassesLayouts).ToList()
            aNewtaskDefinition.Preferences = lMergedPrefs
        End If

        ' The original copy is merged the same way, so both sides that reach
        ' UpdateRelatedProperties have the same shape.
        If (aOldtaskDefinition.RqClassesLayouts IsNot Nothing AndAlso aOldtaskDefinition.RqClassesLayouts.Count > 0) Then
            Dim lMergedPrefs = aOldtaskDefinition.Preferences.Concat(aOldtaskDefinition.RqClassesLayouts).ToList()
            aOldtaskDefinition.Preferences = lMergedPrefs

        End If

        ' Keys, translations, localizable properties, preferences, reports and the expression are
        ' left out. A change in them alone does not rewrite the main record. For example, an edit
        ' that only changes a translation finds no differences, so UpdateOrAddTaskDefinition is
        ' skipped, but the translation is still saved below.
        Dim lComp As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(TaskDefinitionFullDTO))
        lComp.Config.IgnoreProperty(Of TaskDefinitionFullDTO)(Function(x) x.TaskKeys)
        lComp.Config.IgnoreProperty(Of TaskDefinitionFullDTO)(Function(x) x.Translations)
        lComp.Config.IgnoreProperty(Of TaskDefinitionFullDTO)(Function(x) x.LocalizableProperties)
        lComp.Config.IgnoreProperty(Of TaskDefinitionFullDTO)(Function(x) x.Preferences)
        lComp.Config.IgnoreProperty(Of TaskDefinitionFullDTO)(Function(x) x.Reports)
        lComp.Config.IgnoreProperty(Of TaskDefinitionFullDTO)(Function(x) x.Expression)

        Dim lComparisonResult As ComparisonResult = lComp.Compare(aNewtaskDefinition, aOldtaskDefinition)
        If lComparisonResult.Differences.Any() Then
            UpdateOrAddTaskDefinition(aNewtaskDefinition, aOldtaskDefinition)
        End If

        ' Runs whether or not the main record changed, because the ignored collections are handled
        ' here and in the translation update.
        UpdateRelatedProperties(aNewtaskDefinition, aOldtaskDefinition, lTaskSequenceUpdatedByAdmin)

        ' Update Multilanguage tables
        MultiLanguage.UpdateTranslations(aNewtaskDefinition)
    End Sub

    ''' <summary>
    ''' Loads the header by task type and ID. It returns Nothing and writes a trace line when no
    ''' header exists. Task keys, expression, preferences and reports are read with the
    ''' ObjectVersion from the header. Translations, localizable properties and HasTaskOfTypeRqClass
    ''' are not filled here.
    ''' </summary>
    Public Function GetFull(ByVal aTaskType As String, ByVal aTaskID As Decimal) As TaskDefinitionFullDTO Implements ITaskDefinition.GetFull
        ' This version is faster, it doesn't use Concat because of 'ProxyArray' error
        Dim lTaskDefinitionFullDTO = AutoMapper.Mapper.Map(Of TaskDefinitionHeaderDTO, TaskDefinitionFullDTO)(GetHeader(aTaskType, aTaskID))
        If lTaskDefinitionFullDTO Is Nothing Then
            Trace.WriteLine(String.Format("No task found for the specified criteria: TaskType={0}, TaskID = {1}", aTaskType, aTaskID))
            Return Nothing
        Else '  fix favor 9603
            lTaskDefinitionFullDTO.TaskKeys = TaskKeys.GetAll(aTaskType, aTaskID, lTaskDefinitionFullDTO.ObjectVersion)

            lTaskDefinitionFullDTO.Expression = GetFilterExpression(aTaskID, lTaskDefinitionFullDTO.ObjectVersion)
            Dim lTaskPreferences = TaskPreferences.GetPreferencesForTask(aTaskID, lTaskDefinitionFullDTO.ObjectVersion)
            Dim lJoinedListPreferences = New List(Of TaskPreferenceDTO)
            ' The two filters complement each other, so each preference lands in exactly one list.
            ' For example, a name such as "xlistRqLy" goes to RqClassesLayouts, while "rqlistRqLy"
            ' and names without that ending go to Preferences.
            lTaskDefinitionFullDTO.RqClassesLayouts = (From x In lTaskPreferences
                                                       Where (x.Name.EndsWith("listRqLy") AndAlso x.Name <> "rqlistRqLy")).ToList()
            lTaskDefinitionFullDTO.Preferences = (From x In lTaskPreferences
                                                  Where (Not x.Name.EndsWith("listRqLy") OrElse x.Name = "rqlistRqLy")).ToList()
            lTaskDefinitionFullDTO.DefaultPreferenceValues = GetTaskPreferenceDefaultValues(lTaskDefinitionFullDTO.TaskType)
            lTaskDefinitionFullDTO.Reports = TaskReports.GetReportsForTask(aTaskID, lTaskDefinitionFullDTO.ObjectVersion)
            Return lTaskDefinitionFullDTO
        End If
    End Function

    ''' <summary>
    ''' Loads the header by ID and version. Keys come from GetAllForConfigurational. The expression
    ''' and reports use aTaskVersion, while the preferences use the ObjectVersion from the header.
    ''' This overload also fills translations, localizable properties and the RqClass flag.
    ''' </summary>
    Public Function GetFull(ByVal aTaskId As Decimal, ByVal aTaskVersion As Decimal) As TaskDefinitionFullDTO Implements ITaskDefinition.GetFull
        ' This version is faster, it doesn't use Concat because of 'ProxyArray' error
        Dim lTaskDefinitionFullDTO = AutoMapper.Mapper.Map(Of TaskDefinitionHeaderDTO, TaskDefinitionFullDTO)(GetHeader(aTaskId, aTaskVersion))
        If (lTaskDefinitionFullDTO Is Nothing) Then
            Trace.WriteLine(String.Format("No task found for the specified criteria: TaskID={0}, TaskVersion = {1}", aTaskId, aTaskVersion))
            Return Nothing
        Else
            Dim lTaskPreferences = TaskPreferences.GetPreferencesForTask(aTaskId, lTaskDefinitionFullDTO.ObjectVersion)
            lTaskDefinitionFullDTO.Translations = MultiLanguage.GetTranslations(lTaskDefinitionFullDTO)
            lTaskDefinitionFullDTO.LocalizableProperties = MultiLanguage.GetProperties(lTaskDefinitionFullDTO)
            lTaskDefinitionFullDTO.TaskKeys = TaskKeys.GetAllForConfigurational(aTaskId, aTaskVersion)
            lTaskDefinitionFullDTO.Expression = GetFilterExpression(aTaskId, aTaskVersion)
            Dim lJoinedListPreferences = New List(Of TaskPreferenceDTO)
            ' Same name-based split as the other overload, so that UpdateTaskDefinition can merge
            ' the two lists back together.
            lTaskDefinitionFullDTO.RqClassesLayouts = (From x In lTaskPreferences
                                                       Where (x.Name.EndsWith("listRqLy") AndAlso x.Name <> "rqlistRqLy")).ToList()
            lTaskDefinitionFullDTO.Preferences = (From x In lTaskPreferences
                                                  Where (Not x.Name.EndsWith("listRqLy") OrElse x.Name = "rqlistRqLy")).ToList()
            lTaskDefinitionFullDTO.HasTaskOfTypeRqClass = TaskTypeOfTypeRqClass(lTaskDefinitionFullDTO.TaskType)
            lTaskDefinitionFullDTO.DefaultPreferenceValues = GetTaskPreferenceDefaultValues(lTaskDefinitionFullDTO.TaskType)
            lTaskDefinitionFullDTO.Reports = TaskReports.GetReportsForTask(aTaskId, aTaskVersion)
        End If
        ' This is Nothing when no header was found, because the Else branch is skipped.
        Return lTaskDefinitionFullDTO
    End Function


End Class
End Namespace
