' Builds task-definition records: a blank header preset from the task object's default life cycle,
' and a copy of an existing definition saved under the next free version. CreateNewVersion loads
' the full definition, clears its effective dates, asks VersionValidator for the next version and
' inserts the header. It then writes keys, the filter expression, translations, preferences,
' reports and user preferences under that new ObjectVersion. All queries go through the inherited
' Session's context.
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Exceptions
Imports RnD.Logger
Imports RnD.Model.EF
Namespace Task
Partial Public Class TaskDefinition : Inherits BusinessObject
    Implements ITaskDefinition

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Each lookup uses First(), so a missing task object row, transition, status or active life
    ''' cycle throws InvalidOperationException instead of returning a partial header.
    ''' </summary>
    Friend Function CreateTaskDefinition() As TaskDefinitionHeaderDTO Implements ITaskDefinition.CreateTaskDefinition
        Dim lDTO As New TaskDefinitionHeaderDTO
        Dim lDBO As New RndvTk
        'assign auto values
        Dim lTKDef As RnD.Model.EF.RndvObjects = (From item In Session.Context.RndvObjects.Select(Function(lDef) lDef) Where item.OBJECT = ObjectType.Task).First()

        ' The starting state is the target of the transition that leaves TASK_DEFINITION_CREATED
        ' within the task object's default life cycle.
        Dim lTransition = (From lTK In Session.Context.RndvLcTr Where lTK.LC = lTKDef.DEF_LC AndAlso lTK.SS_FROM = TaskSSEnum.TASK_DEFINITION_CREATED Select lTK).First()
        Dim lStatusFlags As RnDvSs = (From lFlags In Session.Context.RndvSs Where lFlags.SS = lTransition.SS_TO).First()
        Dim lActiveLifeCycle As RnD.Model.EF.RndvLc = (From lLifeCycle In Session.Context.RndvLc
                                                       Where lLifeCycle.LC = lTKDef.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).First()
        ' Only these fields are set on the entity; CustomMapper then copies them to the DTO, and
        ' the life-cycle name is added after mapping.
        lDBO.TK = Decimal.Zero
        lDBO.TK_TP = ""
        lDBO.VERSION = Decimal.One
        lDBO.ACTIVE = lStatusFlags.ACTIVE
        lDBO.ALLOW_MODIFY = lStatusFlags.ALLOW_MODIFY
        lDBO.LC = lTKDef.DEF_LC
        lDBO.LC_VERSION = lActiveLifeCycle.VERSION
        lDBO.LOG_HS = lTKDef.LOG_HS
        lDBO.SS = lTransition.SS_TO
        RnD.BusinessLayer.EF.Common.CustomMapper.Map(lDBO, lDTO)
        lDTO.LifeCycleDescription = lActiveLifeCycle.NAME
        Return lDTO
    End Function

    ''' <summary>
    ''' Both arguments must have values, because Value is read on each.
    ''' </summary>
    Public Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As TaskDefinitionFullDTO Implements ITaskDefinition.CreateNewVersion
        Dim lTaskDefinition = GetFull(aId.Value, aVersion.Value)

        If IsNothing(lTaskDefinition) Then Throw New Exception(String.Format(GetTranslatedException("GetTaskDefinitionFailed")))

        ' Merge the Preferences and RqClassesLayout 
        If Not IsNothing(lTaskDefinition.RqClassesLayouts) AndAlso lTaskDefinition.RqClassesLayouts.Count > 0 Then
            ' Layouts are appended after the preferences so the single TaskPreferences.Update call
            ' below stores both.
            Dim lPreferences = lTaskDefinition.Preferences.Concat(lTaskDefinition.RqClassesLayouts).ToList()
            lTaskDefinition.Preferences = lPreferences
        End If

        lTaskDefinition.EffectiveFrom = Nothing
        lTaskDefinition.EffectiveTill = Nothing
        ' The source version is kept for the insert and for copying user preferences, since
        ' ObjectVersion is overwritten next.
        Dim lOldVersion As Decimal? = lTaskDefinition.ObjectVersion
        lTaskDefinition.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of RnD.Model.EF.RndvTk)(aId)

        ' A result below 2 means no valid next version was found, so nothing is written.
        If lTaskDefinition.ObjectVersion < 2 Then Throw New Exception(GetTranslatedException("GetMaxVersionLayout"))

        InsertTaskDefinition(lTaskDefinition, lOldVersion, Nothing)

        TaskDefinitionDetails.Update(lTaskDefinition.TaskKeys.ToList, New List(Of TaskKeyDTO), lTaskDefinition.ID, lTaskDefinition.ObjectVersion)

        UpdateFilterExpression(lTaskDefinition)

        AddTranslationsToTaskKeys(aId, aVersion, lTaskDefinition.ObjectVersion)

        TaskPreferences.Update(lTaskDefinition.Preferences.ToList, New List(Of TaskPreferenceDTO), lTaskDefinition.ID, lTaskDefinition.ObjectVersion)

        TaskReports.Update(If(IsNothing(lTaskDefinition.Reports), New List(Of TaskReportDTO), lTaskDefinition.Reports.ToList), New List(Of TaskReportDTO), lTaskDefinition.ID, lTaskDefinition.ObjectVersion)

        UserTaskPreferences.DuplicateUserTaskPreferences(lTaskDefinition.ID.Value, lOldVersion.Value, lTaskDefinition.ObjectVersion.Value)
        ' When the new version is more than one above aVersion: duplicate the translations from aVersion
        If lTaskDefinition.ObjectVersion - aVersion > 1 Then
            ' For example, copying version 2 into new version 5 gives a gap of 3, so the
            ' standard-property translations are copied from version 2.
            AddTranslationsToStandardProperties(aId, aVersion, lTaskDefinition.ObjectVersion)
        End If
        Return lTaskDefinition
    End Function

    Public Sub CleanTaskDefinitionColumnId(aNewTaskDefinition As TaskDefinitionFullDTO) Implements ITaskDefinition.CleanTaskDefinitionColumnId
        For Each lTaskKey In aNewTaskDefinition.TaskKeys
            ' Replace removes every ".MAIN", not only a trailing one; "Name.MAIN" becomes "Name".
            lTaskKey.ColumnID = lTaskKey.ColumnID.Replace(".MAIN", "")
        Next
    End Sub

End Class
End Namespace
