' Reads and saves the current user's application-language preference. GetPreference reads the
' value from the session user's loaded preferences. AddOrUpdateUserPreferences first loads the
' user's record into mUser through GetUser. It then looks for the preference row keyed by user,
' PreferenceName and sequence 1, and either inserts a new row or overwrites the stored value.
Imports System.Web.UI.WebControls
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.OutputData
Imports RnD.BusinessLayer.Interfaces.OutputData.Charttech
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common

Partial Public Class ApplicationLanguage : Inherits RnD.BusinessLayer.EF.Base.BusinessObject : Implements IApplicationLanguage

    ''' <summary>The user preference that holds the application language.</summary>
    Private Const PreferenceName As String = "ApplicationLanguage"

    ''' <summary>The session user's record; GetUser fills it.</summary>
    Private mUser As RndvUs

    Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetPreference() As String Implements IApplicationLanguage.GetPreference
        Return Session.User.Preferences.GetValue(PreferenceName)
    End Function

    Public Sub AddOrUpdateUserPreferences(ByVal aUserPreference As String) Implements IApplicationLanguage.AddOrUpdateUserPreferences
        ' This call must come first, because InsertUserPreference and UpdateUserPreference both
        ' read mUser.US and nothing else sets it.
        GetUser()

        ' InsertUserPreference also writes sequence 1, so a row added here is the row this lookup
        ' finds on later calls.
        Dim lRndvUsPref = Session.Context.RndvUsPref.FindFast(Session.Context, mUser.US, PreferenceName, 1)
        If lRndvUsPref Is Nothing Then
            InsertUserPreference(aUserPreference)
        Else
            UpdateUserPreference(aUserPreference)
        End If

    End Sub

    Private Sub InsertUserPreference(ByVal aUserPreferences As String)
        Dim lRndvUsPref = New RndvUsPref
        lRndvUsPref.US = mUser.US
        lRndvUsPref.PREF_NAME = PreferenceName
        lRndvUsPref.SEQ = 1
        lRndvUsPref.PREF_VALUE = aUserPreferences
        lRndvUsPref.INHERIT_PREF = "1"
        Session.Context.RndvUsPref.AddFast(Session.Context, lRndvUsPref)
    End Sub

    Private Sub UpdateUserPreference(ByVal aUserPreferences As String)
        ' The row is looked up again here rather than passed in from the caller, using the same
        ' user, name and sequence key.
        Session.Context.RndvUsPref.FindFast(Session.Context, mUser.US, PreferenceName, 1).PREF_VALUE = aUserPreferences
    End Sub

    Private Sub GetUser()
        ' FirstOrDefault returns Nothing when no record has the session user's id, and mUser is
        ' then Nothing.
        mUser = Session.Context.RndvUs.FirstOrDefault(Function(us) us.US = Session.User.UserId)
    End Sub

End Class
