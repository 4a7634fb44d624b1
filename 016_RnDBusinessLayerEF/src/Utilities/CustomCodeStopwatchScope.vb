' Times one invocation of a custom function inside a Using block. The constructor builds the log
' text and starts the session's timer, keyed by the function's short description and its type
' list. Dispose logs the customisation time and the total for that key, then stops the timer. Both
' calls must use the same name and type string, which is why they are kept in fields.
Imports System.Text
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.CustomFunctions

Namespace Utilities
Public Class CustomCodeStopwatchScope
    Implements IDisposable

    Private ReadOnly mCustomFunctionTypes As String
    Private ReadOnly mCustomFunctionName As String

    Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), aCustomFunction As IBaseCustomFunction)
        Session = aSession
        mCustomFunctionName = aCustomFunction.ShortDescription
        mCustomFunctionTypes = GetCustomFunctionTypes(aCustomFunction)
        LogMessage = $"Custom function '{mCustomFunctionName}' of type {mCustomFunctionTypes} was invoked by '{Session.User.DatabaseUser}'"
        Session.StopwatchInstances.StartTimerForFunction(mCustomFunctionName, mCustomFunctionTypes)
    End Sub

    Public Property Session As ISession(Of Global.RnD.Model.EF.RnDConnection)
    Public Property LogMessage As String


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Logging happens before StopTimerForFunction, so the elapsed values are read while the
        ' timer is still running.
        sLogger.InfoFormat("{0}. Time spent: {1}. Total time: {2}", LogMessage, Session.StopwatchInstances.CustomisationTime.Elapsed, Session.StopwatchInstances.TotalTimeForFunction(mCustomFunctionName, mCustomFunctionTypes).Elapsed)
        Session.StopwatchInstances.StopTimerForFunction(mCustomFunctionName, mCustomFunctionTypes)
    End Sub

    Private Function GetCustomFunctionTypes(aCustomFunction As IBaseCustomFunction) As String
        Dim lStringBuilder = New StringBuilder
        ' With types A and B the builder holds "'A', 'B', " and cutting at the last comma leaves
        ' "'A', 'B'"; with no types the result is ''.
        Dim lCustomFunctionTypes = "''"
        If aCustomFunction.CustomFunctionType.Any() Then
            For Each lCustomFunctionType In aCustomFunction.CustomFunctionType
                lStringBuilder.Append("'").Append(lCustomFunctionType.ToString()).Append("', ")
            Next
            lCustomFunctionTypes = lStringBuilder.ToString()
            lCustomFunctionTypes = lCustomFunctionTypes.Remove(lCustomFunctionTypes.LastIndexOf(",", StringComparison.Ordinal))
        End If

        Return lCustomFunctionTypes
    End Function

    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(CustomCodeStopwatchScope))
End Class
End Namespace
