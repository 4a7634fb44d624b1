' Persists task definitions through the session's entity context. The update path looks up the
' stored row by ID and object version: if found, it maps the incoming DTO onto it; if not, it
' inserts a new row. Insertion sets defaults based on whether the task is personal, records an
' audit description chosen by whether an old definition was supplied, and rejects a short
' description already used by another task of the same type. Related keys, preferences and reports
' go to their own updaters, and key translations can be copied between versions.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Task
Partial Public Class TaskDefinition
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskDefinition

    Private Sub UpdateOrAddTaskDefinition(aNewtaskDefinition As TaskDefinitionFullDTO, aOldtaskDefinition As TaskDefinitionFullDTO)
        Dim taskDb As RndvTk = Session.Context.RndvTk.FindFast(Session.Context, aNewtaskDefinition.ID, aNewtaskDefinition.ObjectVersion)
        If taskDb Is Nothing Then
            ' The definition counts as never stored only when the old DTO has ID 0 and version 1.
            ' Example: old ID 5 with version 1 gives lNewRow False, so the insert receives the old
            ' DTO and is audited as an edit against it.
            Dim lNewRow As Boolean? = aOldtaskDefinition.ID = 0
            Dim lUnmodifiedObject As Boolean? = aOldtaskDefinition.ObjectVersion = 1
            lUnmodifiedObject = lNewRow AndAlso lUnmodifiedObject

            If lUnmodifiedObject Then
                InsertTaskDefinition(aNewtaskDefinition)
            Else
                InsertTaskDefinition(aNewtaskDefinition, , aOldtaskDefinition)
            End If
        Else
            ' A row was found, so the DTO values are copied onto that entity instead of adding a
            ' new one, and WHAT marks it as an own-task edit.
            CustomMapper.Map(aNewtaskDefinition, taskDb)
            taskDb.WHAT = What.Edit_OwnTask.ToString()
        End If
    End Sub


    ''' <summary>
    ''' Copies every language row of the parent key at aParentVersion to aCurrentVersion, keeping
    ''' TK, column, sequence, language, title and default value. All three arguments must have
    ''' values, since .Value is read on each.
    ''' </summary>
    Private Sub AddTranslationsToTaskKeys(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
        Dim lParentID = aParentID
        Dim lParentVersion = aParentVersion

        Dim lRndvTkDetailsLang_db = From x In Session.Context.RndvTkDetailsLang
                                    Where x.TK = lParentID.Value _
                                    AndAlso x.VERSION = lParentVersion.Value
        For Each lTKDetailLang In lRndvTkDetailsLang_db
            Dim lTaskKeyDetailLanguage As New RndvTkDetailsLang With {
                    .TK = lTKDetailLang.TK,
                    .VERSION = aCurrentVersion.Value,
                    .COL_ID = lTKDetailLang.COL_ID,
                    .SEQ = lTKDetailLang.SEQ,
                    .LANG_ID = lTKDetailLang.LANG_ID,
                    .DSP_TITLE = lTKDetailLang.DSP_TITLE,
                    .DEF_VAL = lTKDetailLang.DEF_VAL
                }
            Session.Context.RndvTkDetailsLang.Add(lTaskKeyDetailLanguage)
        Next
    End Sub

    Private Sub InsertTaskDefinition(aNewtaskDefinition As TaskDefinitionFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldtaskDefinition As TaskDefinitionFullDTO = Nothing)
        Dim taskNewDb As New RndvTk
        Dim lOlTaskDb As New RndvTk
        CustomMapper.Map(aNewtaskDefinition, taskNewDb)

        ' Single requires exactly one matching system-default row. Its ALLOW_MODIFY and ACTIVE
        ' values are used for non-personal tasks below.
        Dim lSystemDefaultSS = (From lSs In Session.Context.RndvSs _
                         Where lSs.SS = 1000003D _
                         Select lSs).Single

        ' When a base version is given, the audit description is first set for a new version. The
        ' branch that follows then sets WHAT and the description again.
        If aBaseEntityVersion IsNot Nothing Then
            Dim notMappedPropertiesValues As New Dictionary(Of String, Object)
            notMappedPropertiesValues.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
            taskNewDb.SetAuditWhatDescription(What.NewVersion_OwnTask.GetDescription(), Session, , notMappedPropertiesValues)
        End If

        If aOldtaskDefinition Is Nothing Then
            taskNewDb.WHAT = What.Add_OwnTask.ToString()
            Dim notMappedPropertiesValues As New Dictionary(Of String, Object)
            ' SingleOrDefault followed by .DESCRIPTION needs a task type row whose TK_TP matches
            ' the new task.
            Dim lTaskTypeDescription = Session.Context.RndvTkTypes.SingleOrDefault(Function(x) x.TK_TP = taskNewDb.TK_TP).DESCRIPTION
            notMappedPropertiesValues.Add("TK_TP_DESC", lTaskTypeDescription)
            taskNewDb.SetAuditWhatDescription(taskNewDb.WHAT, Session, , notMappedPropertiesValues)
        Else
            taskNewDb.WHAT = What.Edit_CustomerTask.ToString()
            CustomMapper.Map(aOldtaskDefinition, lOlTaskDb)
            taskNewDb.SetAuditWhatDescription(taskNewDb.WHAT, Session, lOlTaskDb)
        End If

        ' Personal tasks get fixed LC and SS values and are always modifiable and active.
        ' LC_VERSION is looked up as the active version of the chosen LC.
        If aNewtaskDefinition.IsPersonalTask = ThreeState.Yes Then
            taskNewDb.LC = 1000000D
            taskNewDb.LC_VERSION = VersionValidator.GetActiveVersion(Of RndvLc)(taskNewDb.LC, Decimal.MinusOne)
            taskNewDb.SS = 1000006D
            taskNewDb.ALLOW_MODIFY = AllowModify.Yes
            taskNewDb.ACTIVE = NullableBool.True
        Else
            ' Non-personal tasks keep the LC mapped from the DTO and fall back to the default only
            ' when it is Nothing.
            taskNewDb.LC = If(taskNewDb.LC IsNot Nothing, taskNewDb.LC, 1000002D)
            taskNewDb.LC_VERSION = VersionValidator.GetActiveVersion(Of RndvLc)(taskNewDb.LC, Decimal.MinusOne)
            taskNewDb.SS = 1000003D
            taskNewDb.ALLOW_MODIFY = lSystemDefaultSS.ALLOW_MODIFY
            taskNewDb.ACTIVE = lSystemDefaultSS.ACTIVE
        End If
        taskNewDb.TRANSFERRED = NullableBool.False
        ' The name check ignores case and skips rows with the same TK, so a new version of the
        ' same task does not collide with its own earlier rows.
        If Session.Context.RndvTk.Where(Function(lTk) lTk.SHORT_DESC.ToLower() = taskNewDb.SHORT_DESC.ToLower() AndAlso lTk.TK <> taskNewDb.TK AndAlso lTk.TK_TP = taskNewDb.TK_TP).Any() Then
            Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
        End If
        Session.Context.RndvTk.AddFast(Session.Context, taskNewDb)
    End Sub

    ''' <summary>
    ''' Update Related Properties
    ''' </summary>
    Private Sub UpdateRelatedProperties(aNewtaskDefinition As TaskDefinitionFullDTO, aOldtaskDefinition As TaskDefinitionFullDTO, Optional lCreateNewObj As Boolean = False)
        Me.TaskDefinitionDetails.Update(aNewtaskDefinition.TaskKeys.ToList, aOldtaskDefinition.TaskKeys.ToList, aNewtaskDefinition.ID, aNewtaskDefinition.ObjectVersion)
        Me.TaskPreferences.Update(aNewtaskDefinition.Preferences.ToList, aOldtaskDefinition.Preferences.ToList, aNewtaskDefinition.ID, aNewtaskDefinition.ObjectVersion)
        ' A missing Reports collection on the new DTO is replaced with an empty list, so the
        ' updater never receives Nothing for it.
        Me.TaskReports.Update(If(aNewtaskDefinition.Reports IsNot Nothing, aNewtaskDefinition.Reports.ToList, New List(Of TaskReportDTO)), aOldtaskDefinition.Reports.ToList, aNewtaskDefinition.ID, aNewtaskDefinition.ObjectVersion)
        UpdateFilterExpression(aNewtaskDefinition)
    End Sub

End Class
End Namespace
