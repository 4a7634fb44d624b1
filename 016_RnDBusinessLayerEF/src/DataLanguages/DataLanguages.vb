' Lists the available data languages, flagging the one the user has chosen, and saves that choice
' as a user preference. GetHeaders maps each language row to a DataLanguageDTO with
' CustomMapper.RndvLang_FullDto. It marks a DTO as selected when its ID, as text, equals the
' stored preference, and then sorts the list by Description. Saving goes through the interface
' member, which forwards to AddOrUpdateUserPreferences. That method checks for an existing row
' keyed by user, PreferenceName and sequence 1, then inserts or updates it. The language ID is
' stored as text, which is the same form GetHeaders compares against.
Imports System.Web.UI.WebControls
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.DataLanguages
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.OutputData
Imports RnD.BusinessLayer.Interfaces.OutputData.Charttech
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common

Namespace DataLanguages

    Partial Public Class DataLanguages : Inherits RnD.BusinessLayer.EF.Base.BusinessObject : Implements IDataLanguages

#Region "Properties"

        ''' <summary>The user preference that holds the data language's id.</summary>
        Private Const PreferenceName As String = "DataLanguage"

        Private Property RnDConnection As RnDConnection

#End Region

#Region "Constructor"

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Methods"

        Public Function GetHeaders() As List(Of RnD.BusinessLayer.Interfaces.Model.DataLanguageDTO) Implements IDataLanguages.GetHeaders

            Dim lDataLanguageHeaders As New List(Of DataLanguageDTO)

            ' The identity Select hands each entity unchanged to the mapper, so the loop works on
            ' DTOs rather than on entities.
            Dim lQuery = Session.Context.RndvLang.Select(Function(lSample) lSample).Select(CustomMapper.RndvLang_FullDto)
            ' The value comes from the session user's loaded preferences, not from the RndvUsPref
            ' rows this class writes.
            Dim userPref As String = Session.User.Preferences.GetValue(PreferenceName)
            For Each lRndvLang In lQuery
                lRndvLang.IsSelected = False
                ' The match is on text, so a stored "3" selects the language whose ID is 3. If no
                ' preference is stored, every DTO stays unselected.
                If (userPref IsNot Nothing AndAlso userPref = lRndvLang.ID.ToString()) Then
                    lRndvLang.IsSelected = True
                End If
                If lRndvLang IsNot Nothing Then
                    lDataLanguageHeaders.Add(lRndvLang)
                End If
            Next

            ' Sorting happens in memory after the loop, so the result is ordered by Description
            ' whatever order the query returns.
            Return lDataLanguageHeaders.OrderBy(Function(x) x.Description).ToList

        End Function

        ''' <summary>
        ''' This is Friend so code in the same assembly can call it directly. The interface member
        ''' IDataLanguages_AddOrUpdateUserPreferences only forwards to it.
        ''' </summary>
        Friend Sub AddOrUpdateUserPreferences(aUserPreferencesObject As DataLanguageDTO)

            Dim lUser As RndvUs = GetUser()

            ' InsertUserPreference writes this same user, name and sequence 1 key, so a later call
            ' finds the inserted row and updates it.
            Dim lRndvUsPref = Session.Context.RndvUsPref.FindFast(Session.Context, lUser.US, PreferenceName, 1)
            If lRndvUsPref Is Nothing Then
                InsertUserPreference(aUserPreferencesObject)
            Else
                UpdateUserPreference(aUserPreferencesObject)
            End If

        End Sub

        Private Sub IDataLanguages_AddOrUpdateUserPreferences(aUserPreferencesObject As DataLanguageDTO) Implements IDataLanguages.AddOrUpdateUserPreferences
            AddOrUpdateUserPreferences(aUserPreferencesObject)
        End Sub

        Private Sub InsertUserPreference(aUserPreferencesObject As DataLanguageDTO)

            ' Each helper loads the user again with GetUser instead of receiving it from the
            ' caller.
            Dim lUser As RndvUs = GetUser()

            Dim lRndvUsPref = New RndvUsPref
            lRndvUsPref.US = lUser.US
            lRndvUsPref.PREF_NAME = PreferenceName
            lRndvUsPref.SEQ = 1
            ' The ID is stored as text, which is the form GetHeaders compares against when it
            ' marks the selected language.
            lRndvUsPref.PREF_VALUE = aUserPreferencesObject.ID.ToString()
            lRndvUsPref.INHERIT_PREF = "1"
            Session.Context.RndvUsPref.AddFast(Session.Context, lRndvUsPref)

        End Sub

        Private Sub UpdateUserPreference(aUserPreferencesObject As DataLanguageDTO)

            Dim lUser As RndvUs = GetUser()

            Dim lRndvUsPref = Session.Context.RndvUsPref.FindFast(Session.Context, lUser.US, PreferenceName, 1)
            lRndvUsPref.PREF_VALUE = aUserPreferencesObject.ID.ToString()

        End Sub

        Private Function GetUser() As RndvUs
            ' FirstOrDefault returns Nothing when no record has the session user's id.
            GetUser = Session.Context.RndvUs.Where(Function(lUs) lUs.US = Session.User.UserId).Select(Function(lUs) lUs).FirstOrDefault
        End Function

#End Region

    End Class

End Namespace
