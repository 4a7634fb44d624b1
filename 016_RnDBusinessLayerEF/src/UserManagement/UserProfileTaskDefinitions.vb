' Reads and stages per-user-profile overrides of the enabled flag on task definitions. GetHeaders
' merges the active task headers with the override rows stored for one profile version, so each
' header's OverridenIsEnabled holds either the override or the task's own Active value. Update
' compares edited headers with the previous ones. For each changed flag it adds an override row
' for the target profile version or removes the existing one. Changes are only staged on
' Session.Context and are not saved here.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

Namespace UserManagement
Friend Class UserProfileTaskDefinitions
  Inherits BusinessObject

  Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
    MyBase.New(aSession)
  End Sub

  Friend Function GetHeaders(ByVal aUserProfile As Decimal, ByVal aUserProfileVersion As Decimal) As IEnumerable(Of TaskDefinitionHeaderDTO)
    Dim lTasks = Session.Context.RndvTk.
      Where(Function(x) x.ACTIVE = NullableBool.True AndAlso x.US Is Nothing).
      Select(RnD.BusinessLayer.EF.Common.CustomMapper.RndvTk_HeaderDto).
      OrderBy(Function(x) x.TaskType).
      ToList()

    Dim lUpTasks = Session.Context.RndvUpTk.Where(Function(x) x.UP = aUserProfile AndAlso x.VERSION = aUserProfileVersion).ToList()

    For Each lTask In lTasks
      Dim lUpTask = lUpTasks.Where(Function(item) item.UP = aUserProfile AndAlso item.VERSION = aUserProfileVersion AndAlso item.TK = lTask.ID).FirstOrDefault()
      ' Removing the matched row shrinks the list that later tasks search; a task without an
      ' override passes Nothing, which List.Remove ignores.
      lUpTasks.Remove(lUpTask)
      ' A task with Active True and an override row with IS_ENABLED False gets OverridenIsEnabled
      ' False; with no row it stays True.
      lTask.OverridenIsEnabled = If(lUpTask Is Nothing, lTask.Active, lUpTask.IS_ENABLED)
    Next

    Return lTasks.AsEnumerable()
  End Function

  Friend Sub Update(ByVal aNewTasks As List(Of TaskDefinitionHeaderDTO),
                    ByVal aOldTasks As List(Of TaskDefinitionHeaderDTO),
                    ByVal aUserProfile As Decimal,
                    ByVal aUserProfileVersion As Decimal,
                    ByVal aOldUserProfile As Decimal,
                    ByVal aOldUserProfileVersion As Decimal,
                    ByVal aIsCopy As Boolean)
    If (aIsCopy) Then
      ' For a copy, the old state is rebuilt from the source profile version and covers every task
      ' row, inactive ones included, so each flag that differs from the source counts as a change
      ' for the target profile.
      aOldTasks = Session.Context.RndvTk.Select(RnD.BusinessLayer.EF.Common.CustomMapper.RndvTk_DtoCompiled).ToList()
      Dim lOldUpTasks = Session.Context.RndvUpTk.Where(Function(x) x.UP = aOldUserProfile AndAlso x.VERSION = aOldUserProfileVersion).ToList()
      For Each lTask In aOldTasks
        Dim lOldUpTask = lOldUpTasks.Where(Function(item) item.UP = aOldUserProfile AndAlso item.VERSION = aOldUserProfileVersion AndAlso item.TK = lTask.ID).FirstOrDefault()
        lOldUpTasks.Remove(lOldUpTask)
        lTask.OverridenIsEnabled = If(lOldUpTask Is Nothing, lTask.Active, lOldUpTask.IS_ENABLED)
      Next
    End If

    ' When the edited list matches the old one as a whole, there is nothing to stage.
    If CompareObjectsUtils.GetObjectComparer().Compare(aNewTasks, aOldTasks).AreEqual Then
      Return
    End If

    For Each lNewTask In aNewTasks
      ' The old header must match on both ID and ObjectVersion.
      Dim lExistingTask = aOldTasks.FirstOrDefault(Function(x) x.ID.Equals(lNewTask.ID) AndAlso x.ObjectVersion.Equals(lNewTask.ObjectVersion))
      If lNewTask.OverridenIsEnabled = lExistingTask.OverridenIsEnabled Then
        Continue For
      End If

      Dim lUpTask = Session.Context.RndvUpTk.FindFast(Session.Context, aUserProfile, aUserProfileVersion, lNewTask.ID)
      ' A changed flag with no override row gets a new row recording the edited value, while an
      ' existing row is deleted rather than updated, so the task falls back to its Active default.
      If lUpTask Is Nothing Then
        AddTask(aUserProfile, aUserProfileVersion, lNewTask)
      Else
        Session.Context.RndvUpTk.Remove(lUpTask)
      End If
    Next
  End Sub

  Private Sub AddTask(ByVal aUserProfile As Decimal, ByVal aUserProfileVersion As Decimal, ByVal aNewTask As TaskDefinitionHeaderDTO)
    Dim lNewEntity = New RnD.Model.EF.RndvUpTk With {
      .UP = aUserProfile,
      .VERSION = aUserProfileVersion,
      .TK = aNewTask.ID.Value,
      .IS_ENABLED = aNewTask.OverridenIsEnabled
    }

    Session.Context.RndvUpTk.AddFast(Session.Context, lNewEntity)
  End Sub

End Class
End Namespace
