' Reads user preference values through the session's database context, and exposes some of them as
' typed enum settings. Each of the four read-only properties passes a fixed key to the
' single-argument GetValue, which looks it up among the 'us'-type preferences, and converts the
' string with EnumConverter. Other lookups query the RndvPref set directly, or a task-level
' preference function. Every method rejects an empty preference name, and raises BusinessException
' when the needed row is missing. All members carry the "UNAUTHORIZED" permission marker.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Security.Attributes

Namespace UserManagement
    Public Class UserPreferences
        Inherits SessionObject
        Implements IUserPreferences

        ''' <summary>
        ''' The session is handed to SessionObject; every lookup below reads Session.Context from
        ''' it.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public ReadOnly Property ScCreatePg As ScCreatePg Implements IUserPreferences.ScCreatePg
            <AllowedPermissions("UNAUTHORIZED")> Get
                ' A missing preference is not defaulted here: GetValue's BusinessException
                ' propagates out of the property read.
                Return EnumConverter.ConvertScCreatePg(GetValue("scCreatePg"))
            End Get

        End Property

        Public ReadOnly Property SdCreateScPg As SdCreateScPg Implements IUserPreferences.SdCreateScPg
            <AllowedPermissions("UNAUTHORIZED")> Get
                Return EnumConverter.ConvertSdCreateScPg(GetValue("sdCreateScPg"))
            End Get
        End Property

        Public ReadOnly Property RqCreateSc As RqCreateSc Implements IUserPreferences.RqCreateSc
            <AllowedPermissions("UNAUTHORIZED")> Get
                Return EnumConverter.ConvertRqCreateSc(GetValue("rqCreateSc"))
            End Get

        End Property

        Public ReadOnly Property WsCreateSc As WsCreateSc Implements IUserPreferences.WsCreateSc
            <AllowedPermissions("UNAUTHORIZED")> Get
                Return EnumConverter.ConvertWsCreateSc(GetValue("wsCreateSc"))
            End Get

        End Property

        <AllowedPermissions("UNAUTHORIZED")>
        Public Function GetValueByPrefName(aPreferenceName As String) As String Implements IUserPreferences.GetValueByPrefName
            If String.IsNullOrEmpty(aPreferenceName) Then
                Throw New BusinessException(GetTranslatedException("PreferenceRequired"))
            End If
            ' Only the name is matched, so SingleOrDefault throws if several rows share that name
            ' under different types or objects; GetValueByPrefNameAndApplicableObject narrows the
            ' match for that case.
            Dim pref As RndvPref = Session.Context.RndvPref.SingleOrDefault(Function(x) x.PREF_NAME = aPreferenceName)
            If pref Is Nothing Then
                Throw New BusinessException(String.Format(CustomConstants.Culture, "Preference {0} does not exist!", aPreferenceName))
            Else
                Return pref.PREF_VALUE
            End If
        End Function

        <AllowedPermissions("UNAUTHORIZED")>
        Public Function GetValue(aPreferenceName As String) As String Implements IUserPreferences.GetValue
            If String.IsNullOrEmpty(aPreferenceName) Then
                Throw New BusinessException(GetTranslatedException("PreferenceRequired"))
            End If
            ' The first argument restricts the lookup to preferences of type 'us'. More than one
            ' returned row makes SingleOrDefault throw instead of picking one.
            Dim pref = Session.Context.RndfGetUsPrefList("us", aPreferenceName).SingleOrDefault
            If pref Is Nothing Then
                Throw New BusinessException(String.Format(CustomConstants.Culture, "Preference {0} of type 'us' does not exist!", aPreferenceName))
            Else
                Return pref.PREF_VALUE
            End If
        End Function

        <AllowedPermissions("UNAUTHORIZED")>
        Public Function GetValue(aPreferenceName As String, aTaskType As String, aTask As String) As List(Of KeyValuePair(Of String, String)) Implements IUserPreferences.GetValue
            If String.IsNullOrEmpty(aPreferenceName) Then
                Throw New BusinessException(GetTranslatedException("PreferenceRequired"))
            End If
            Dim task As String
            Dim taskNumber As Decimal
            ' A numeric task string is taken as a task number and resolved to the name of its
            ' active version; any other string is used as the task name directly. For example,
            ' "12" becomes the SHORT_DESC of the active row with TK = 12.
            If Decimal.TryParse(aTask, taskNumber) Then

                Dim version = Session.Context.RndvTk.Where(Function(lTk) lTk.TK = taskNumber AndAlso lTk.ACTIVE = NullableBool.True).SingleOrDefault()
                If version Is Nothing Then
                    ' Having no active version ends the call here, and having two active versions
                    ' makes SingleOrDefault throw.
                    Throw New BusinessException(String.Format(GetTranslatedException("TaskActiveVersion"), aTask))
                End If
                task = version.SHORT_DESC
            Else
                task = aTask
            End If
            ' Each pair is keyed by the caller's original aTask, not by the resolved name, so "12"
            ' stays the key. No matching rows yield an empty list rather than an error.
            Dim preferences = Session.Context.RndfGetUsTkPrefList(aTaskType, task, aPreferenceName).ToList.
                Select(Function(tkPrefList) New KeyValuePair(Of String, String)(aTask, tkPrefList.PREF_VALUE)).ToList()
            Return preferences
        End Function

        <AllowedPermissions("UNAUTHORIZED")>
        Public Function GetValueByPrefNameAndApplicableObject(aPreferenceName As String, aPreferenceType As String, aApplicableObject As String) As String Implements IUserPreferences.GetValueByPrefNameAndApplicableObject
            ' Only the name and type are required; aApplicableObject is passed to the filter
            ' unchecked.
            If String.IsNullOrEmpty(aPreferenceName) OrElse String.IsNullOrEmpty(aPreferenceType) Then
                Throw New BusinessException(GetTranslatedException("PreferenceRequired"))
            End If
            Dim pref As RndvPref = Session.Context.RndvPref.SingleOrDefault(Function(x) x.PREF_NAME = aPreferenceName AndAlso x.PREF_TP = aPreferenceType AndAlso x.APPLICABLE_OBJ = aApplicableObject)
            If pref Is Nothing Then
                ' The message names only the preference, not the type or applicable object that
                ' were also matched.
                Throw New BusinessException(String.Format(CustomConstants.Culture, "Preference {0} does not exist!", aPreferenceName))
            Else
                Return pref.PREF_VALUE
            End If
        End Function
    End Class
End Namespace
