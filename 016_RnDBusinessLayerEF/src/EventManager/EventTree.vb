' Collects event records in a tree of DomainObjectNode entries under a placeholder root, then adds
' them to the session's entity context in one pass. Callers insert single events, events flagged
' for their own transaction, or another tree's top-level nodes. InorderTraversal then walks
' children before parents, stamps each event with transaction and sequence numbers, and adds it
' unless a matching event is already tracked. The sequence counter is per-tree state that
' SyncSequence copies between trees.
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports LorriVio.Logger
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace EventManager
    Public Class EventTree
        ''' <summary>
        ''' Placeholder root of undefined type; traversal starts at its children, so events on the
        ''' root itself are never written.
        ''' </summary>
        Friend mRoot As DomainObjectNode
        Dim mLogger As ILog = LogManager.GetLogger(GetType(EventTree).Name)
        ''' <summary>
        ''' Last sequence issued; starts at zero, so the first GetEventSequence call returns 1.
        ''' </summary>
        Dim mEventSequence As Decimal

        Public Sub New()
            mRoot = New DefaultNode(ObjectType.Undefined)
        End Sub

        <Profiling>
        Public Sub Reset()
            ' Discards all inserted nodes but keeps the sequence counter, so numbering continues
            ' after a reset.
            mRoot = New DefaultNode(ObjectType.Undefined)
        End Sub

        Public Sub Insert(ByVal aSession As ISession(Of RnDConnection), ByVal aInsertValue As EventData)
            Dim mL_Node As DomainObjectNode = DomainObjectNode.CreateNode(aInsertValue)
            mRoot.Insert(mL_Node, aSession)
        End Sub

        Public Sub InsertEventInNewTransaction(ByVal aSession As ISession(Of RnDConnection), ByVal aInsertValue As EventData)
            Dim mL_Node As DomainObjectNode = DomainObjectNode.CreateNode(aInsertValue)
            ' Traversal gives this node's events a new underlying transaction id and the current
            ' sequence without advancing it.
            mL_Node.ProcessInNewTransaction = True
            mRoot.Insert(mL_Node, aSession)
        End Sub

        Public Sub Insert(ByVal aSession As ISession(Of RnDConnection), ByVal aInsertValue As EventTree)
            ' Only the other tree's top-level nodes are inserted; its sequence counter is not
            ' carried over.
            For Each mL_Node As DomainObjectNode In aInsertValue.mRoot.Children
                mRoot.Insert(mL_Node, aSession)
            Next
        End Sub

        Public Sub InorderTraversal(ByVal aSession As ISession(Of RnDConnection))
            InorderHelper(aSession, mRoot.Children)
        End Sub

        Private Sub InorderHelper(ByVal aSession As ISession(Of RnDConnection), ByVal aNode As IEnumerable(Of DomainObjectNode))
            If aNode Is Nothing Then
                Return
            End If

            ' Change detection is off during the bulk add. Nested calls save the already-off
            ' value, so only the outermost call restores the caller's setting.
            Dim mL_AutoDetectChangesEnabled = aSession.Context.Configuration.AutoDetectChangesEnabled
            DirectCast(aSession.Context, DbContext).Configuration.AutoDetectChangesEnabled = False
            For Each mL_Node As DomainObjectNode In aNode
                ' Children are stamped first, so descendants get lower sequence numbers than their
                ' parent.
                If Not mL_Node.Children Is Nothing Then
                    InorderHelper(aSession, mL_Node.Children)
                End If

                If aSession.IsNestedSession = True Then
                    Continue For
                End If

                For Each mL_Event As EventData In mL_Node.EventList
                    Dim mL_Event2 = CType(mL_Event, RndvEv)
                    If mL_Node.ProcessInNewTransaction = True Then
                        mL_Event2.TR_SEQ = aSession.GetNewUnderlyingTransactionId()
                        mL_Event2.EV_SEQ = mEventSequence
                    Else
                        mL_Event2.TR_SEQ = aSession.TransactionId
                        mL_Event2.EV_SEQ = GetEventSequence()
                    End If

                    ' Matches tracked events by type, object ids, object type, and OBJECT_SS with
                    ' null read as its default. A skipped duplicate has still used a sequence
                    ' number: twins stamped 5 and 6 leave 6 unused.
                    Dim mL_Found = aSession.Context.RndvEv.Local.FirstOrDefault(Function(x) x.EV_TP = mL_Event2.EV_TP AndAlso x.OBJECT_IDS = mL_Event2.OBJECT_IDS AndAlso x.OBJECT_TP = mL_Event2.OBJECT_TP AndAlso x.OBJECT_SS.GetValueOrDefault() = mL_Event2.OBJECT_SS.GetValueOrDefault())
                    If mL_Found Is Nothing Then
                        mLogger.DebugFormat("Event with ID:{0} and transaction:{1} was inserted", mL_Event2.EV_SEQ, mL_Event2.TR_SEQ)
                        aSession.Context.RndvEv.AddFast(aSession.Context, mL_Event2)
                    End If
                Next

            Next
            DirectCast(aSession.Context, DbContext).Configuration.AutoDetectChangesEnabled = mL_AutoDetectChangesEnabled
        End Sub

        <Profiling>
        Public Function GetEventSequence() As Decimal
            ' Pre-increment: a counter at 4 becomes 5, and 5 is returned.
            mEventSequence += 1
            Return mEventSequence
        End Function

        <Profiling>
        Friend Sub SyncSequence(ByVal aTree As EventTree)
            mEventSequence = aTree.mEventSequence
        End Sub

        <Profiling>
        Friend Sub SyncSequence(ByVal aSequence As Decimal)
            mEventSequence = aSequence
        End Sub

    End Class
End Namespace
