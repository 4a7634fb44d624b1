' Builds the launchpad side-panel widget list and the extra task-shortcut properties for widgets,
' reading through the session's Entity Framework context. GetSidePanelWidgets queries widgets not
' yet on the launchpad, narrows them by license, type and personal ownership, then sets each one's
' enabled state and URL. GetShortcutsAdditionalProperties groups shortcut rows by widget and turns
' each row into a task filter. Along the way, GetValueForWidgetTaskKey resolves values written as
' {CF:name} by running a named default-value custom function. Failures in that function are logged
' and rethrown as BusinessException with translated text.
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ModelAssemblers.Launchpad
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Launchpad
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.CustomFunctionTypes
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Model.EF

Namespace Launchpad
Partial Public Class Launchpad
    Inherits BusinessObject
    Implements ILaunchpad

#Region "Public Methods"

    Friend Function GetSidePanelWidgets(aLaunchpadId As Decimal) As IEnumerable(Of WidgetDTO) Implements ILaunchpad.GetSidePanelWidgets
        Dim lAvailableLicenses As List(Of LicenseType) = GetAvailableLicenses()
        ' Materialized first so the widget query below can test membership against a plain list of
        ' IDs.
        Dim lWidgetsInLp As List(Of Decimal) = (From x In Session.Context.RndvLpWdg Where x.LP = aLaunchpadId Select x.WDG).ToList()
        Dim lWidgets As List(Of WidgetDTO) = (From x In Session.Context.RndvWdg Where
                                                  Not lWidgetsInLp.Contains(x.WDG) _
                                                  AndAlso lAvailableLicenses.Contains(x.LICENSE) _
                                                  AndAlso x.TYPE <> 0 _
                                                  AndAlso x.TYPE <> 3 _
                                                  AndAlso x.TYPE <> 4).Select(WidgetAssembler.RndvWdg_Dto).OrderBy(Function(x) x.Title).ToList()

        ' Runs in memory after the query, because EF cannot translate a call to this method into
        ' SQL.
        lWidgets = (lWidgets.Where(AddressOf UserHasAccessToWidget)).ToList()

        For Each lWidget In lWidgets
            lWidget.Enabled = GetEnabledState(lWidget)
            lWidget.Url = GetUrl(lWidget)
        Next
        Return lWidgets
    End Function

    ''' <summary>
    ''' A personal widget is hidden only when its creator is known and is someone else; a personal
    ''' widget with no CreatedBy stays visible.
    ''' </summary>
    Private Function UserHasAccessToWidget(aWidget As WidgetDTO) As Boolean
        If aWidget.IsPersonal = ThreeState.Yes AndAlso
            aWidget.CreatedBy IsNot Nothing AndAlso
           aWidget.CreatedBy <> Session.User.UserId Then
            Return False
        End If
        Return True
    End Function

    Friend Function ExecuteDefaultValueCustomFunction(lCustomFunctionName As String) As String
        Dim lResult As String = Nothing
        Dim lFunction As ITaskKeyDefaultValueFunction = Session.CustomFunctionResolver.GetCustomFunction(Of ITaskKeyDefaultValueFunction)(lCustomFunctionName)
        ' An unknown name fails here, before any timing scope or logging is entered.
        If lFunction Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), lCustomFunctionName))
        Try
            Using New CustomCodeStopwatchScope(Session, lFunction)
                lResult = lFunction.Execute()
            End Using
        Catch lEx As Exception
            ' The caught exception goes only to the log; the thrown BusinessException carries just
            ' the function name and interface name, not the original error.
            Dim lErrMessage As String = String.Format("Custom function invocation '{0}' of type '{1}' failed!",
                                                      lCustomFunctionName,
                                                      GetType(ITaskKeyDefaultValueFunction).Name)
            mLogger.Error(lErrMessage, lEx)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"),
                                                      lCustomFunctionName,
                                                      GetType(ITaskKeyDefaultValueFunction).Name))
        End Try
        Return lResult
    End Function

    Friend Function GetValueForWidgetTaskKey(aShortcutValue As String) As String
        ' The whole value must match, so "{CF:Today}" yields the name "Today", while "x{CF:Today}"
        ' or a plain value is returned unchanged.
        Dim lCustomFunctionShortcutPattern As Regex = New Regex("^\{CF:(.+)\}$")
        Dim lResult As String = aShortcutValue
        ' A null value skips the match and comes back as null.
        If aShortcutValue IsNot Nothing AndAlso lCustomFunctionShortcutPattern.IsMatch(aShortcutValue) Then
            Dim lCustomFunctionName As String = lCustomFunctionShortcutPattern.Replace(aShortcutValue, "$1")
            lResult = ExecuteDefaultValueCustomFunction(lCustomFunctionName)
        End If
        Return lResult
    End Function

    Friend Function GetShortcutsAdditionalProperties(aWidgetIds As Decimal()) As Dictionary(Of Decimal, ShortcutPropertiesDTO) Implements ILaunchpad.GetShortcutsAdditionalProperties
        Dim lShortcutPropertiesList As Dictionary(Of Decimal, ShortcutPropertiesDTO) = New Dictionary(Of Decimal, ShortcutPropertiesDTO)
        ' Widgets without shortcut rows form no group, so they get no entry in the result.
        Dim lWidgetTaskKeyShortcuts As List(Of IGrouping(Of Decimal, RndvWdgTkShortcut)) = (From x In Session.Context.RndvWdgTkShortcut Where aWidgetIds.Contains(x.WDG)).GroupBy(Function(x) x.WDG).ToList()
        For Each lGroup In lWidgetTaskKeyShortcuts
            ' This variable is reused by the inner For Each, so after that loop it holds the
            ' group's last row. That last row is what the version and expression lookups below
            ' use.
            Dim lShortcut As RndvWdgTkShortcut = lGroup.First()
            Dim lTaskFilterList As List(Of TaskFilterDTO) = New List(Of TaskFilterDTO)
            For Each lShortcut In lGroup
                ' A row with only VALUE set becomes a fixed "like" filter on rt_cl. That filter
                ' has no Sequence, and its value skips custom-function resolution.
                If lShortcut.COL_ID Is Nothing AndAlso lShortcut.COL_TP Is Nothing AndAlso lShortcut.OPERAT Is Nothing AndAlso lShortcut.VALUE IsNot Nothing Then
                    Dim lTaskReqFilter As New TaskFilterDTO() With {.ColumnID = "rt_cl", .ColumnType = "RndvRq", .Operator = "like", .Value = lShortcut.VALUE, .TaskId = lShortcut.TK}
                    lTaskFilterList.Add(lTaskReqFilter)
                Else
                    Dim lTaskFilter As New TaskFilterDTO() With {.ColumnID = lShortcut.COL_ID, .ColumnType = lShortcut.COL_TP, .Operator = lShortcut.OPERAT, .Value = GetValueForWidgetTaskKey(lShortcut.VALUE), .TaskId = lShortcut.TK, .Sequence = lShortcut.SEQ}
                    lTaskFilterList.Add(lTaskFilter)
                End If
            Next
            Dim lShortcutProperties = New ShortcutPropertiesDTO() With {.TaskFilterList = lTaskFilterList, .IsTaskVersionOutdated = False}
            Dim lMyTaskList As RndvMyTkList = (From x In Session.Context.RndvMyTkList Where x.TK = lShortcut.TK).FirstOrDefault()
            ' Flags the shortcut when its stored task version differs from the matching
            ' RndvMyTkList row; if there is no such row, it stays False.
            If lMyTaskList IsNot Nothing AndAlso lShortcut.VERSION <> lMyTaskList.VERSION Then
                lShortcutProperties.IsTaskVersionOutdated = True
            End If
            Dim lShortcutExpression As RndvWdgTkShortcutExpression = (From x In Session.Context.RndvWdgTkShortcutExpression Where x.WDG = lShortcut.WDG).FirstOrDefault()
            If lShortcutExpression IsNot Nothing Then
                lShortcutProperties.TaskFilterExpression = lShortcutExpression.EXPR
            End If
            ' Group keys are distinct widget IDs, so Add never meets a duplicate key here.
            lShortcutPropertiesList.Add(lGroup.Key, lShortcutProperties)
        Next
        Return lShortcutPropertiesList
    End Function

#End Region

End Class
End Namespace
