' Keeps track of which launchpad each user sees, using two linked records. The first is a set of
' user-launchpad rows in RndvUsLp, where LP_TP 0 marks the launchpad assigned to a user and LP_TP
' 1 rows are checked before a preference is overwritten. The second is the per-user "Launchpad"
' preference at sequence 1 in RndvUsPref, which holds a launchpad id as text. A system-wide
' "Launchpad" preference of type "us" in RndvPref holds the default. SetAssignedUsLp rewrites each
' user's LP_TP 0 row and then calls SetLaunchpadUsPref so the preference follows.
' DiscardCustomLaunchpad falls back from the personal launchpad to the assigned one.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.Widget
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.Common.Enums
Imports RnD.Common.Logging
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Patterns.Diagnostics


Namespace Launchpad
    Partial Public Class Launchpad
        Inherits BusinessObject
        Implements ILaunchpad


#Region "Update"

#Region "Global Launchpad"

        <Log>
        Public Sub DiscardCustomLaunchpad() Implements ILaunchpad.DiscardCustomLaunchpad
            Dim currentUserId As Decimal = Session.User.UserId
            ' SingleOrDefault allows at most one personal launchpad per user; a second one makes
            ' this throw.
            Dim customLaunchpad = Session.Context.RndvLp.SingleOrDefault(Function(x) x.OWNER = currentUserId AndAlso x.TYPE = LaunchpadType.Personal)
            ' ToList fixes the widget list before RemoveLaunchpadData changes the context.
            Dim customWidgets = Session.Context.RndvLpWdg.Where(Function(x) x.LP = customLaunchpad.LP).ToList()

            RemoveLaunchpadData(customWidgets, customLaunchpad)

            Dim assignedUsLp = Session.Context.RndvUsLp.SingleOrDefault(Function(usLp) usLp.US = currentUserId AndAlso usLp.LP_TP = 0)
            Dim activeLaunchpadPref = FindFast(Session.Context.RndvUsPref, Session.Context, currentUserId, "Launchpad", 1)

            ' With no assigned launchpad, the preference is removed instead of pointing at
            ' nothing. Otherwise, for an assigned LP 12, PREF_VALUE becomes "12".
            If IsNothing(assignedUsLp) Then
                RemoveFast(Session.Context.RndvUsPref, Session.Context, activeLaunchpadPref)
            Else
                activeLaunchpadPref.PREF_VALUE = CStr(assignedUsLp.LP)
            End If

            'This row only exists if there is a customization for the respective launchpad -> delete it (leads to the respective user's customLayout being deleted by cascade)
            Dim activeUsLp = FindFast(Session.Context.RndvUsLp, Session.Context, currentUserId, customLaunchpad.LP)
            RemoveFast(Session.Context.RndvUsLp, Session.Context, activeUsLp)

        End Sub

        <Log>
        Friend Sub SetLaunchpadPref(launchpadId As Decimal) Implements ILaunchpad.SetLaunchpadPref
            ' The system preference is looked up by type "us", name "Launchpad" and sequence 1,
            ' and is created on first use.
            Dim activeLaunchpadPref = FindFast(Session.Context.RndvPref, Session.Context, "us", "Launchpad", 1)
            If IsNothing(activeLaunchpadPref) Then
                Dim preference = New RndvPref() With {
                    .PREF_TP = "us",
                    .PREF_NAME = "Launchpad",
                    .SEQ = 1,
                    .PREF_VALUE = launchpadId.ToString(),
                    .APPLICABLE_OBJ = "Launchpad",
                    .CATEGORY = "Launchpad",
                    .DESCRIPTION = "Default System Launchpad"
                }
                AddFast(Session.Context.RndvPref, Session.Context, preference)
            Else
                activeLaunchpadPref.PREF_VALUE = launchpadId.ToString()
            End If
        End Sub

        <Log>
        Friend Sub SetLaunchpadUsPref(launchpadId As Decimal, userIds As Decimal()) Implements ILaunchpad.SetLaunchpadUsPref
            For Each userId As Decimal In userIds
                ' The user preference is found by user id, name and sequence 1. If missing, a new
                ' one is created with INHERIT_PREF "1".
                Dim activeLaunchpadUsPref = FindFast(Session.Context.RndvUsPref, Session.Context, userId, "Launchpad", 1)
                If IsNothing(activeLaunchpadUsPref) Then
                    Dim preference = New RndvUsPref() With {
                        .US = userId,
                        .PREF_NAME = "Launchpad",
                        .SEQ = 1,
                        .PREF_VALUE = launchpadId.ToString(),
                        .INHERIT_PREF = "1"
                    }
                    AddFast(Session.Context.RndvUsPref, Session.Context, preference)
                ElseIf Not Session.Context.RndvUsLp.Any(Function(usLp) usLp.LP = CType(activeLaunchpadUsPref.PREF_VALUE, Decimal) AndAlso usLp.US = userId AndAlso usLp.LP_TP = 1) Then
                    activeLaunchpadUsPref.PREF_VALUE = launchpadId.ToString()
                End If
            Next userId
        End Sub

        <Log>
        Friend Sub SetAssignedUsLp(launchpadId As Decimal, users As AssignUnassignLpForUsersDTO) Implements ILaunchpad.SetAssignedUsLp
            For Each assignedUserId As Decimal In users.AssignedUserIds
                ' SingleOrDefault expects at most one LP_TP 0 row per user; more than one throws.
                Dim assignedUsLp = Session.Context.RndvUsLp.Where(Function(x) x.US = assignedUserId AndAlso x.LP_TP = 0).SingleOrDefault()
                Dim rndvUsLpToAdd = New RndvUsLp() With {
                    .US = assignedUserId,
                    .LP = launchpadId,
                    .LP_TP = 0}
                If IsNothing(assignedUsLp) Then
                    AddFast(Session.Context.RndvUsLp, Session.Context, rndvUsLpToAdd)
                ElseIf assignedUsLp.LP <> launchpadId Then
                    RemoveFast(Session.Context.RndvUsLp, Session.Context, assignedUsLp)
                    AddFast(Session.Context.RndvUsLp, Session.Context, rndvUsLpToAdd)
                End If
                ' This runs even when the row was unchanged, so the preference is synced on every
                ' call, subject to the LP_TP 1 check.
                SetLaunchpadUsPref(launchpadId, {assignedUserId})
            Next assignedUserId


            For Each unassignedUserId As Decimal In users.UnassignedUserIds
                Dim unassignedUsLp = Session.Context.RndvUsLp.Where(Function(x) x.US = unassignedUserId AndAlso x.LP_TP = 0).SingleOrDefault()
                ' The user's LP_TP 0 row is removed whichever launchpad it references, not only
                ' launchpadId.
                If unassignedUsLp Is Nothing = False Then RemoveFast(Session.Context.RndvUsLp, Session.Context, unassignedUsLp)


                Dim activeLaunchpadUsPref = FindFast(Session.Context.RndvUsPref, Session.Context, unassignedUserId, "Launchpad", 1)
                If Not IsNothing(activeLaunchpadUsPref) Then
                    ' The preference is dropped only if its text equals launchpadId.ToString(), so
                    ' it must match the text form written by the setters in this class.
                    If activeLaunchpadUsPref.PREF_VALUE.Equals(launchpadId.ToString()) Then RemoveFast(Session.Context.RndvUsPref, Session.Context, activeLaunchpadUsPref)
                End If
            Next unassignedUserId
        End Sub

        <Log>
        Friend Sub SetActiveLaunchpad(launchpadId As Decimal) Implements ILaunchpad.SetActiveLaunchpad
            Dim currentUserId As Decimal = Session.User.UserId
            ' Unlike SetLaunchpadUsPref, this overwrites the current user's preference without
            ' checking for LP_TP 1 rows.
            Dim activeLaunchpadUsPref = FindFast(Session.Context.RndvUsPref, Session.Context, currentUserId, "Launchpad", 1)
            If IsNothing(activeLaunchpadUsPref) Then
                Dim userLaunchpadPref = New RndvUsPref() With {
                    .US = currentUserId,
                    .PREF_NAME = "Launchpad",
                    .SEQ = 1,
                    .PREF_VALUE = launchpadId.ToString(),
                    .INHERIT_PREF = "1"
                }
                AddFast(Session.Context.RndvUsPref, Session.Context, userLaunchpadPref)
            Else
                activeLaunchpadUsPref.PREF_VALUE = launchpadId.ToString()
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
