' Copies an existing task definition into a new personal task owned by the session's user, and
' deletes such personal tasks. Saving clears the DTO's identity and version, stores it through
' UpdateTaskDefinition, then attaches the source task's preferences and reports, flagged as
' personal, to the new task. Deleting handles every stored version row of one task id, emptying
' preferences and reports through their Update helpers before removing detail, language and task
' rows.
Imports System.CodeDom
Imports System.Linq.Expressions
Imports Microsoft.VisualBasic.CompilerServices
Imports PostSharp.Aspects.Advices
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.ActionDefinition
Imports RnD.BusinessLayer.EF.AutoAction
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.ExpressionsEx
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ActionDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF

Namespace Task
	''' <summary>
	''' Summary description for TaskDefinition
	''' </summary>
	Partial Public Class TaskDefinition
		Inherits BusinessObject
		Implements ITaskDefinition

		Public Sub SaveAsPersonalTask(aTaskDefinition As TaskDefinitionFullDTO) Implements ITaskDefinition.SaveAsPersonalTask
			Dim newTD = aTaskDefinition

			Dim context = Session.Context

			' The short description is compared case-insensitively against every stored task, so a
			' duplicate throws before anything is changed.
			If context.RndvTk.Any(Function(tk) tk.SHORT_DESC.ToLower = newTD.ShortDescription.ToLower) Then
				Throw New BusinessException(String.Format(GetTranslatedException("SameObjectShortDesc")))
			End If

			Dim currentTDId = New With {newTD.ID,
				.Version = newTD.ObjectVersion}
			newTD.UserId = Session.User.UserId
			newTD.IsPersonalTask = ThreeState.Yes
			newTD.ID = 0
			newTD.ObjectVersion = 1
			newTD.TaskKeys.ToList().ForEach(
				Sub(x)
					x.Task = 0
					x.Version = 1
				End Sub)
			' Preferences and reports are left empty for the save and copied afterwards from what
			' is stored for the source task.
			newTD.Preferences = Enumerable.Empty(Of TaskPreferenceDTO)
			newTD.Reports = Enumerable.Empty(Of TaskReportDTO)


			Dim mainObject As New TaskDefinitionFullDTO()
			CustomMapper.Map(newTD, mainObject)
			mainObject.Translations = New List(Of TranslationDTO)
			mainObject.LocalizableProperties = New List(Of CustomKeyValuePair(Of String, String))
			mainObject.TaskKeys = Enumerable.Empty(Of TaskKeyDTO)
			mainObject.Reports = Enumerable.Empty(Of TaskReportDTO)
			mainObject.Preferences = Enumerable.Empty(Of TaskPreferenceDTO)


			' newTD.ID and ObjectVersion are read only after this call, so the values it leaves on
			' newTD decide which task the copies are attached to.
			UpdateTaskDefinition(newTD, mainObject)

			Dim originalTaskPrefs =
					TaskPreferences.GetPreferencesForTask(currentTDId.ID, currentTDId.Version).ToList()
			Dim originalTaskReports =
					TaskReports.GetReportsForTask(currentTDId.ID, currentTDId.Version).ToList()
			originalTaskPrefs.ForEach(Sub(x) x.IsPersonalPreference = True)
			originalTaskReports.ForEach(Sub(x) x.IsPersonalReport = True)
			' The source items go in the first list with an empty second list, the reverse of the
			' calls in DeletePersonalTask.
			TaskPreferences.Update(originalTaskPrefs, New List(Of TaskPreferenceDTO), newTD.ID, newTD.ObjectVersion)
			TaskReports.Update(originalTaskReports, New List(Of TaskReportDTO), newTD.ID, newTD.ObjectVersion)
		End Sub

		''' <summary>
		''' Removes every version of a personal task of the session's user, with its keys, translations,
		''' preferences and reports. A task that is not the user's own personal task is refused.
		''' </summary>
		Public Sub DeletePersonalTask(aTaskId As Decimal) Implements ITaskDefinition.DeletePersonalTask
			Dim lUserId = Session.User.UserId
			Dim lTasks = Session.Context.RndvTk.Where(Function(tk) tk.TK = aTaskId).ToList()
			' One row lacking a user, or owned by another user, rejects the whole delete before
			' any removal. An unknown id gives an empty list and removes nothing.
			If lTasks.Any(Function(tk) Not tk.US.HasValue OrElse tk.US.Value <> lUserId) Then
				Throw New BusinessException(GetTranslatedException("UnauthorizedNoUserFar"))
			End If

			For Each lTask In lTasks
				TaskPreferences.Update(New List(Of TaskPreferenceDTO), TaskPreferences.GetPreferencesForTask(lTask.TK, lTask.VERSION).ToList(), lTask.TK, lTask.VERSION)
				TaskReports.Update(New List(Of TaskReportDTO), TaskReports.GetReportsForTask(lTask.TK, lTask.VERSION).ToList(), lTask.TK, lTask.VERSION)
				' Detail and language rows are removed before their task row.
				Session.Context.RndvTkDetails.RemoveRange(lTask.RndvTkDetails.ToList())
				Session.Context.RndvTkLang.RemoveRange(lTask.RndvTkLang.ToList())
				Session.Context.RndvTk.Remove(lTask)
			Next
		End Sub

	End Class
End Namespace
