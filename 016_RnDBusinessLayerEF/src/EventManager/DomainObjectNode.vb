' Events are gathered into a tree of nodes, one per domain object, so that related work can be
' grouped and ordered. Insert places a new node by comparing the rank GetObjectTypeValue gives
' each object type: lower-ranked children are offered the node as parents, higher-ranked children
' whose keys include the new node's keys are moved under it, and equal ranks stay side by side. A
' node whose key set matches an existing child instead merges its event into that child's
' EventList, ordered by GetEventTypeValue. Subclasses decide through TryAddChild whether a node
' accepts a descendant; DefaultNode accepts one carrying all of its own keys and recurses into
' Insert.
Imports System.Collections.Concurrent
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.Messages.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace EventManager
    Public MustInherit Class DomainObjectNode

        ''' <summary>
        ''' Leaves EventList, ObjectIds and ObjectId unset, so a node built this way cannot be
        ''' passed as the value to Insert, which reads the value's EventList(0) and ObjectIds.
        ''' </summary>
        Public Sub New(aObjectType As ObjectType)
            Me.ObjectType = aObjectType
        End Sub

        Public Sub New(aNodeData As EventData)
            Me.ObjectType = aNodeData.ObjectType
            Me.ObjectId = aNodeData.ObjectId
            ' Cast throws if any element of the event's ObjectIds is not a PrimaryKey.
            Me.ObjectIds = aNodeData.ObjectIds.Cast(Of PrimaryKey).ToList()

            ' Children stays Nothing until the first Insert on this node creates the bag.
            Me.Children = Nothing
            Me.EventList = New List(Of EventData)
            Me.EventList.Add(aNodeData)
        End Sub

        ''' <summary>
        ''' Nothing means no children yet; Insert checks for that before any lookup.
        ''' </summary>
        Public Property Children As ConcurrentBag(Of DomainObjectNode)

        Public Property EventList As List(Of EventData)

        Public Property ObjectId As Decimal?

        Public Property ObjectType As ObjectType

        Public Property ObjectIds As List(Of PrimaryKey)

        Public Property ProcessInNewTransaction As Boolean

        ''' <summary>
        ''' Request events get a RequestNode; every other object type gets a DefaultNode.
        ''' </summary>
        Public Shared Function CreateNode(aData As EventData) As DomainObjectNode

            If aData.ObjectType = ObjectType.Request Then
                Return New RequestNode(aData)
            End If

            Return New DefaultNode(aData)

        End Function

        ''' <summary>
        ''' Always returns True; the value lands either merged into a matching child, under a
        ''' lower-ranked child, or at this level.
        ''' </summary>
        Public Function Insert(aInsertValue As DomainObjectNode, aSession As ISession(Of RnDConnection)) As Boolean

            If Me.Children Is Nothing Then
                Me.Children = New ConcurrentBag(Of DomainObjectNode)
                Me.Children.Add(aInsertValue)

            Else
                ' Equal counts plus containment means the two key sets match by name and value;
                ' SingleOrDefault throws if more than one child matches.
                Dim lSameNode = Me.Children.SingleOrDefault(Function(x) x.ObjectIds.Count = aInsertValue.ObjectIds.Count AndAlso x.ContainsPrimaryKeys(aInsertValue))

                If lSameNode IsNot Nothing Then
                    ' Only the value's first event is merged, which is the one a node built from
                    ' EventData carries.
                    Me.InsertToSameObject(aInsertValue.EventList(0), aInsertValue.ObjectType, lSameNode.EventList)
                Else

                    ' Lower numbers sit nearer the root. Example: inserting a Version (200) among
                    ' children Request (100), Alwp (400) and VersionRequest (200) puts Request in
                    ' lHigherNodes, Alwp in lHighestNodes and VersionRequest in lLowerNodes.
                    Dim lNewObjectValue As Integer = Me.GetObjectTypeValue(aInsertValue.ObjectType)
                    Dim lHigherNodes As New List(Of DomainObjectNode)
                    Dim lHighestNodes As New List(Of DomainObjectNode)
                    Dim lLowerNodes As New List(Of DomainObjectNode)

                    For Each lNode As DomainObjectNode In Me.Children

                        Dim lNodeValue As Integer = Me.GetObjectTypeValue(lNode.ObjectType)

                        If lNodeValue < lNewObjectValue Then
                            lHigherNodes.Add(lNode)
                        ElseIf lNodeValue > lNewObjectValue Then
                            lHighestNodes.Add(lNode)
                        Else
                            lLowerNodes.Add(lNode)
                        End If

                    Next

                    ' With no lower or higher ranks, only equal-rank siblings exist, so the value
                    ' simply joins them.
                    If lHigherNodes.Count = 0 AndAlso lHighestNodes.Count = 0 Then
                        Me.Children.Add(aInsertValue)
                        Return True
                    End If

                    'move all highest nodes to aInsertValue childs
                    If lHighestNodes.Count > 0 Then
                        Dim lChildrens As New List(Of DomainObjectNode)
                        ' Moved nodes are removed from lHighestNodes, so the rebuild below leaves
                        ' them only under aInsertValue.
                        AddChildrens(aInsertValue, lHighestNodes, lChildrens, aSession)
                    End If

                    'try insert in higher nodes
                    For Each lHigherNode As DomainObjectNode In lHigherNodes
                        ' Only the first parent that accepts the node receives it. Children is
                        ' rebuilt so that nodes moved under aInsertValue leave this level.
                        If lHigherNode.TryAddChild(aInsertValue, aSession) Then
                            Me.Children = New ConcurrentBag(Of DomainObjectNode)
                            AddItems(lHigherNodes)
                            AddItems(lLowerNodes)
                            AddItems(lHighestNodes)
                            Return True
                        End If
                    Next

                    'insert list on same level
                    InsertToSameLevel(aInsertValue, lNewObjectValue, lLowerNodes)

                    ' Reached when no lower-ranked child accepted the value; it now sits in
                    ' lLowerNodes and is re-added with the rest.
                    Me.Children = New ConcurrentBag(Of DomainObjectNode)
                    AddItems(lHigherNodes)
                    AddItems(lLowerNodes)
                    AddItems(lHighestNodes)

                End If
            End If

            Return True

        End Function

        ''' <summary>
        ''' Returns True only if this node took aInsertValue somewhere in its own subtree.
        ''' </summary>
        Protected MustOverride Function TryAddChild(aInsertValue As DomainObjectNode, aSession As ISession(Of RnDConnection)) As Boolean

        ''' <summary>
        ''' True when every key of this node, by name and value, appears among aInsertValue's keys;
        ''' a node with no keys matches anything.
        ''' </summary>
        Protected Function ContainsPrimaryKeys(aInsertValue As DomainObjectNode) As Boolean

            Return Me.ObjectIds.All(Function(x) aInsertValue.ObjectIds.Find(Function(y) y.Name.Equals(x.Name) AndAlso y.Value.Equals(x.Value)) IsNot Nothing)

        End Function

        Private Sub AddItems(domainObjectNodes As List(Of DomainObjectNode))
            For Each lItem In domainObjectNodes
                Me.Children.Add(lItem)
            Next
        End Sub

        Private Sub AddChildrens(aInsertValue As DomainObjectNode, aChildNodes As List(Of DomainObjectNode), aChildrens As List(Of DomainObjectNode), aSession As ISession(Of RnDConnection))

            ' A candidate is taken when its keys include all of aInsertValue's keys, i.e. it
            ' belongs to the same object or a narrower one.
            Dim lChildren = aChildNodes.FindAll(Function(x) aInsertValue.ContainsPrimaryKeys(x))

            If aInsertValue.ObjectType = ObjectType.Request Then
                ' For a Request, VersionRequest candidates are also taken when FindFast on the
                ' context returns a record for the request's ObjectId and the candidate's
                ' ObjectId, even without matching keys.
                lChildren.AddRange(aChildNodes.Where(Function(x) x.ObjectType = ObjectType.VersionRequest).Select(Function(lChild) New With {lChild, .lUvrqsc = aSession.Context.RndvRqSc.FindFast(aSession.Context, aInsertValue.ObjectId, lChild.ObjectId)}).Where(Function(a) a.lUvrqsc IsNot Nothing).Select(Function(a) a.lChild))
            End If

            aChildrens.AddRange(lChildren)
            For Each lItem In lChildren
                aChildNodes.Remove(lItem)
            Next

            ' Replaces any children aInsertValue already had with the collected list.
            aInsertValue.Children = New ConcurrentBag(Of DomainObjectNode)(aChildrens)

        End Sub

        ''' <summary>
        ''' Places the value before the first node ranked higher than it, else at the end; with the
        ''' equal-rank list Insert passes, the index stays -1 and the value is appended.
        ''' </summary>
        Private Sub InsertToSameLevel(aInsertValue As DomainObjectNode, aNewObjectValue As Integer, aNodes As List(Of DomainObjectNode))

            'insert value to same level
            Dim lIndex As Integer = aNodes.FindIndex(Function(x) aNewObjectValue < Me.GetObjectTypeValue(x.ObjectType))

            If lIndex > -1 Then
                aNodes.Insert(lIndex, aInsertValue)
            Else
                aNodes.Add(aInsertValue)
            End If

        End Sub

        Private Sub InsertToSameObject(aInsertValue As EventData, aObjectType As ObjectType, aEventList As List(Of EventData))

            ' Events keep ascending rank, and an equal rank goes after existing ones. Example: a
            ' Request Submit (2) into [Add (1), Approve (3)] finds Approve at index 1 and gives
            ' [Add, Submit, Approve].
            Dim lIndex As Integer = aEventList.FindIndex(Function(x) Me.GetEventTypeValue(aObjectType, aInsertValue.EventType) < Me.GetEventTypeValue(aObjectType, x.EventType))

            If lIndex > -1 Then
                aEventList.Insert(lIndex, aInsertValue)
            Else
                aEventList.Add(aInsertValue)
            End If

        End Sub

        ''' <summary>
        ''' Version and VersionRequest share 200, and VersionPart and RnDRndRqSc share 300, so those
        ''' pairs count as siblings rather than parent and child.
        ''' </summary>
        Private Function GetObjectTypeValue(aObjectType As ObjectType) As Integer

            Select Case aObjectType

                Case ObjectType.Request,
                     ObjectType.EventPart,
                     ObjectType.ObjectFieldData

                    Return 100

                Case ObjectType.Version

                    Return 200

                Case ObjectType.RnDRndRqSc

                    Return 300

                Case ObjectType.VersionRequest

                    Return 200

                Case ObjectType.VersionPart

                    Return 300

                Case ObjectType.Alwp

                    Return 400

                Case ObjectType.vuSo,
                     ObjectType.vuSto

                    Return 302

                Case ObjectType.So,
                     ObjectType.Sto

                    Return 400

                Case ObjectType.RequestSchedule,
                     ObjectType.RequestResponses

                    Return 500

                Case Else

                    ' Unlisted types rank 1, above every listed type, so they are offered any new
                    ' node as parents.
                    Return 1

            End Select

        End Function

        ''' <summary>
        ''' Ranks order events only within one object type; the same EventType can rank differently
        ''' under another type.
        ''' </summary>
        Private Function GetEventTypeValue(aObjectType As ObjectType, aEventType As EventType) As Integer

            Select Case aObjectType

                Case ObjectType.Request

                    Select Case aEventType
                        Case EventType.Add
                            Return 1
                        Case EventType.Submit
                            Return 2
                        Case EventType.Approve
                            Return 3
                        Case EventType.ImportAttachment
                            Return 4
                        ' Unlisted Request events rank 1, level with Add, and therefore follow any
                        ' existing Add events.
                        Case Else
                            Return 1
                    End Select

                Case ObjectType.VersionRequest

                    Select Case aEventType

                        Case EventType.AddVersion
                            Return 1
                        Case EventType.IWFTasksAssignToCommittee
                            Return 2
                        Case EventType.IWFTasksAssignToCommitteeByScenario
                            Return 3
                        Case EventType.EditVersion
                            Return 4
                        Case EventType.AddUserTask
                            Return 5
                        Case EventType.UpdateUserTask
                            Return 6
                        Case Else
                            Return 1
                    End Select

                Case ObjectType.RequestSchedule

                    Select Case aEventType
                        Case EventType.CalculateCriticalTasksEvent
                            Return 1
                        Case EventType.CalculateWorkingDaysLog
                            Return 2
                        Case EventType.CalculateWorkingAvgDayLog
                            Return 3
                        Case Else
                            Return 1
                    End Select

                Case ObjectType.So

                    ' For So, Edit ranks after every other event, which all rank 1.
                    If aEventType = EventType.Edit Then
                        Return 2
                    End If

                    Return 1

                Case Else

                    Return 1

            End Select

        End Function

    End Class
End Namespace

Namespace EventManager
    Public Class DefaultNode : Inherits DomainObjectNode

        Public Sub New(aObjectType As ObjectType)
            MyBase.New(aObjectType)
        End Sub

        Public Sub New(aNodeData As EventData)
            MyBase.New(aNodeData)
        End Sub

        ''' <summary>
        ''' Accepts when all of this node's keys appear in the value's keys, then runs the full
        ''' Insert on its own children, so the value may go deeper or merge there.
        ''' </summary>
        Protected Overrides Function TryAddChild(aInsertValue As DomainObjectNode, aSession As ISession(Of RnDConnection)) As Boolean

            If Me.ContainsPrimaryKeys(aInsertValue) Then
                Me.Insert(aInsertValue, aSession)
                Return True
            End If

            Return False

        End Function

    End Class

End Namespace
