' Decides whether a lifecycle status path is looping. A two-value window slides along the path. At
' each position it counts how often that pair occurs in the rest of the path, plus one for the
' window itself. The check logs the pair and reports a loop once any pair reaches the configured
' limit.
Imports System.Configuration
Imports RnD.Common
Imports LorriVio.Logger

Namespace LifecycleManagement
Public Class LifecycleInfiniteLoopDetector
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(LifecycleManager))
    ''' <summary>
    ''' Read once from the AllowedAppearances app setting, defaulting to 50. A non-numeric setting
    ''' makes Convert.ToInt32 throw when the class is first used.
    ''' </summary>
    Private Shared ReadOnly mAllowedAppearances As Integer = If(ConfigurationManager.AppSettings("AllowedAppearances") IsNot Nothing, Convert.ToInt32(ConfigurationManager.AppSettings("AllowedAppearances")), 50)

    Shared Function CheckLoop(aTransitions As List(Of Decimal?)) As Boolean
        If aTransitions.Count < 2 Then
            Return False
        End If

        Dim lvLoopToCheck As New List(Of Decimal?) From {aTransitions.ElementAt(0), aTransitions.ElementAt(1)}
        Dim lvTransitions As New List(Of Decimal?)
        For i As Integer = lvLoopToCheck.Count To aTransitions.Count - 1
            lvTransitions.Add(aTransitions.ElementAt(i))
        Next

        For loop_idx = 0 To aTransitions.Count - 3
            Dim lvNumberOfAppearances As Integer = EvaluateTransitions(lvLoopToCheck, lvTransitions)

            If lvNumberOfAppearances >= mAllowedAppearances Then
                sLogger.Error($"Lifecycle path: '{String.Join(", ", lvLoopToCheck.ToArray)}' Number of appearances: '{lvNumberOfAppearances}'")
                Return True
            ElseIf lvNumberOfAppearances > (aTransitions.Count / 2) Then
                Return False
            End If

            lvLoopToCheck.RemoveAt(0)
            lvLoopToCheck.Add(lvTransitions.ElementAt(0))
            lvTransitions.RemoveAt(0)
        Next

        Return False
    End Function

    Friend Shared Function EvaluateTransitions(aLoopToCheck As List(Of Decimal?), aTransitions As List(Of Decimal?)) As Integer
        ' Starts at 1 to count the window itself. A match needs every window value to equal the
        ' contiguous run starting at i. Example: window [1,2] over [1,2,1,2] matches at 0 and 2,
        ' giving 3.
        Dim lvCounter As Integer = 1

        For i As Integer = 0 To aTransitions.Count - aLoopToCheck.Count
            Dim lvIsMatching As Boolean = True
            For j As Integer = 0 To aLoopToCheck.Count - 1 Step 1
                If Not aLoopToCheck(j).Equals(aTransitions(i + j)) Then
                    lvIsMatching = False
                End If
            Next
            If lvIsMatching Then
                lvCounter += 1
            End If
        Next

        Return lvCounter
    End Function
End Class
End Namespace
