' Answers whether a task has shortcuts, keeps the filter expression stored per task id and
' version, copies name translations to a new version, and lazily creates helper objects that share
' this object's Session. The filter and translation methods only stage adds or edits on
' Session.Context and never save them, so whoever calls them must save the context afterwards.
' Each helper is built on first access and then reused.
Imports PostSharp.Patterns.Diagnostics
Imports PostSharp.Patterns.Threading
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Automation.ActiveDirectory
Imports RnD.BusinessLayer.Interfaces.Helpers
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Services.TaskDefinition
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.BusinessLayer.Interfaces.Users
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Logging
Imports RnD.Messages.Client
Imports RnD.Messages.Client.Utils
Imports RnD.Messages.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Security
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Namespace Task
Partial Public Class TaskDefinition
    Inherits BusinessObject
    Implements ITaskDefinition

    Public Function TaskHasShortcuts(ByVal aTaskId As Decimal) As Boolean _
        Implements ITaskDefinition.TaskHasShortcuts
        ' Any runs as an existence query, so it returns False when no shortcut row matches the
        ' task id.
        Return Me.Session.Context.RndvWdgTkShortcut.Any(Function(x) x.TK = aTaskId)
    End Function

#Region "Filter Expression"
    Private Function GetFilterExpression(ByVal aTaskID As Decimal, ByVal aVersion As Decimal) As String
        ' The row must match both task id and version; Nothing comes back when no row exists or
        ' when its EXPR is Nothing.
        Dim theExpr = Me.Session.Context.RndvTkFilterExpression.FirstOrDefault(Function(x) x.TK = aTaskID AndAlso x.VERSION = aVersion)
        Return If(theExpr IsNot Nothing, theExpr.EXPR, Nothing)
    End Function

    Private Sub UpdateFilterExpression(ByVal aNewtaskDefinition As TaskDefinitionFullDTO)
        ' A Nothing expression keeps any stored expression rather than clearing it, while an empty
        ' string is not Nothing and gets written.
        If aNewtaskDefinition.Expression Is Nothing Then Exit Sub 'nothing to do
        ' ID and ObjectVersion must both have values, because .Value throws on an empty Nullable.
        Dim theExpr = Me.Session.Context.RndvTkFilterExpression.FirstOrDefault(Function(x) x.TK = aNewtaskDefinition.ID.Value AndAlso x.VERSION = aNewtaskDefinition.ObjectVersion.Value)
        If theExpr Is Nothing Then
            Me.Session.Context.RndvTkFilterExpression.Add(New RndvTkFilterExpression With {.TK = aNewtaskDefinition.ID.Value, .VERSION = aNewtaskDefinition.ObjectVersion.Value, .EXPR = aNewtaskDefinition.Expression})
        ElseIf theExpr.EXPR Is Nothing OrElse theExpr.EXPR <> aNewtaskDefinition.Expression Then
            theExpr.EXPR = aNewtaskDefinition.Expression
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Copy all names in all languages
    ''' </summary>
    Private Sub AddTranslationsToStandardProperties(ByVal aParentID As Decimal?, ByVal aParentVersion As Decimal?, ByVal aCurrentVersion As Decimal?)
        ' All three arguments must have values. TK is copied from the parent rows, so the copies
        ' stay under the same task; for example, parent version 3 and current version 4 give one
        ' new version 4 row per language found for version 3.
        For Each lNameTranslation In From x In Me.Session.Context.RndvTkLang Where x.TK = aParentID.Value AndAlso x.VERSION = aParentVersion.Value
            Dim theNewEntity = New RndvTkLang With {.TK = lNameTranslation.TK,
                        .VERSION = aCurrentVersion.Value,
                        .LANG_ID = lNameTranslation.LANG_ID,
                        .SHORT_DESC = lNameTranslation.SHORT_DESC,
                        .DESCRIPTION = lNameTranslation.DESCRIPTION}
            Me.Session.Context.RndvTkLang.Add(theNewEntity)
        Next
    End Sub

#Region "Details"
    ''' <summary>
    ''' Built with this object's Session on first read of TaskDefinitionDetails, then reused.
    ''' </summary>
    Private mTaskDetails As TaskDefinitionDetails
    Private ReadOnly Property TaskDefinitionDetails As TaskDefinitionDetails
        Get
            If (mTaskDetails Is Nothing) Then
                mTaskDetails = New TaskDefinitionDetails(Me.Session)
            End If
            Return mTaskDetails
        End Get
    End Property
#End Region

#Region "Preferences"
    ''' <summary>
    ''' Same lazy pattern as the details helper, bound to the same Session.
    ''' </summary>
    Private mTaskPreferences As TaskPreferences
    Private ReadOnly Property TaskPreferences As TaskPreferences
        Get
            If (mTaskPreferences Is Nothing) Then
                mTaskPreferences = New TaskPreferences(Me.Session)
            End If
            Return mTaskPreferences
        End Get
    End Property
#End Region

#Region "Reports"
    Private mTaskReports As TaskReports
    Private ReadOnly Property TaskReports As TaskReports
        Get
            If (mTaskReports Is Nothing) Then
                mTaskReports = New TaskReports(Me.Session)
            End If
            Return mTaskReports
        End Get
    End Property
#End Region

#Region "User Preferences"
    ''' <summary>
    ''' Also created once on first use with the shared Session.
    ''' </summary>
    Private mUserTaskPreferences As UserTaskPreferences
    Private ReadOnly Property UserTaskPreferences As UserTaskPreferences
        Get
            If (mUserTaskPreferences Is Nothing) Then
                mUserTaskPreferences = New UserTaskPreferences(Me.Session)
            End If
            Return mUserTaskPreferences
        End Get
    End Property
#End Region

End Class
End Namespace
