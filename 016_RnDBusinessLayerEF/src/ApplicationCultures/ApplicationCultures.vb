' Reads and stores the current user's application culture as the "ApplicationCulture" user
' preference. GetHeader reads it through the session's user preferences.
' AddOrUpdateUserPreferences writes it straight into the RndvUsPref set of the session context: it
' inserts a row with sequence 1 when none exists for the user and otherwise overwrites that row's
' value.
Imports RnD.BusinessLayer.Interfaces.ApplicationCultures
Imports RnD.Common.Enums

Namespace ApplicationCultures

    Public Class ApplicationCultures
        Inherits Base.BusinessObject

        Implements IApplicationCultures

        ''' <summary>The user preference that holds the culture (the one Session.UserApplicationCulture reads).</summary>
        Private Const PreferenceName As String = "ApplicationCulture"

#Region " Constructor "

        Friend Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))

            MyBase.New(aSession)

        End Sub

#End Region

#Region "Public methods"

        Public Function GetHeader() As String Implements IApplicationCultures.GetHeader

            Return Session.User.Preferences.GetValue(PreferenceName)

        End Function

        ''' <summary>
        ''' The existence check and the insert or update each look the user up again through
        ''' GetUser, and all of them key the row by user id, preference name and sequence 1.
        ''' </summary>
        Friend Sub AddOrUpdateUserPreferences(aUserPreferencesObject As String) Implements BusinessLayer.Interfaces.ApplicationCultures.IApplicationCultures.AddOrUpdateUserPreferences

            Dim lUser As Global.RnD.Model.EF.RndvUs
            lUser = GetUser()
            If Session.Context.RndvUsPref.FindFast(Session.Context, lUser.US, PreferenceName, 1) Is Nothing Then
                InsertUserPreference(aUserPreferencesObject)
            Else
                UpdateUserPreference(aUserPreferencesObject)
            End If

        End Sub

#End Region

#Region "Private methods"

        Private Sub InsertUserPreference(aUserPreferencesObject As String)

            Dim lUser As Global.RnD.Model.EF.RndvUs = GetUser()
            Dim lPrefs As New Global.RnD.Model.EF.RndvUsPref

            lPrefs.US = lUser.US
            lPrefs.PREF_NAME = PreferenceName
            lPrefs.SEQ = 1
            lPrefs.PREF_VALUE = aUserPreferencesObject
            ' New rows are written with INHERIT_PREF "1" and the given value as PREF_VALUE;
            ' nothing in this class saves the context.
            lPrefs.INHERIT_PREF = "1"

            Session.Context.RndvUsPref.AddFast(Session.Context, lPrefs)
        End Sub

        Private Sub UpdateUserPreference(aUserPreferencesObject As String)

            Dim lUser As Global.RnD.Model.EF.RndvUs
            lUser = GetUser()
            ' Relies on the row that AddOrUpdateUserPreferences has just found, and changes that
            ' entity's value in place.
            Session.Context.RndvUsPref.FindFast(Session.Context, lUser.US, PreferenceName, 1).PREF_VALUE = aUserPreferencesObject
        End Sub

        ''' <summary>
        ''' Matches the RndvUs row whose US equals the session's user id; FirstOrDefault returns
        ''' Nothing when no row matches.
        ''' </summary>
        Private Function GetUser() As Global.RnD.Model.EF.RndvUs
            Dim lUser As Global.RnD.Model.EF.RndvUs = (From lUs As Global.RnD.Model.EF.RndvUs In Session.Context.RndvUs
                                            Where lUs.US = Session.User.UserId
                                            Select lUs).FirstOrDefault

            Return lUser
        End Function

#End Region

    End Class

End Namespace
