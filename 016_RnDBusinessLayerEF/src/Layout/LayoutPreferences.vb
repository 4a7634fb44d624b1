' Reads and saves the display preferences attached to one layout version through the session's
' entity context. Update does nothing unless the new list differs from the old one. When it does,
' Save pairs each new preference with an old one by layout, version, sequence and name, and
' AddOrUpdate then inserts or edits the matching row. Old entries left without a partner are
' deleted from the database. Each insert, change and delete stamps the row's WHAT field with an
' action code and records an audit description carrying the preference's displayed name and value.
Imports System.Linq.Expressions
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Layout
    Public Class LayoutPreferences
        Inherits Base.SessionObject
        Implements ILayoutPreferences

        Sub New(ByVal aSession As EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Rows are matched on both layout id and version. The query is returned unevaluated, so it
        ''' runs only when the caller enumerates it.
        ''' </summary>
        Public Function GetPreferencesForLayout(ByVal aLayoutId As Decimal, ByVal aLayoutVersion As Decimal) As IEnumerable(Of LayoutPreferenceDTO) Implements ILayoutPreferences.GetPreferencesForLayout
            Return Me.Session.Context.RndvLyPref.Where(Function(lyPref) lyPref.LY = aLayoutId And lyPref.VERSION = aLayoutVersion).Select(Function(lyPref) New LayoutPreferenceDTO With {.Name = lyPref.PREF_NAME, .Value = lyPref.PREF_VALUE, .Sequence = lyPref.SEQ, .Layout = lyPref.LY, .LayoutVersion = lyPref.VERSION})
        End Function

        Public Sub Update(newPreferences As List(Of LayoutPreferenceDTO), oldPreferences As List(Of LayoutPreferenceDTO), aParentID As Decimal?, aParentVersion As Decimal?) Implements ILayoutPreferences.Update
            ' A deep object comparison of the two whole lists; when nothing differs, no row is
            ' touched.
            If CompareObjectsUtils.GetObjectComparer().Compare(newPreferences, oldPreferences).Differences.Any() Then
                Me.Save(newPreferences, oldPreferences, aParentID, aParentVersion)
            End If
        End Sub

        Private Sub Save(newPreferences As List(Of LayoutPreferenceDTO), oldPreferences As List(Of LayoutPreferenceDTO), aParentId As Decimal?, aParentVersion As Decimal?)
            For Each newPreference In newPreferences
                ' Pairing needs all four keys to be equal, so a renamed or resequenced preference
                ' finds no partner; it is treated as new, and its old entry is later deleted.
                Dim newPreferenceFromDB As LayoutPreferenceDTO = oldPreferences.Where(Function(lOldPreference) lOldPreference.Layout = newPreference.Layout _
                                                                                              AndAlso lOldPreference.LayoutVersion = newPreference.LayoutVersion _
                                                                                              AndAlso lOldPreference.Sequence = newPreference.Sequence _
                                                                                              AndAlso lOldPreference.Name = newPreference.Name).FirstOrDefault()
                ' The database row is looked up by the parent id and version passed to Update, not
                ' by the DTO's own layout fields.
                Dim itemFromDb As RndvLyPref = Me.Session.Context.RndvLyPref.FindFast(Me.Session.Context, aParentId, aParentVersion, newPreference.Name, newPreference.Sequence)
                If Not newPreferenceFromDB Is Nothing Then
                    ' Removing the partner changes the caller's oldPreferences list; whatever
                    ' remains after this loop gets deleted. Example: old A,B with new A',C leaves
                    ' B, so A is updated, C added and B removed.
                    oldPreferences.Remove(newPreferenceFromDB)
                End If

                Me.AddOrUpdate(newPreference, newPreferenceFromDB, itemFromDb, aParentId, aParentVersion)
            Next

            ' delted
            For Each oldPreference In oldPreferences
                ' Deleted rows are located by the old entry's own layout and version. The WHAT
                ' code is set first because the audit call reads it.
                Dim itemFromDb As RndvLyPref = Me.Session.Context.RndvLyPref.FindFast(Me.Session.Context, oldPreference.Layout, oldPreference.LayoutVersion, oldPreference.Name, oldPreference.Sequence)
                itemFromDb.WHAT = What.LY_PREF_DELETE.ToString()
                Dim add As New Dictionary(Of String, Object) From {{"PREF_NAME", oldPreference.DisplayedName},
                                                                   {"PREF_VALUE", oldPreference.DisplayedValue}}
                itemFromDb.SetAuditWhatDescription(itemFromDb.WHAT, Me.Session, Nothing, add)
                Me.Session.Context.RndvLyPref.RemoveFast(Me.Session.Context, itemFromDb)
            Next
        End Sub

        Private Sub AddOrUpdate(aNewLayoutDetail As LayoutPreferenceDTO, aOldLayoutDetail As LayoutPreferenceDTO, aItemFromDb As RndvLyPref, aParentId As Decimal?, aParentVersion As Decimal?)
            ' Whether the row exists in the database, not whether an old DTO was paired, decides
            ' between insert and update.
            If aItemFromDb Is Nothing Then
                Me.AddLayoutPreference(aNewLayoutDetail, aParentId, aParentVersion)
            Else
                Me.UpdateLayoutPreference(aNewLayoutDetail, aOldLayoutDetail, aItemFromDb)
            End If
        End Sub

        Private Sub UpdateLayoutPreference(aNewLayoutPreference As LayoutPreferenceDTO, aOldLayoutPreference As LayoutPreferenceDTO, aItemFromDb As RndvLyPref)
            ' Unchanged preferences are skipped, so only edited rows are mapped and audited.
            If CompareObjectsUtils.GetObjectComparer().Compare(aNewLayoutPreference, aOldLayoutPreference).Differences.Any Then
                CustomMapper.Map(aNewLayoutPreference, aItemFromDb)

                aItemFromDb.WHAT = What.LY_PREF_UPD.ToString()
                Dim add As New Dictionary(Of String, Object) From {{"PREF_NAME", aNewLayoutPreference.DisplayedName},
                                                                   {"PREF_VALUE", aNewLayoutPreference.DisplayedValue}}
                aItemFromDb.SetAuditWhatDescription(aItemFromDb.WHAT, Me.Session, Nothing, add)
            End If
        End Sub

        Private Sub AddLayoutPreference(aNewLayoutDetail As LayoutPreferenceDTO, aParentId As Decimal?, aParentVersion As Decimal?)
            Dim newItemToDb As New RndvLyPref()

            CustomMapper.Map(aNewLayoutDetail, newItemToDb)
            newItemToDb.WHAT = What.LY_PREF_ADD.ToString()
            ' Requires aParentVersion to have a value, since reading Value on Nothing throws. Any
            ' version copied by the mapper is overwritten with the parent's.
            newItemToDb.VERSION = aParentVersion.Value

            Dim add As New Dictionary(Of String, Object) From {{"PREF_NAME", aNewLayoutDetail.DisplayedName},
                                                               {"PREF_VALUE", aNewLayoutDetail.DisplayedValue}}
            newItemToDb.SetAuditWhatDescription(newItemToDb.WHAT, Me.Session, Nothing, add)
            ' The new row is only attached to the context; nothing in this class saves the
            ' context.
            Me.Session.Context.RndvLyPref.AddFast(Me.Session.Context, newItemToDb)
        End Sub
    End Class
End Namespace
