Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Task
    ''' <summary>
    ''' A user's own values of the preferences of a task version [RndvUsTkPref], keyed by user,
    ''' user version, task, task version, preference name and sequence.
    ''' </summary>
    Public Class UserTaskPreferences
        Inherits SessionObject

        ''' <summary>
        ''' The Operation that removes the user's value, so the task's own value applies again.
        ''' </summary>
        Private Const DeleteOperation As String = "Delete"

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Stores the user's value of one preference, or removes it when the Operation is
        ''' Delete.
        ''' </summary>
        Public Sub SaveUserTaskPreferences(aUserTaskPreference As UserTaskPreferenceDTO)
            Dim lItemFromDb = Session.Context.RndvUsTkPref.FindFast(Session.Context, aUserTaskPreference.User, aUserTaskPreference.UserVersion, aUserTaskPreference.Task,
                                                                    aUserTaskPreference.TaskVersion, aUserTaskPreference.Name, aUserTaskPreference.Sequence)
            If String.Equals(aUserTaskPreference.Operation, DeleteOperation, StringComparison.OrdinalIgnoreCase) Then
                If lItemFromDb IsNot Nothing Then Session.Context.RndvUsTkPref.RemoveFast(Session.Context, lItemFromDb)
                Return
            End If

            If lItemFromDb Is Nothing Then
                lItemFromDb = New RndvUsTkPref With {
                    .US = aUserTaskPreference.User,
                    .VERSION = aUserTaskPreference.UserVersion,
                    .TK = aUserTaskPreference.Task,
                    .TK_VERSION = aUserTaskPreference.TaskVersion,
                    .PREF_NAME = aUserTaskPreference.Name,
                    .SEQ = aUserTaskPreference.Sequence}
                Session.Context.RndvUsTkPref.AddFast(Session.Context, lItemFromDb)
            End If
            lItemFromDb.PREF_VALUE = aUserTaskPreference.Value
            lItemFromDb.INHERIT_PREF = aUserTaskPreference.InheritPreference
        End Sub

        ''' <summary>
        ''' Gives every user's preferences of the task's old version to its new version.
        ''' </summary>
        Public Sub DuplicateUserTaskPreferences(aTaskId As Decimal, aOldVersion As Decimal, aNewVersion As Decimal)
            For Each lPreference In Session.Context.RndvUsTkPref.AsNoTracking().Where(Function(x) x.TK = aTaskId AndAlso x.TK_VERSION = aOldVersion).ToList()
                lPreference.TK_VERSION = aNewVersion
                Session.Context.RndvUsTkPref.AddFast(Session.Context, lPreference)
            Next
        End Sub

    End Class
End Namespace
