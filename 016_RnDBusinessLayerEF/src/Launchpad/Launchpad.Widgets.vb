' Adds and removes launchpad widgets and their task shortcut filters through the session's Entity
' Framework context. Saving a task shortcut widget checks that the task exists, fills in missing
' filter sequences, copies version and personal flag from the task definition, and assigns a
' generated ID and creator. It then adds the widget row, one filter row per filter and an optional
' expression row, all keyed by that ID. Deleting a shortcut widget removes the filter rows and
' expression before the widget row. Private helpers create widgets, link them to or unlink them
' from a launchpad, and update properties only when the old and new DTOs differ.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Authentication
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace Launchpad
Partial Public Class Launchpad
    Inherits Base.BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Launchpad.ILaunchpad

    Friend Sub SaveTaskShortcutWidget(aWidget As TaskShortcutWidgetDTO) Implements RnD.BusinessLayer.Interfaces.Launchpad.ILaunchpad.SaveTaskShortcutWidget

        ' The task is matched by TK alone, so the first matching definition supplies the version
        ' used for the widget and for the detail lookup below.
        Dim taskDefinition As RndvMyTkList = Me.Session.Context.RndvMyTkList.FirstOrDefault(Function(x) x.TK = aWidget.Task)

        If taskDefinition Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("GetTaskDefinitionFailed")))
        End If

        ' A filter without a sequence gets the current maximum plus one, with null counted as 0,
        ' so sequences 1, null, null become 1, 2, 3.
        For Each filter As TaskFilterDTO In aWidget.FilterList
            If filter.Sequence Is Nothing Then
                filter.Sequence = aWidget.FilterList.Max(Function(x) If(x.Sequence Is Nothing, 0D, x.Sequence.Value)) + 1
            End If
        Next

        ' The caller's version and personal flag are overwritten by the task definition's values.
        aWidget.Version = taskDefinition.VERSION
        aWidget.IsPersonal = taskDefinition.IS_PERSONAL_TASK

        ' The ID is generated before mapping so the widget row, filter rows and expression row all
        ' share it.
        aWidget.ID = SequenceGenerator.GetSequence(Of RndvWdg)()
        aWidget.CreatedBy = Me.Session.User.UserId

        Dim efWidget = New RndvWdg()
        WidgetAssembler.Map(aWidget, efWidget)
        Me.Session.Context.RndvWdg.AddFast(Me.Session.Context, efWidget)

        Dim efWidgetFilterList As New List(Of RndvWdgTkShortcut)
        ' The task detail rows for this task and version are loaded once, and each filter below is
        ' matched against them in memory.
        Dim taskKeys = Me.Session.Context.RndvTkDetails.Where(Function(x) x.TK = taskDefinition.TK AndAlso x.VERSION = taskDefinition.VERSION).OrderBy(Function(x) x.ORDER_NR).ToList()
        For Each filter As TaskFilterDTO In aWidget.FilterList
            Dim filterItem As New RndvWdgTkShortcut() With {
                .WDG = aWidget.ID,
                .TK = aWidget.Task,
                .VERSION = aWidget.Version,
                .SEQ = filter.Sequence.Value,
                .COL_ID = filter.ColumnID,
                .COL_TP = filter.ColumnType,
                .OPERAT = filter.Operator
            }
            ' An "rt_cl" filter keeps only its value, and its column, type and operator are stored
            ' as Nothing.
            If filter.ColumnID = "rt_cl" Then
                filterItem.COL_ID = Nothing
                filterItem.COL_TP = Nothing
                filterItem.OPERAT = Nothing
                filterItem.VALUE = filter.Value
            Else
                ' Only a filter whose column has a detail row may have its value replaced by that
                ' row's default, and other filters keep the caller's value.
                Dim taskKey = taskKeys.FirstOrDefault(Function(x) x.COL_ID = filter.ColumnID)
                If taskKey IsNot Nothing Then
                    filterItem.VALUE = GetFilterValue(filter, taskKey)
                Else
                    filterItem.VALUE = filter.Value
                End If
            End If
            efWidgetFilterList.Add(filterItem)
        Next
        Me.Session.Context.RndvWdgTkShortcut.AddRange(efWidgetFilterList)
        ' An expression row is added only for a non-empty expression.
        If Not String.IsNullOrEmpty(aWidget.FilterExpression) Then
            Me.Session.Context.RndvWdgTkShortcutExpression.Add(New RndvWdgTkShortcutExpression() With {
                    .WDG = aWidget.ID,
                    .EXPR = aWidget.FilterExpression
            })
        End If
    End Sub

    ''' <summary>
    ''' Returns the detail row's default when the whole default has the form {CF:...}, and the
    ''' filter's own value otherwise, so "{CF:x}" is kept as is but "abc" yields the filter value.
    ''' </summary>
    Private Function GetFilterValue(aFilter As TaskFilterDTO, aTaskKey As RndvTkDetails) As String
        Dim regexMatchCustomFunction = New System.Text.RegularExpressions.Regex("^\{CF:(.+)\}$")
        If aTaskKey.DEF_VAL IsNot Nothing AndAlso regexMatchCustomFunction.IsMatch(aTaskKey.DEF_VAL) Then
            Return aTaskKey.DEF_VAL
        End If
        Return aFilter.Value
    End Function

    Friend Sub DeleteWidget(widget As WidgetDTO) Implements RnD.BusinessLayer.Interfaces.Launchpad.ILaunchpad.DeleteWidget
        ' Widgets of other types are left untouched.
        If widget.Type = WidgetType.Shortcut Then
            Dim wdgTkSC As System.Linq.IQueryable(Of RndvWdgTkShortcut) = Me.Session.Context.RndvWdgTkShortcut.Where(Function(x) x.WDG = widget.ID)
            If wdgTkSC IsNot Nothing Then
                Me.Session.Context.RndvWdgTkShortcut.RemoveRange(wdgTkSC)
            End If
            Dim wdgTkExpr As RndvWdgTkShortcutExpression = Me.Session.Context.RndvWdgTkShortcutExpression.FirstOrDefault(Function(x) x.WDG = widget.ID)
            If wdgTkExpr IsNot Nothing Then
                Me.Session.Context.RndvWdgTkShortcutExpression.Remove(wdgTkExpr)
            End If

            Dim efWidget As RndvWdg = Me.Session.Context.RndvWdg.FindFast(Me.Session.Context, widget.ID)
            If efWidget IsNot Nothing Then
                Me.Session.Context.RndvWdg.RemoveFast(Me.Session.Context, efWidget)
            End If
        End If

    End Sub

    Private Sub CreateWidgetIfNeeded(widget As WidgetDTO)
        ' A missing widget is added with a fresh ID and the current user as creator.
        Dim efWidget As RndvWdg = Me.Session.Context.RndvWdg.FindFast(Me.Session.Context, widget.ID)
        If efWidget Is Nothing Then
            efWidget = New RndvWdg()
            widget.ID = SequenceGenerator.GetSequence(Of RndvWdg)()
            widget.CreatedBy = Me.Session.User.UserId
            WidgetAssembler.Map(widget, efWidget)
            Me.Session.Context.RndvWdg.AddFast(Me.Session.Context, efWidget)
        Else
            ' For an existing Label, Shortcut or Link widget, a new row with a fresh ID is added
            ' and the existing row stays. Creator is not reset in this branch, and the DTO's ID
            ' changes either way.
            If efWidget.TYPE.In(WidgetType.Label, WidgetType.Shortcut, WidgetType.Link) Then
                Dim efWidgetToUpdate As New RndvWdg()
                widget.ID = SequenceGenerator.GetSequence(Of RndvWdg)()
                WidgetAssembler.Map(widget, efWidgetToUpdate)
                Me.Session.Context.RndvWdg.AddFast(Me.Session.Context, efWidgetToUpdate)
            End If
        End If
    End Sub

    Private Sub AddWidgetToLaunchpad(widget As WidgetDTO, launchpadId As Decimal)
        ' The launchpad ID is set first, and the rest of the link row is mapped from the widget.
        Dim efLaunchpadToWidget As New RndvLpWdg() With {
            .LP = launchpadId
        }
        LaunchpadWidgetAssembler.Map(widget, efLaunchpadToWidget)
        Me.Session.Context.RndvLpWdg.AddFast(Me.Session.Context, efLaunchpadToWidget)
    End Sub

    Private Sub RemoveWidgetFromLaunchpad(widget As WidgetDTO, launchpadId As Decimal)
        ' SingleOrDefault throws if the launchpad holds the widget more than once, and a missing
        ' link is ignored.
        Dim efLaunchpadWidget As RndvLpWdg = Me.Session.Context.RndvLpWdg.SingleOrDefault(Function(x) x.LP = launchpadId AndAlso x.WDG = widget.ID)
        If efLaunchpadWidget IsNot Nothing Then
            Me.Session.Context.RndvLpWdg.RemoveFast(Me.Session.Context, efLaunchpadWidget)
        End If
    End Sub

    Private Sub UpdateWidget(oldWidget As WidgetDTO, newWidget As WidgetDTO, launchpadId As Decimal)
        ' Widget properties and then launchpad link properties are updated only when the comparer
        ' finds a difference.
        If Utilities.CompareObjectsUtils.GetObjectComparer(GetType(WidgetDTO)).Compare(oldWidget, newWidget).AreEqual = False Then
            Me.UpdateWidgetProperties(newWidget)
            Me.UpdateLaunchpadWidgetProperties(launchpadId, newWidget)
        End If
    End Sub

End Class
End Namespace
