' Keeps launchpad shortcut widgets in step with request classes and works out which launchpad a
' user gets. For a new request class, two RndvWdg rows are built, one to create requests and one
' to open them. Both carry the class's UNIQUE_ID and OBJECT_TYPE "RndvRtCl". Renaming a class
' later finds those rows by the same pair and rewrites their text and URLs. Widget changes are
' only staged in Session.Context and are not saved here. GetUserLaunchpad falls back in turn from
' a user launchpad row, to a user preference, to GetLaunchpadPreference.
Imports System
Imports System.Transactions
Imports System.Linq.Expressions
Imports System.Data
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects

Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Launchpad
Imports RnD.BusinessLayer.Validator
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.Base
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Objects
Imports RnD.Common.Settings
Imports RnD.Common.Logging
Imports RnD.Common.Validator
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model.Metadata
Imports RnD.BusinessLayer.EF.Task
Imports System.Resources

Namespace Launchpad
    Partial Public Class Launchpad
        Inherits BusinessObject
        Implements ILaunchpad

#Region " Widgets Methods "

        Private Sub InsertRequestClassWidgets(item As RequestClassDTO)
            ' SingleOrDefault gives 0 when no RndvRtCl row has this request type, and throws when
            ' more than one does.
            Dim UniqueID As Decimal = Session.Context.RndvRtCl.Where(Function(x) x.RT_CL = item.RequestType).Select(Function(x) x.UNIQUE_ID).SingleOrDefault()
            Dim resources = GetResource("Resource")
            Dim taskMaintenance = New TaskTypes(Session)

            ' The create widget's description is the localized "Widget.Create" text plus the class
            ' description. Its URL embeds that description, so a rename must rewrite it in
            ' UpdateRequestClassWidgets.
            Dim widgetCreate = New Global.RnD.Model.EF.RndvWdg() With
            {
                .ACTION = WidgetAction.Create,
                .APPLIC = "General",
                .CATEGORY = WidgetCategory.ShortcutWidget,
                .DESCRIPTION = $"{resources.GetString("Widget.Create")} {item.Description}",
                .FEATURE = "RqMgt",
                .ICON = "icon-typeFormTaskWizard48",
                .LICENSE = LicenseType.None,
                .OBJECT_TYPE = "RndvRtCl",
                .TITLE = item.Description,
                .TYPE = WidgetType.Shortcut,
                .TK_TP = taskMaintenance.GetRequestClassCreateTaskType(item),
                .TOPIC = "RqNew",
                .UNIQUE_ID = UniqueID,
                .URL = $"Wizards/CreateRequestWizard/{item.Description}",
                .WDG = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvWdg)()
            }

            ' The open widget mirrors the create widget with a different action, icon, topic and
            ' task type. It gets its own WDG value from a separate SequenceGenerator call.
            Dim widgetOpen = New Global.RnD.Model.EF.RndvWdg() With
            {
                .ACTION = WidgetAction.Open,
                .APPLIC = "General",
                .CATEGORY = WidgetCategory.ShortcutWidget,
                .DESCRIPTION = $"{resources.GetString("Widget.Open")} {item.Description}",
                .FEATURE = "RqMgt",
                .ICON = "icon-typeFormTask48",
                .LICENSE = LicenseType.None,
                .OBJECT_TYPE = "RndvRtCl",
                .TITLE = item.Description,
                .TYPE = WidgetType.Shortcut,
                .TK_TP = taskMaintenance.GetRequestClassListTaskType(item),
                .UNIQUE_ID = UniqueID,
                .TOPIC = "RqOpen",
                .URL = $"Wizards/OpenRequestWizard/{item.Description}",
                .WDG = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvWdg)()
            }
            ' Both rows are only added to the context, so they persist only when the caller saves
            ' it.
            Session.Context.RndvWdg.AddFast(Session.Context, widgetCreate)
            Session.Context.RndvWdg.AddFast(Session.Context, widgetOpen)
        End Sub

        Private Sub UpdateRequestClassWidgets(item As RequestClassDTO)
            ' Matches the OBJECT_TYPE and UNIQUE_ID pair that InsertRequestClassWidgets stamps on
            ' both widgets.
            Dim widgets = Session.Context.RndvWdg.Where(Function(x) _
                       x.OBJECT_TYPE = "RndvRtCl" _
                       AndAlso x.UNIQUE_ID = item.UNIQUE_ID)

            Dim resources = GetResource("Resource")

            ' Every matched widget gets the new title, but only Open and Create widgets get a new
            ' description and URL. Renaming to "Stability", for example, gives the open widget the
            ' URL "Wizards/OpenRequestWizard/Stability".
            For Each w In widgets
                w.TITLE = item.Description
                If w.ACTION = WidgetAction.Open Then
                    w.DESCRIPTION = $"{resources.GetString("Widget.Open")} {item.Description}"
                    w.URL = $"Wizards/OpenRequestWizard/{item.Description}"
                End If
                If w.ACTION = WidgetAction.Create Then
                    w.DESCRIPTION = $"{resources.GetString("Widget.Create")} {item.Description}"
                    w.URL = $"Wizards/CreateRequestWizard/{item.Description}"
                End If

            Next

        End Sub

        Private Function GetUserLaunchpad(launchpadType As Enums.UserLaunchpadType) As Decimal
            ' SingleOrDefault throws if the user has two rows for the same launchpad type.
            Dim UserLaunchpad = Session.Context.RndvUsLp.Where(Function(x) x.US = Session.User.UserId _
                                        AndAlso x.LP_TP = launchpadType).SingleOrDefault
            If UserLaunchpad IsNot Nothing Then
                Return UserLaunchpad.LP
            Else
                ' With no user launchpad row, the user's stored preference string is used instead.
                Dim UserLaunchpadPreference = Session.Context.RndvPref.FindFast(Session.Context, "us", "Launchpad", 1).PREF_VALUE
                If UserLaunchpadPreference Is Nothing Then
                    Return GetLaunchpadPreference()
                Else
                    ' Decimal.Parse throws FormatException when the stored text is not numeric.
                    Return Decimal.Parse(UserLaunchpadPreference)
                End If
            End If
        End Function

#End Region

    End Class
End Namespace
