' Keeps launchpads and their widget links in step with incoming DTOs, working through the shared
' Session.Context. MaintainRequestClassWidgets and UpdateLaunchpad both compare an old list with a
' new one. If the lists differ, they sort each entry into removed, changed or added and call the
' matching widget helper. CreateGlobalLaunchpad and CreateCustomLaunchpad take a new ID from
' SequenceGenerator and map the DTO onto a new RndvLp row. Then, for each widget, they call
' CreateWidgetIfNeeded, UpdateWidgetProperties and AddWidgetToLaunchpad in that order. A custom
' launchpad is also made the user's launchpad preference.
Imports EntityFramework.Extensions
Imports RnD.BusinessLayer.Interfaces.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.Messages.Interfaces
Imports RnD.Common.ProcessStatus
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.Messages
Imports RnD.Security.XFS
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports NodaTime
Imports RnD.Common.Utility
Imports System.Data.SqlClient
Imports RnD.Transactions
Imports DistributedLock
Imports System.Web.Configuration
Imports RnD.Model.EF.ExtensionMethods

Namespace Launchpad

    ''' <summary>
    ''' Launchpad business object that handles all the business logic of the Launchpads 
    ''' </summary>
    Partial Public Class Launchpad
        Inherits BusinessObject
        Implements ILaunchpad

#Region " INTERFACE IMPLEMENTATION "
        ''' <summary>
        ''' Check which request classes are new, updated or were removed and update the corresponding widgets
        ''' </summary>
        ''' <param name="oldItems">A list with the request classes saved in DB</param>
        ''' <param name="newItems">A list with the modified request classes</param>
        Friend Sub MaintainRequestClassWidgets(oldItems As List(Of RequestClassDTO), newItems As List(Of RequestClassDTO)) Implements ILaunchpad.MaintainRequestClassWidgets
            ' If the whole lists compare equal, nothing is touched; per-item work runs only when
            ' the comparer finds some difference.
            If Not CompareObjectsUtils.GetObjectComparer(GetType(RequestClassDTO)).Compare(oldItems, newItems).AreEqual Then
                For Each item In oldItems
                    ' Entries are matched by RequestType. SingleOrDefault throws if newItems holds
                    ' two entries with the same RequestType.
                    If newItems.Select(Function(rtcl) rtcl).SingleOrDefault(Function(x) x.RequestType = item.RequestType) Is Nothing Then
                        RemoveRequestClassWidgets(item)
                    End If
                Next

                ' For example, with old {A, B} and new {B', C}, the first loop removes A's
                ' widgets. This loop updates B only if B' differs from B, and inserts C.
                For Each item In newItems
                    Dim oldItem = oldItems.Select(Function(rtcl) rtcl).SingleOrDefault(Function(x) x.RequestType = item.RequestType)
                    If oldItem IsNot Nothing Then
                        Dim objectComparer = CompareObjectsUtils.GetObjectComparer(GetType(RequestClassDTO))
                        Dim comparisonResult = objectComparer.Compare(item, oldItem)

                        ' A matched pair with no differences is skipped, so unchanged request
                        ' classes keep their widgets as they are.
                        If comparisonResult.Differences.Any Then
                            UpdateRequestClassWidgets(item)
                        End If
                    Else
                        InsertRequestClassWidgets(item)
                    End If
                Next
            End If
        End Sub

        Friend Sub UpdateLaunchpad(lOldLaunchpad As LaunchpadDTO, aNewLaunchpad As LaunchpadDTO) Implements ILaunchpad.UpdateLaunchpad
            ' This uses the same equality gate as the request classes; identical widget lists
            ' cause no writes.
            If Not CompareObjectsUtils.GetObjectComparer(GetType(WidgetDTO)).Compare(lOldLaunchpad.Widgets, aNewLaunchpad.Widgets).AreEqual Then
                Dim lLaunchpadId = aNewLaunchpad.ID

                ' The filter runs before both loops. A personal widget that was on the old list is
                ' therefore missing from the new one, and the second loop unlinks it.
                If (aNewLaunchpad.Type = LaunchpadType.Global AndAlso aNewLaunchpad.Widgets.Any(Function(x) x.IsPersonal = ThreeState.Yes)) Then
                    'Don't allow Personalization on Global Launchpads
                    aNewLaunchpad.Widgets = aNewLaunchpad.Widgets.Where(Function(x) Not x.IsPersonal = ThreeState.Yes).ToList()
                End If

                For Each newWidget In aNewLaunchpad.Widgets
                    ' Widgets are matched by ID. A new widget with an ID not in the old list
                    ' counts as added.
                    Dim oldWidget = lOldLaunchpad.Widgets.FirstOrDefault(Function(x) x.ID = newWidget.ID)

                    If oldWidget Is Nothing Then
                        ' The widget must exist before it can be linked to the launchpad, so
                        ' creation comes first.
                        CreateWidgetIfNeeded(newWidget)
                        AddWidgetToLaunchpad(newWidget, lLaunchpadId)
                    Else
                        ' The launchpad ID is passed so the update applies to this launchpad's
                        ' link.
                        UpdateWidget(oldWidget, newWidget, lLaunchpadId)
                    End If
                Next

                ' This runs against the filtered new list, so anything dropped above is removed
                ' here.
                For Each oldWidget In lOldLaunchpad.Widgets
                    Dim newWidget = aNewLaunchpad.Widgets.FirstOrDefault(Function(x) x.ID = oldWidget.ID)

                    If (newWidget Is Nothing) Then
                        RemoveWidgetFromLaunchpad(oldWidget, lLaunchpadId)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates a global launchpad
        ''' </summary>
        ''' <param name="aLaunchpad">Launchpad to be created</param>
        Public Sub CreateGlobalLaunchpad(aLaunchpad As LaunchpadDTO) Implements ILaunchpad.CreateGlobalLaunchpad
            ' The ID is assigned before Map so the RndvLp row and every widget link share it.
            aLaunchpad.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvLp)
            aLaunchpad.Type = LaunchpadType.Global

            If (aLaunchpad.Widgets.Any(Function(x) x.IsPersonal = ThreeState.Yes)) Then
                'Don't allow Personalization on Global Launchpads
                aLaunchpad.Widgets = aLaunchpad.Widgets.Where(Function(x) Not x.IsPersonal = ThreeState.Yes).ToList()
            End If

            Dim newLpModel = New Global.RnD.Model.EF.RndvLp()
            LaunchpadAssembler.Map(aLaunchpad, newLpModel)

            Session.Context.RndvLp.AddFast(Session.Context, newLpModel)

            For Each widget In aLaunchpad.Widgets
                CreateWidgetIfNeeded(widget)

                ' Unlike UpdateLaunchpad, properties are written for every widget, new or
                ' existing.
                UpdateWidgetProperties(widget)

                AddWidgetToLaunchpad(widget, aLaunchpad.ID)
            Next
        End Sub

        Public Sub DiscardGlobalLaunchpad(launchpadId As Decimal) Implements ILaunchpad.DiscardGlobalLaunchpad
            ' The launchpad is looked up by its key, and the lines below assume it exists.
            Dim userLaunchpad = Session.Context.RndvLp.FindFast(Session.Context, launchpadId)

            ' The links are loaded into a list before RemoveLaunchpadData receives them.
            Dim launchpadFilter = Session.Context.RndvLpWdg.Where(Function(x) x.LP = userLaunchpad.LP).ToList()
            RemoveLaunchpadData(launchpadFilter, userLaunchpad)
            Dim prefDef = Session.Context.RndvPref.FindFast(Session.Context, "us", "Launchpad", 1)
            ' The preference is cleared only when its stored value is the discarded launchpad's ID
            ' as a string; other preferences stay.
            If prefDef.PREF_VALUE = userLaunchpad.LP.ToString() Then prefDef.PREF_VALUE = Nothing
        End Sub
#End Region

        ''' <summary>
        ''' Creates a custom launchpad or updates the widgets of an existing custom launchpad
        ''' </summary>
        Public Sub CreateCustomLaunchpad(launchpad As LaunchpadDTO) Implements ILaunchpad.CreateCustomLaunchpad
            ' A user has at most one custom launchpad, found by the "CUSTOM" short description and
            ' its owner.
            Dim currentUserId = Session.User.UserId
            'Check to see if the user already has a custom launchpad
            Dim existingLaunchpad = Session.Context.RndvLp.Where(Function(x) x.SHORT_DESC = "CUSTOM" AndAlso x.OWNER.Value = currentUserId)

            If (existingLaunchpad.Count <> 0) Then
                ' Only the first match is used.
                Dim lLaunchpadId = existingLaunchpad.FirstOrDefault().LP

                'In this circumstances, update the custom launchpad with the widgets contained in the current active Launchpad
                If (launchpad.ID <> lLaunchpadId) Then
                    ' When the incoming launchpad is not the custom one, every existing link is
                    ' dropped. The incoming widgets are then copied in, so the custom launchpad
                    ' mirrors the active one. If the IDs match, the widgets stay untouched and
                    ' only the preference is set.
                    Dim launchpadFilter = Session.Context.RndvLpWdg.Where(Function(x) x.LP = lLaunchpadId).ToList()
                    Session.Context.RndvLpWdg.RemoveRange(launchpadFilter)

                    For Each widget In launchpad.Widgets
                        CreateWidgetIfNeeded(widget)

                        UpdateWidgetProperties(widget)

                        AddWidgetToLaunchpad(widget, lLaunchpadId)
                    Next
                End If

                SetLaunchpadUsPref(lLaunchpadId, {currentUserId})
            Else
                ' A new custom launchpad gets a fresh sequence ID, "CUSTOM" as its short
                ' description, the current user as owner and the Personal type, so that the lookup
                ' above finds it next time.
                launchpad.ID = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvLp)
                launchpad.ShortDescription = "CUSTOM"
                launchpad.Owner = currentUserId
                launchpad.Type = LaunchpadType.Personal

                Dim newLpModel = New Global.RnD.Model.EF.RndvLp()
                LaunchpadAssembler.Map(launchpad, newLpModel)

                Session.Context.RndvLp.AddFast(Session.Context, newLpModel)

                For Each widget In launchpad.Widgets
                    CreateWidgetIfNeeded(widget)

                    UpdateWidgetProperties(widget)

                    AddWidgetToLaunchpad(widget, launchpad.ID)
                Next

                'Set the new created Launchpad as the User Defined Launchpd for the current User
                SetLaunchpadUsPref(launchpad.ID, {currentUserId})

                ' This links the user to the new launchpad with LP_TP = 1. The existing-launchpad
                ' branch adds no such row.
                Dim usRecord As New Global.RnD.Model.EF.RndvUsLp With {.US = currentUserId, .LP = launchpad.ID, .LP_TP = 1}
                Session.Context.RndvUsLp.AddFast(Session.Context, usRecord)
            End If
        End Sub
    End Class
End Namespace
