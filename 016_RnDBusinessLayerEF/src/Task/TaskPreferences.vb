' Reads and synchronizes the preference rows of one task version. GetPreferencesForTask turns
' stored rows into DTOs. Update compares the whole new list with the old one and calls Save only
' when they differ. Save pairs each new preference with an old one, adds or updates the matching
' row, and then deletes the rows whose old entries had no partner. Every add, update or delete
' stamps a WHAT code, and names outside the "listRqLy" suffix case also get an audit description
' built from their displayed name and value.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Model.EF.ExtensionMethods
Namespace Task
Public Class TaskPreferences
    Inherits SessionObject
    Implements ITaskPreferences

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetPreferencesForTask(ByVal aTaskId As Decimal, aTaskVersion As Decimal) As IEnumerable(Of TaskPreferenceDTO) Implements ITaskPreferences.GetPreferencesForTask
        ' Filters on both task id and version, so rows belonging to other versions of the same
        ' task are never returned.
        Return Session.Context.RndvTkPref.Where(Function(tkPref) tkPref.TK = aTaskId And tkPref.VERSION = aTaskVersion).[Select](Function(tkPref) New TaskPreferenceDTO() With {.Name = tkPref.PREF_NAME, .Value = tkPref.PREF_VALUE, .Sequence = tkPref.SEQ, .Task = tkPref.TK, .TaskVersion = tkPref.VERSION})
    End Function


    Public Sub Update(newPreferences As List(Of TaskPreferenceDTO), oldPreferences As List(Of TaskPreferenceDTO), aParentID As Decimal?, aParentVersion As Decimal?) Implements ITaskPreferences.Update
        Dim objectsComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer()

        ' If the whole lists are equal, the method returns early and touches no rows at all.
        If Not objectsComparer.Compare(newPreferences, oldPreferences).Differences.Any() Then
            Return
        End If

        Save(newPreferences, oldPreferences, aParentID, aParentVersion)
    End Sub

    Private Sub Save(newPreferences As List(Of TaskPreferenceDTO), oldPreferences As List(Of TaskPreferenceDTO), aParentId As Decimal?, aParentVersion As Decimal?)
        For Each newPreference In newPreferences
            ' The key is task, version, sequence and name. FirstOrDefault takes only the first
            ' match, so duplicate old entries are paired one at a time.
            Dim oldPreference = oldPreferences.Where(Function(lOldPreference) lOldPreference.Task = newPreference.Task _
                        AndAlso lOldPreference.TaskVersion = newPreference.TaskVersion _
                        AndAlso lOldPreference.Sequence = newPreference.Sequence _
                        AndAlso lOldPreference.Name = newPreference.Name).FirstOrDefault()
            ' The stored row is looked up with the parent id and version passed in, not with the
            ' DTO's own Task and TaskVersion. When no row is found, the result is Nothing and
            ' AddOrUpdate takes the add path.
            Dim rndvTkPref = Session.Context.RndvTkPref.FindFast(Session.Context, aParentId, aParentVersion, newPreference.Name, newPreference.Sequence)
            If oldPreference IsNot Nothing Then

                ' This removes the matched entry from the caller's list. Whatever is left after
                ' the loop counts as deleted, so the old list must be mutable and is changed in
                ' place.
                oldPreferences.Remove(oldPreference)

            End If
            ' The choice between add and update depends on whether the row exists, not on whether
            ' an old DTO matched. An existing row with no old DTO is compared against Nothing, so
            ' it counts as changed and is updated.
            AddOrUpdate(newPreference, oldPreference, rndvTkPref, aParentId, aParentVersion)
        Next

        'Not exist in new preferences but exist in old ones - delete them
        For Each itemFromDb In oldPreferences
            Dim entity = Session.Context.RndvTkPref.FindFast(Session.Context, itemFromDb.Task, itemFromDb.TaskVersion, itemFromDb.Name, itemFromDb.Sequence)
            ' The WHAT code is set before removal so the deleted row carries the change reason.
            entity.WHAT = What.ChangesInPreferences.ToString()
            ' Only the Else branch passes tokens to SetAuditWhatDescription. The first branch
            ' builds its dictionary from the raw name and value.
            If itemFromDb.Name.EndsWith("listRqLy") AndAlso itemFromDb.Name <> "rqlistRqLy" Then
                Dim tokens As New Dictionary(Of String, Object)
                tokens.Add("PREF_NAME", itemFromDb.Name)
                tokens.Add("PREF_VALUE", itemFromDb.Value)
            Else
                Dim tokens As New Dictionary(Of String, Object) From {
                    {"PREF_NAME", itemFromDb.DisplayedName},
                    {"PREF_VALUE", itemFromDb.DisplayedValue}
                }
                entity.SetAuditWhatDescription(entity.WHAT, Session, Nothing, tokens)

            End If


            Session.Context.RndvTkPref.RemoveFast(Session.Context, entity)
        Next
    End Sub

    Private Sub AddOrUpdate(aNewTaskDetail As TaskPreferenceDTO, aOldTaskDetail As TaskPreferenceDTO, aItemFromDb As RndvTkPref,
                                   aParentId As Decimal?, aParentVersion As Decimal?)
        If aItemFromDb Is Nothing Then
            AddTaskPreference(aNewTaskDetail, aParentId, aParentVersion)
            Return
        End If

        UpdateTaskPreference(aNewTaskDetail, aOldTaskDetail, aItemFromDb)
    End Sub

    Private Sub UpdateTaskPreference(aNewTaskPreference As TaskPreferenceDTO, aOldTaskPreference As TaskPreferenceDTO,
                                            aItemFromDb As RndvTkPref)
        ' This is a per-item comparison. If nothing differs, no mapping happens and the entity
        ' keeps its current values and WHAT.
        Dim objectsComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(TaskKeyDTO))

        If Not objectsComparer.Compare(aNewTaskPreference, aOldTaskPreference).Differences.Any() Then
            Return
        End If

        ' Copies the DTO fields onto the entity already loaded from the context.
        CustomMapper.Map(aNewTaskPreference, aItemFromDb)
        aItemFromDb.WHAT = What.UpdatesInPreferences.ToString()

        If aNewTaskPreference.Name.EndsWith("listRqLy") AndAlso aNewTaskPreference.Name <> "rqlistRqLy" Then
            Dim tokens As New Dictionary(Of String, Object)
            tokens.Add("PREF_NAME", aNewTaskPreference.Name)
            tokens.Add("PREF_VALUE", aNewTaskPreference.Value)
        Else
            Dim tokens As New Dictionary(Of String, Object) From {
        {"PREF_NAME", aNewTaskPreference.DisplayedName},
        {"PREF_VALUE", aNewTaskPreference.DisplayedValue}
    }
            aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Session, Nothing, tokens)

        End If
    End Sub

    Private Sub AddTaskPreference(aNewTaskDetail As TaskPreferenceDTO, aParentId As Decimal?, aParentVersion As Decimal?)
        Dim newItem = New RndvTkPref()
        CustomMapper.Map(aNewTaskDetail, newItem)
        newItem.WHAT = What.AddedNewPreferences.ToString()


        ' The version is overwritten from the parent after mapping, while the task id comes from
        ' the mapped DTO. If aParentVersion has no value, .Value throws.
        newItem.VERSION = aParentVersion.Value
        If aNewTaskDetail.Name.EndsWith("listRqLy") AndAlso aNewTaskDetail.Name <> "rqlistRqLy" Then
            Dim tokens As New Dictionary(Of String, Object)
            tokens.Add("PREF_NAME", aNewTaskDetail.Name)
            tokens.Add("PREF_VALUE", aNewTaskDetail.Value)
        Else
            Dim tokens As New Dictionary(Of String, Object) From {
        {"PREF_NAME", aNewTaskDetail.DisplayedName},
        {"PREF_VALUE", aNewTaskDetail.DisplayedValue}
    }
            newItem.SetAuditWhatDescription(newItem.WHAT, Session, Nothing, tokens)


        End If

        ' The row is added only after WHAT and any audit description are set, so it enters the
        ' context with them in place.
        Session.Context.RndvTkPref.AddFast(Session.Context, newItem)
    End Sub
End Class
End Namespace
