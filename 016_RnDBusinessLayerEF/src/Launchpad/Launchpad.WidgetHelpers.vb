' Helper routines for the Launchpad business object that work through the session's EF context.
' They copy widget DTO data onto tracked widget and launchpad-widget entities, and delete a
' launchpad together with its links and owned widgets. They decide whether a widget is enabled
' from FAR rights and the user's task list, and resolve a widget's URL through a report header.
' They also build the license types the session holds. Removals and mappings only change tracked
' entities; nothing here saves them, so the caller must commit the context.
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Launchpad
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.UserManagement
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods

Namespace Launchpad

	Partial Public Class Launchpad
		Inherits BusinessObject
		Implements ILaunchpad

		Private Sub UpdateWidgetProperties(ByVal widget As WidgetDTO)
			' The widget row is found by its ID and then overwritten in place from the DTO.
			Dim widgetEntity = Me.Session.Context.RndvWdg.FindFast(Me.Session.Context, widget.ID)

			WidgetAssembler.Map(widget, widgetEntity)

		End Sub

		Private Sub UpdateLaunchpadWidgetProperties(ByVal launchpadId As Decimal, ByVal widget As WidgetDTO)
			' The link row is keyed by the launchpad and widget IDs together; SingleOrDefault
			' throws if more than one row matches that pair.
			Dim lpWdg = Me.Session.Context.RndvLpWdg.SingleOrDefault(Function(x) x.LP = launchpadId AndAlso x.WDG = widget.ID)

			LaunchpadWidgetAssembler.Map(widget, lpWdg)

		End Sub

		''' <summary>
		''' Only Basic, ReportViewer and Shortcut widgets lose their widget row. For other types, or
		''' for links with no loaded widget, just the link row is removed.
		''' </summary>
		Private Sub RemoveLaunchpadData(ByRef launchpadWidgets As List(Of RndvLpWdg), ByRef launchpadEntity As RndvLp)
			For Each lpWdg In launchpadWidgets
				If lpWdg.RndvWdg IsNot Nothing AndAlso lpWdg.RndvWdg.TYPE.In({WidgetType.Basic, WidgetType.ReportViewer, WidgetType.Shortcut}) Then
					Dim widget = Me.Session.Context.RndvWdg.FindFast(Me.Session.Context, lpWdg.RndvWdg.WDG)
					Me.Session.Context.RndvWdg.RemoveFast(Me.Session.Context, widget)
				End If
			Next
			' The link rows go before the launchpad row, so no removed launchpad keeps links.
			Me.Session.Context.RndvLpWdg.RemoveRange(launchpadWidgets)
			Me.Session.Context.RndvLp.RemoveFast(Me.Session.Context, launchpadEntity)

		End Sub

		''' <summary>
		''' A widget missing any of Applic, Feature or Topic starts enabled. Otherwise the FAR entry
		''' for the topic decides, and a topic with no entry throws. For example, a shortcut whose
		''' topic maps to True is still disabled when its task is absent from the user's task list.
		''' </summary>
		Private Function GetEnabledState(ByVal widget As WidgetDTO) As Boolean
			Dim isEnabled As Boolean
			If widget.Applic IsNot Nothing AndAlso widget.Feature IsNot Nothing AndAlso widget.Topic IsNot Nothing Then
				If New UserFAR(Me.Session).GetFAR(widget.Applic, widget.Feature).ContainsKey(widget.Topic) Then
					isEnabled = New UserFAR(Me.Session).GetFAR(widget.Applic, widget.Feature)(widget.Topic)
				Else
					Throw New BusinessException(String.Format(Me.GetTranslatedException("FARDoesNotExists"), widget.Applic, widget.Feature, widget.Topic))
				End If
			Else
				isEnabled = True
			End If

			If widget.Type = WidgetType.Shortcut Then
				Dim shortcut = Me.Session.Context.RndvWdgTkShortcut.FirstOrDefault(Function(x) x.WDG = widget.ID)
				' A shortcut counts as usable only if its task appears at least once in the user's
				' task list.
				If Me.Session.Context.RndvMyTkList.Count(Function(x) x.TK = shortcut.TK) = 0 Then
					isEnabled = False
				End If
			End If

			Return isEnabled
		End Function

		Private Function GetUrl(ByVal widget As WidgetDTO) As String
			' For a report widget with a unique ID that matches a report, the URL is the report
			' header's command. In every other case, the stored widget URL is returned.
			If widget.ObjectType = GetType(RndvRp).Name AndAlso widget.UniqueId.HasValue Then

				Dim reportEntity = Me.Session.Context.RndvRp.SingleOrDefault(Function(x) x.UNIQUE_ID = widget.UniqueId)

				If reportEntity IsNot Nothing Then
					Return Me.Report.GetHeader(reportEntity.RP).Command
				End If

			End If

			Return widget.Url
		End Function

		''' <summary>
		''' With Foundation, the list gets None plus one entry per licensed module and each combined
		''' type. For example, Foundation plus Specification gives None, SpecificationMgmt,
		''' QualityOrSpec and QualityOrSpecOrEquipment. Without Foundation, QualityTask alone gives
		''' None and QualityOrQualityTask, and any other case gives an empty list.
		''' </summary>
		Private Function GetAvailableLicenses() As List(Of LicenseType)
			Dim availableLicenses = New List(Of LicenseType)
			If Me.Session.Licenses.RnDSuiteFoundation Then
				availableLicenses.Add(LicenseType.None)
				If Me.Session.Licenses.RnDSuiteQualityManagement Then
					availableLicenses.Add(LicenseType.QualityMgmt)
				End If
				If Me.Session.Licenses.RnDSuiteSpecificationManagement Then
					availableLicenses.Add(LicenseType.SpecificationMgmt)
				End If
				If Me.Session.Licenses.RnDSuiteScc Then
					availableLicenses.Add(LicenseType.Scc)
				End If
				If Me.Session.Licenses.RnDSuiteEqMgt Then
					availableLicenses.Add(LicenseType.EquipmentMgmt)
				End If
				If Me.Session.Licenses.RnDSuiteCharts Then
					availableLicenses.Add(LicenseType.Charts)
				End If
				If Me.Session.Licenses.RnDSuiteReporting Then
					availableLicenses.Add(LicenseType.Reporting)
				End If
				If Me.Session.Licenses.RnDSuiteQualityManagement OrElse Me.Session.Licenses.RnDSuiteQualityTask Then
					availableLicenses.Add(LicenseType.QualityOrQualityTask)
				End If
				If Me.Session.Licenses.RnDSuiteQualityManagement OrElse Me.Session.Licenses.RnDSuiteSpecificationManagement Then
					availableLicenses.Add(LicenseType.QualityOrSpec)
				End If
				If Me.Session.Licenses.RnDSuiteQualityManagement OrElse Me.Session.Licenses.RnDSuiteSpecificationManagement OrElse Me.Session.Licenses.RnDSuiteEqMgt Then
					availableLicenses.Add(LicenseType.QualityOrSpecOrEquipment)
				End If
				Return availableLicenses
			ElseIf Me.Session.Licenses.RnDSuiteQualityTask Then
				availableLicenses.Add(LicenseType.None)
				availableLicenses.Add(LicenseType.QualityOrQualityTask)
				Return availableLicenses
			End If

			Return availableLicenses
		End Function

		Private Sub RemoveRequestClassWidgets(item As RequestClassDTO)
			' When changing the modeling type, all existing widgets for the licence classes should be deleted
			Dim requestClassWidgets = Me.Session.Context.
									RndvWdg.
									Where(Function(w) w.OBJECT_TYPE = NameOf(RndvRtCl) _
									AndAlso w.UNIQUE_ID = item.UNIQUE_ID)

			If requestClassWidgets IsNot Nothing Then
				For Each classWidget In requestClassWidgets
					Dim classLaunchpadWidgets = Me.Session.Context.
												RndvLpWdg.
												Where(Function(w) w.WDG = classWidget.WDG)

					If classLaunchpadWidgets IsNot Nothing Then
						' The launchpad links go before the widget itself, so no launchpad refers
						' to a removed widget.
						Me.Session.Context.RndvLpWdg.RemoveRange(classLaunchpadWidgets)
						Me.Session.Context.RndvWdg.RemoveFast(Me.Session.Context, classWidget)
					End If
				Next
			End If

		End Sub


	End Class

End Namespace
