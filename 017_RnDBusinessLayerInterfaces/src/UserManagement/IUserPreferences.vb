' Declares preference reads by name, a variant for a task type and task that returns key-value
' pairs, and a read by name, type and applicable object. It also exposes four read-only typed
' creation preferences.
Imports System.Collections.Generic
Imports RnD.Common.Enums

Namespace UserManagement
    Public Interface IUserPreferences
        ''' <summary>
        ''' The GetValue overloads differ in return type: a single String here, and a list of pairs
        ''' when a task type and task are also given.
        ''' </summary>
        Function GetValue(ByVal aPreferenceName As String) As String
        Function GetValueByPrefName(ByVal aPreferenceName As String) As String
        Function GetValue(ByVal aPreferenceName As String, ByVal aTaskType As String, ByVal aTask As String) As List(Of KeyValuePair(Of String, String))
        ReadOnly Property ScCreatePg() As ScCreatePg
        ReadOnly Property RqCreateSc() As RqCreateSc
        ReadOnly Property SdCreateScPg() As SdCreateScPg
        ReadOnly Property WsCreateSc() As WsCreateSc
        Function GetValueByPrefNameAndApplicableObject(aPreferenceName As String, aPreferenceType As String, aApplicableObject As String) As String

    End Interface
End Namespace
