' Models a filter expression as a tree in which a Group holds nested groups, single Key items and
' KeySequence runs, and every leaf wraps a task filter DTO. Logic on any node resolves to the
' Logic of its first leaf key, which is found by flattening the tree depth-first. ToString renders
' the tree by putting each non-first item's Logic between it and the item before it, and wraps
' only groups in parentheses.
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Task.Expression

Public Class Group
    Inherits List(Of IExpressionItem)
    Implements IExpressionItem


    Sub New(ByVal aItems As List(Of IExpressionItem))
        MyBase.New(aItems)
    End Sub

    Sub New(ByVal aKeys As List(Of Key))
        ' A List(Of Key) is accepted here because IEnumerable(Of T) is covariant and Key
        ' implements IExpressionItem.
        MyBase.New(aKeys)
    End Sub

    Sub New()
        MyBase.New(Enumerable.Empty(Of IExpressionItem)())
    End Sub

    ''' <summary>
    ''' A nested group takes its connector from its first leaf key, and a group that holds no keys
    ''' yields an empty string.
    ''' </summary>
    Function Logic() As String Implements IExpressionItem.Logic
        Dim lKeys = Flat()
        If lKeys.Any() Then
            Return lKeys.First.Logic()
        Else
            Return String.Empty
        End If
    End Function

    Function Flat() As List(Of Key)
        Dim lResult As New List(Of Key)()
        Flat(Me, lResult)
        Return lResult
    End Function

    ''' <summary>
    ''' The walk is depth-first and keeps the original order, and it skips items of any other
    ''' IExpressionItem type.
    ''' </summary>
    Private Sub Flat(ByVal aExpression As List(Of IExpressionItem), ByVal lResult As List(Of Key))
        For Each lItem In aExpression
            If TypeOf lItem Is Group Then
                Flat(CType(lItem, Group), lResult)
            ElseIf TypeOf lItem Is Key Then
                lResult.Add(CType(lItem, Key))
            ElseIf TypeOf lItem Is KeySequence Then
                lResult.AddRange(CType(lItem, KeySequence))
            End If

        Next
    End Sub


    Public Overrides Function ToString() As String
        Dim lResult = String.Empty
        For Each lItem In Me
            ' The check compares identity, so a second reference to the first item gets no
            ' connector. For example, keys with sequences 1 and 2, where the second has Logic X,
            ' give ({1} X {2}), and an empty group gives ().
            If lItem IsNot Me.First Then lResult &= " " & lItem.Logic() & " "
            lResult &= lItem.ToString()
        Next
        Return "(" & lResult & ")"
    End Function

End Class


Public Class Key
    Implements IExpressionItem

    Sub New(ByVal aTaskKey As TaskFilterDTO)
        Me.TaskKey = aTaskKey
    End Sub

    Property TaskKey As TaskFilterDTO

    Function Logic() As String Implements IExpressionItem.Logic
        Return Me.TaskKey.Logic
    End Function

    Public ReadOnly Property Sequence As Decimal?
        Get
            Return Me.TaskKey.Sequence

        End Get
    End Property

    Public Overrides Function ToString() As String
        ' A null Sequence renders as {}.
        Return "{" & Sequence.ToString() & "}"
    End Function
End Class


Public Class KeySequence
    Inherits List(Of Key)
    Implements IExpressionItem

    Sub New()

    End Sub

    Sub New(ByVal aTaskKeys As List(Of TaskFilterDTO))
        MyBase.AddRange(aTaskKeys.Select(Function(k) New Key(k)))
    End Sub

    Function Logic() As String Implements IExpressionItem.Logic
        If Me.Any() Then
            Return Me.First.Logic()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' No parentheses are added, so a sequence inside a group reads as part of that group's run.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim lResult = String.Empty
        For Each lItem In Me
            If lItem IsNot Me.First Then lResult &= " " & lItem.Logic() & " "
            lResult &= lItem.ToString()
        Next
        Return lResult
    End Function


End Class


End Namespace
