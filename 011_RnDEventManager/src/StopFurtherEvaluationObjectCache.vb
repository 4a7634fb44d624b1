' Remembers, within one transaction, which objects were marked to stop further evaluation. A query
' with a different transaction id clears the marks and adopts that id. AddToCache writes to the
' current list without checking any id.
Imports RnD.Model

Public Class StopFurtherEvaluationObjectCache
    Private mCachedObjects As New List(Of String)
    ''' <summary>
    ''' Starts at 0, so a first query with transaction id 0 keeps any marks added beforehand.
    ''' </summary>
    Private mTransaction As Decimal = 0

    Public Sub AddToCache(aEvent As IEventData)
        Dim lvName As String = BuildName(aEvent)
        mCachedObjects.Add(lvName)
    End Sub

    Public Function IsTransactionNeedsToBeStoppedFor(aEvent As IEventData, aTransactionId As Decimal) As Boolean
        If IsTheSameTransaction(aTransactionId) Then 'the same transaction
            Return IsTheObjectInTheCache(aEvent)
        Else
            ResetCache(aTransactionId)
            Return False
        End If
    End Function

    Private Sub ResetCache(aTransactionId As Decimal)
        mCachedObjects.Clear()
        mTransaction = aTransactionId
    End Sub

    Private Function IsTheObjectInTheCache(aEvent As IEventData) As Boolean
        Dim lvName As String = BuildName(aEvent)
        If mCachedObjects.Contains(lvName) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsTheSameTransaction(aTransactionId As Decimal) As Boolean
        Return mTransaction.Equals(aTransactionId)
    End Function

    ''' <summary>
    ''' The key is the object type followed by all its ids, joined by underscores. For example, type
    ''' T with ids 12 and 3 gives "T_12_3".
    ''' </summary>
    Private Function BuildName(aEvent As IEventData) As String
        Return aEvent.ObjectType.ToString & "_" & String.Join("_", aEvent.ObjectIdsArray)
    End Function

End Class
