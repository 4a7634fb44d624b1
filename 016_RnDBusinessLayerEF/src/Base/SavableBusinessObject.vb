Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Helpers
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Helpers
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Base
    ''' <summary>
    ''' Raised after a stub is saved, with the stub's key values, its modify flag and its type.
    ''' </summary>
    Friend Delegate Sub StubSavedEventHandler(aIds As Object(), aFlag As ModifyFlag, aType As Type)

    Partial Public MustInherit Class SavableBusinessObject(Of TInitializer As IInitializer, TStub As ISavableStub, TResult)
        Inherits BusinessObject

        Friend Event StubSaved As StubSavedEventHandler

        Private mContextParent As WeakReference(Of Func(Of IStandardCustomizationObject))

#Region "Ctor & Dtor"
        Private Shared Log As LorriVio.Logger.ILog
        Shared Sub New()
            ' The shared constructor runs once per closed generic type, and every one of them logs
            ' under the open generic type's name.
            Log = LogManager.GetLogger(GetType(SavableBusinessObject(Of ,,)))
        End Sub

        Protected Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "Virtual methods"
        ''' <summary>
        ''' The class to be saved gets its own PreProcess() function required for actions to be taken before the TStub (aStubToProcess) gets saved.
        ''' </summary>
        Protected Overridable Sub PreProcess(aStubToProcess As TStub)

        End Sub

        ''' <summary>
        ''' The class to be saved gets its own PostProcess() function required for actions to be taken after the TStub (aStubToSave) gets saved.
        ''' </summary>
        Protected Overridable Sub PostProcess(aStubToSave As TStub, aResult As TResult)

        End Sub

        Protected Overridable Sub CreateChildDetails(aStub As TStub, aResult As TResult)

        End Sub

        Protected Overridable Sub CreateAdditionalDetails(aStubs As IEnumerable(Of TStub))

        End Sub

        ''' <summary>
        ''' The stubs to save for a new object, made from the initializer.
        ''' </summary>
        Friend MustOverride Function InitializeDetails(aInitializer As TInitializer, aModifyFlag As ModifyFlag, Optional aContext As List(Of RnD.BusinessLayer.Interfaces.Model.ContextKeyDTO) = Nothing) As ICollection(Of TStub)

        Protected MustOverride Sub CheckVersion(aStubToCheck As TStub)

        Protected MustOverride Function GetAuthorization(aStubToAuthorize As TStub, Optional aGetFromParent As Boolean = False) As ObjectAuthorization

        Protected MustOverride Sub ValidateValues(aStubToValidate As TStub)

        Protected MustOverride Function UpdateEntity(aStubToUpdate As TStub) As TResult

        Protected MustOverride Function AddEntity(aStubToAdd As TStub) As TResult

        Protected MustOverride Sub InitAndSaveAttributes(aStubToSave As TStub, aResult As TResult)

        Protected MustOverride Function GetEventDetails(aStub As TStub) As String

        ''' <summary>
        ''' Loads the saved entity of a SaveWithDetail stub; classes without that path do not support it.
        ''' </summary>
        Protected Overridable Function GetEntity(aStubToGet As TStub) As TResult
            Throw New NotSupportedException(GetTranslatedException("FeatureNotSupported"))
        End Function

        ''' <summary>
        ''' The stubs that still need a node number, each with its entity. Classes without node numbers have none.
        ''' </summary>
        Protected Overridable Function GetNewlyAddedInstances(aStubs As IEnumerable(Of TStub)) As List(Of StubEntityPair(Of IHasNodeNumber))
            Return New List(Of StubEntityPair(Of IHasNodeNumber))
        End Function

        ''' <summary>
        ''' The node numbers already stored for the stub's siblings. Classes without node numbers have none.
        ''' </summary>
        Protected Overridable Function GetExistingNodeNumbersFromDb(aStub As TStub) As IEnumerable(Of Decimal)
            Return New List(Of Decimal)
        End Function

        ''' <summary>
        ''' Moves the entities that hang under aEntity to its new node number.
        ''' </summary>
        Protected Overridable Sub UpdateRelatedEntities(aEntity As IHasNodeNumber, aNewNodeNr As Decimal)
        End Sub
#End Region

#Region "Methods"
        Friend Function CreateDetails(ByVal aInitializedStubs As ICollection(Of TStub)) As IEnumerable(Of TResult)

            Dim lResult As SaveResult(Of TStub, TResult) = Save(aInitializedStubs)
            ' A partial save with unsaved items throws one BusinessException per item, and
            ' CreateAdditionalDetails is then skipped. If it is not completely saved but has no
            ' unsaved items, the code carries on.
            If Not lResult.IsCompletelySaved Then
                Log.InfoFormat("Unable to save {0} {1}.", lResult.UnsavedItems.Count, GetType(TStub).Name)

                If lResult.UnsavedItems.Any Then
                    Throw New AggregateException(lResult.UnsavedItems.Select(Function(x) x.ErrorContainer.BusinessException).ToList())
                End If
            End If

            CreateAdditionalDetails(aInitializedStubs)

            Return lResult.Results
        End Function
        Friend Sub SetContextResolver(aContext As Func(Of IStandardCustomizationObject))
            ' A weak reference, so this object does not keep the resolver alive.
            mContextParent = New WeakReference(Of Func(Of IStandardCustomizationObject))(aContext)
        End Sub
        Friend Function GetContextResolver() As Func(Of IStandardCustomizationObject)
            Dim lParent As Func(Of IStandardCustomizationObject)
            ' The resolver is held weakly. Once it has been collected, or if none was set, the
            ' empty context is returned.
            If mContextParent Is Nothing OrElse mContextParent.TryGetTarget(lParent) = False Then
                Return AssignmentFrequency.AssignmentFrequency.EmptyContext
            End If
            Return lParent
        End Function

        Friend Function Save(aStubs As ICollection(Of TStub)) As SaveResult(Of TStub, TResult)
            ' An empty batch returns an empty result before any node numbers are assigned.
            If aStubs.Count = 0 Then
                Return New SaveResult(Of TStub, TResult)()
            End If

            Dim lResult As New SaveResult(Of TStub, TResult)
            Dim lUnsavedItems As New List(Of TStub)
            Dim lResults As New List(Of TResult)

            ' update the node numbers
            UpdateNodeNumbers(aStubs)

            For Each lStub In aStubs
                Dim lResultEntity As TResult = Nothing
                Dim lAuthorization As ObjectAuthorization

                'CheckVersion before validation for every lStub, because on that stage Version is checked, so if is found to be invalid an exception should be thrown. Other way the Version will be checked based on the modifyflag instead
                CheckVersion(lStub)

                ' check if user is authorized
                If Me.Session.DisableAuthorizationCheck = False Then
                    ' Only Update passes False. Every other flag, including SaveWithDetail, is
                    ' checked with True.
                    If lStub.ModifyFlag = ModifyFlag.Update Then
                        lAuthorization = GetAuthorization(lStub, False)
                    Else
                        lAuthorization = GetAuthorization(lStub, True)
                    End If
                Else
                    ' no need to check for existing item authorization when using slave databases
                    lAuthorization = New ObjectAuthorization() With {
                            .AuthorizationResult = AuthorizationResult.Success
                        }
                End If
                ' end check if authorized

                If Not (lAuthorization.IsAuthorized) Then
                    'if not authorized add stub in error list
                    lStub.ErrorContainer = New ErrorContainer(lAuthorization.AuthorizationResultMessage, lAuthorization.AuthorizationResult)
                    ' A refused stub gets no pre-processing and no entry in Results, so Results
                    ' can be shorter than the batch and does not line up with it by index.
                    lUnsavedItems.Add(lStub)
                    Continue For
                End If

                ' SaveWithDetail only loads an existing entity, so ValidateValues does not run for
                ' it.
                If lStub.ModifyFlag <> ModifyFlag.Assignment Then
                    ' call the spetialized validation
                    'this is the place to validate and throw Exceptions
                    ValidateValues(lStub)
                End If

                ' pre-process
                PreProcess(lStub)

                ' Flags not listed here add nothing to Results.
                Select Case lStub.ModifyFlag
                    Case ModifyFlag.Update
                        lResultEntity = UpdateEntity(lStub)
                        lResults.Add(lResultEntity)
                    Case ModifyFlag.Create, ModifyFlag.InsertWithNodes
                        lResultEntity = AddEntity(lStub)
                        lResults.Add(lResultEntity)
                    Case ModifyFlag.InsertNodesAndCreateAttributes, ModifyFlag.Insert, ModifyFlag.InsertAndCreateAttributes
                        lResultEntity = AddEntity(lStub)

                        ' When AddEntity returns Nothing, attributes and children are skipped, but
                        ' Nothing is still added to Results.
                        If Not (lResultEntity Is Nothing) Then
                            InitAndSaveAttributes(lStub, lResultEntity)

                            ' create the child details.
                            If lStub.ModifyFlag = ModifyFlag.Insert Then
                                CreateChildDetails(lStub, lResultEntity)
                            End If
                        End If
                        lResults.Add(lResultEntity)
                    'Include the Detail for Save with Detail - START
                    Case ModifyFlag.Assignment
                        lResultEntity = GetEntity(lStub)

                        ' Children are created only when the existing entity was found. A missing
                        ' one still adds Nothing to Results.
                        If Not lResultEntity Is Nothing Then
                            CreateChildDetails(lStub, lResultEntity)
                        End If

                        lResults.Add(lResultEntity)
                    'Include the Detail for Save with Detail - END
                    Case ModifyFlag.Delete
                        ' Throwing here abandons the rest of the batch, while stubs processed
                        ' earlier in the loop keep their changes.
                        Throw New NotSupportedException(GetTranslatedException("FeatureNotSupported"))
                End Select
            Next

            lResult.UnsavedItems = lUnsavedItems
            lResult.Results = lResults
            Return lResult
        End Function

        Protected Sub RaiseStubSaved(aIds As Object(), aFlag As ModifyFlag, aType As Type)
            RaiseEvent StubSaved(aIds, aFlag, aType)
        End Sub

#Region "Try Insert Event"
        Protected Function TryInsertEvent(aStubToSave As TStub, Optional aEventType As EventType = EventType.Undefined) As Boolean
            If aStubToSave.ModifyFlag = ModifyFlag.Delete Then
                GetEventDetails(aStubToSave)
            Else
                GetEventDetails(aStubToSave)
            End If
            Return False
        End Function
#End Region

#Region "Node Numbers"
        Protected Sub UpdateNodeNumbers(aInstances As IEnumerable(Of TStub))
            'objects to be updated are split into groups based on optimal used areas of numbers.
            'For example, there are two areas of numbers in use ([1,2,3] and [7,8,9]), and now 4 objects need to be inserted (n1, n2, n3, n4) between (3 and 7).
            Dim lP1 As Decimal
            Dim lStep As Decimal
            Dim lCounter = 0

            ' get instances that do not have node numbers already
            Dim lInstancesInMemoryOnly = GetNewlyAddedInstances(aInstances)

            ' check if there are no objects already stored with a node #
            Dim lAllRelationsAreInMemoryOnly = Not lInstancesInMemoryOnly.Any()

            Dim lInstancesWithUpdatedFlagTMP = New List(Of TStub)
            While lCounter < aInstances.Count
                Dim lActInstance = aInstances(lCounter)
                'existing node numbers from DB
                Dim lNodeNumbers = GetExistingNodeNumbersFromDb(lActInstance).ToList()

                'if node is new, get it's place
                If CheckModifyFlagForUpdateNumbers(lActInstance.ModifyFlag) Then
                    Dim lF1, lF2 As Integer

                    'lF1 = actual node index
                    lF1 = lCounter
                    'lF2 = lookup next Disabled node and its index
                    Dim lNextNode As TStub = aInstances(lF1)

                    lF2 = 0

                    'move actual node index to next Disabled node
                    While CheckModifyFlagForUpdateNumbers(lNextNode.ModifyFlag)
                        lF2 = lF2 + 1

                        'avoid forever loop, if last is detail set the search index to Disabled
                        If lF1 >= aInstances.Count - 1 Then Exit While

                        lF1 = lF1 + 1
                        lNextNode = aInstances(lF1)
                    End While

                    Dim lLastVisibleNode As TStub

                    ' The run ends at a stored node, so the new instances are placed in the gap
                    ' below that node's number.
                    If Not CheckModifyFlagForUpdateNumbers(lNextNode.ModifyFlag) Then
                        Dim lAllNodes As New List(Of TStub)

                        For lI = 0 To aInstances.Count

                            lLastVisibleNode = aInstances(lI)
                            lAllNodes.Add(lLastVisibleNode)

                            'found last Enabled node
                            If lLastVisibleNode.Equals(lNextNode) Then
                                'if lNextNode holds the highest node number, take the instances that follow it in aInstances
                                If lNodeNumbers.Any() AndAlso lNextNode.NodeNumber = lNodeNumbers.Max() Then
                                    ' Instances after the node holding the highest stored number
                                    ' are renumbered after that maximum further down.
                                    lInstancesWithUpdatedFlagTMP = aInstances.Skip(lI + 1).ToList()
                                End If
                                Exit For
                            End If
                        Next

                        'add all Enabled instances from previous group to lInstancesInMemoryOnlyWithStubs
                        Dim lInstancesInMemoryOnlyWithStubs = GetNewlyAddedInstances(lAllNodes)

                        'get the lower limit
                        Dim lNodeNumbersLower = (From sNodeNr In lNodeNumbers Where sNodeNr < lNextNode.NodeNumber).ToList()

                        ' Without an existing number below the next stored node, the new instances
                        ' are numbered from 0.
                        lP1 = If(lNodeNumbersLower.Any(), lNodeNumbersLower.Max(), 0)

                        'get the upper limit
                        Dim lNodeNumbersUpperOrdered = (From x In lNodeNumbers Where x > lP1 Order By Math.Abs(x - lP1))

                        Dim lP1Upper, lP2 As Decimal

                        'searching for the near upper limit above the lower limit, if not available, P2 takes the value of the lower limit + 1000000
                        If lNodeNumbersUpperOrdered.Any() Then
                            lP1Upper = lP1
                            lP2 = lNodeNumbersUpperOrdered.First()
                        Else
                            lP1Upper = lP1
                            ' With no stored number above lP1, the gap is taken as 1000000 wide.
                            lP2 = lP1Upper + 1000000
                        End If

                        'find the step
                        lInstancesInMemoryOnlyWithStubs = lInstancesInMemoryOnlyWithStubs.Where(Function(aInstance) aInstance.Entity.NodeNumber > lP1 Or aInstance.Stub.NodeNumber = 0).ToList()

                        ' Whole-number step (fractional when the gap is too narrow) that spreads the
                        ' new instances evenly across the gap.
                        ' Example: lP1Upper 1000000, lP2 2000000 and 3 new instances give
                        ' Truncate(1000000 / 4) = 250000, so the numbers are 1250000, 1500000 and
                        ' 1750000.
                        lStep = Math.Truncate(Math.Abs(lP1Upper - lP2) / (lInstancesInMemoryOnlyWithStubs.Count + 1))
                        If lStep = 0 Then lStep = Math.Abs(lP1Upper - lP2) / (lInstancesInMemoryOnlyWithStubs.Count + 1)

                        UpdateNodeNumberAndDependencies(lInstancesInMemoryOnlyWithStubs, lP1, lStep)
                    Else
                        ' The run of new instances reaches the end of the list, so they are
                        ' appended after the highest stored number. Example: max 3000000 and two
                        ' instances give 4000000 and 5000000.
                        lP1 = If(lNodeNumbers.Any(), lNodeNumbers.Max(), 0)

                        ' Keeps instances whose entity already sits above lP1 or whose stub has no
                        ' number yet.
                        lInstancesInMemoryOnly = lInstancesInMemoryOnly.Where(Function(aInstance) aInstance.Entity.NodeNumber > lP1 Or aInstance.Stub.NodeNumber = 0).ToList()

                        UpdateNodeNumberAndDependencies(lInstancesInMemoryOnly, lP1, 1000000)
                    End If

                    If lAllRelationsAreInMemoryOnly Then
                        Dim lFirstNodeInstance As TStub = aInstances(0)
                        ' Runs only when GetNewlyAddedInstances found nothing in the whole batch.
                        ' lStep keeps the value from the last between-nodes pass, or 0 if none
                        ' ran.
                        lFirstNodeInstance.NodeNumber = lP1 + lStep
                    End If

                    If lInstancesWithUpdatedFlagTMP.Any Then
                        Dim lInstancesWithUpdatedFlag = GetNewlyAddedInstances(lInstancesWithUpdatedFlagTMP)
                        'if instances that have to be renum are found set the NodeNumber
                        UpdateNodeNumberAndDependencies(lInstancesWithUpdatedFlag, If(lNodeNumbers.Any, lNodeNumbers.Max, 0), 1000000)
                    End If

                    ' lF2 counts the consecutive new instances handled together and is at least 1
                    ' here, so the loop always advances past the whole run.
                    lCounter += lF2
                Else
                    'if node is visible, its number is not changed
                    lCounter += 1
                End If

            End While

        End Sub

        Private Shared Function CheckModifyFlagForUpdateNumbers(aModifyFlag As ModifyFlag) As Boolean
            ' Only these flags count as new for numbering. MakeMeLookLikeAnother and
            ' AddWithEntities keep their numbers.
            Return aModifyFlag = ModifyFlag.InsertWithNodes OrElse aModifyFlag = ModifyFlag.InsertNodesAndCreateAttributes OrElse aModifyFlag = ModifyFlag.Insert
        End Function

        ''' <summary>
        ''' Update the node number into the RelatedEvent
        ''' </summary>
        ''' <param name="aEntity"></param>
        ''' <param name="aNewNodeNr"></param>
        ''' <remarks></remarks>
        Private Sub UpdateRelatedEvent(aEntity As IHasNodeNumber, aNewNodeNr As Decimal)
            'this optimization is good for performance.
            If Me.Session.EventTree.mRoot.Children IsNot Nothing Then
                ' The tree is walked only when the root has children.
                Dim lPKList As List(Of PrimaryKey) = aEntity.GetPrimaryKey
                ' Modify the EventManager list of objIDs
                UpdateEventsNodeNr(Me.Session.EventTree.mRoot, lPKList, aNewNodeNr)
            End If
        End Sub

        Private Sub UpdateNodeNumberAndDependencies(lInstancesInMemoryOnly As List(Of StubEntityPair(Of IHasNodeNumber)), lPrevNode As Decimal, lNodeStep As Decimal)
            Dim lNoOfNodesToUpdate As Integer = lInstancesInMemoryOnly.Count
            For lI As Integer = 1 To lNoOfNodesToUpdate
                ' Numbering starts one step above lPrevNode. Example: 3000000 with step 1000000
                ' gives 4000000, 5000000, and so on.
                Dim lNodeNumber As Decimal = lPrevNode + lNodeStep * lI
                Dim lStub As TStub = lInstancesInMemoryOnly(lI - 1).Stub
                lStub.NodeNumber = lNodeNumber
                UpdateRelatedEvent(lInstancesInMemoryOnly(lI - 1).Entity, lNodeNumber)
                UpdateRelatedEntities(lInstancesInMemoryOnly(lI - 1).Entity, lNodeNumber)
                ' Assigned last because UpdateRelatedEvent reads the entity's primary key, so
                ' pending events are matched against the key as it was before the renumbering.
                lInstancesInMemoryOnly(lI - 1).Entity.NodeNumber = lNodeNumber
            Next
        End Sub

        ''' <summary>
        ''' Based of the PrimaryKey values list will update the NodeNumber recursively
        ''' </summary>
        ''' <param name="lEvent">Root Domain object Tree</param>
        ''' <param name="aPrimaryKeys">Primary Key list from the object that has changed the NodeNumber</param>
        ''' <param name="aNewNodeNr">New calculated NodeNumber</param>
        ''' <remarks>
        ''' Assure to update all founded Objects
        ''' </remarks>
        Private Shared Sub UpdateEventsNodeNr(lEvent As DomainObjectNode, aPrimaryKeys As List(Of PrimaryKey), aNewNodeNr As Decimal)
            If lEvent.Children IsNot Nothing Then
                ' Depth-first, so every level of the tree is searched and all matching nodes are
                ' updated, not just the first.
                For Each lChildNode As DomainObjectNode In lEvent.Children
                    ' Modify the children list of objIDs
                    UpdateNodeNrInEventList(lChildNode, aPrimaryKeys, aNewNodeNr)
                    ' For each children we verify the next level of children
                    UpdateEventsNodeNr(lChildNode, aPrimaryKeys, aNewNodeNr)
                    ' Verify if the List of PK's sent is the same as the Event Object PKs
                    ' Make sure to take into account the last PK of the node event list.
                    If lChildNode.ObjectIds.SequenceEqual(aPrimaryKeys, New PrimaryKeyComparer) Then
                        ' The last key of a matching node holds the node number and is replaced
                        ' with the new one.
                        lChildNode.ObjectIds.Last.Value = aNewNodeNr
                    End If
                Next
            End If
        End Sub

        Private Shared Sub UpdateNodeNrInEventList(aDomainObject As DomainObjectNode, aPrimaryKeys As List(Of PrimaryKey), aNewNodeNr As Decimal)
            For Each lEvent As EventData In aDomainObject.EventList
                ' Verify the Event List in the Event Node
                ' This IF is used to verify only the children events
                If lEvent.ObjectIds.Count > aPrimaryKeys.Count Then
                    ' The new list still holds the event's own key objects, so setting Last.Value
                    ' changes the event's key at the entity's depth.
                    Dim lPrimaryKeyList As List(Of PrimaryKey) = lEvent.ObjectIds.Take(aPrimaryKeys.Count).ToList
                    ' Verify if the List of PK's sent is the same as the Event Object PKs
                    ' and if TypeId are the same
                    ' Make sure to take into account the last PK of the node event list.
                    If lPrimaryKeyList.SequenceEqual(aPrimaryKeys, New PrimaryKeyComparer) Then
                        lPrimaryKeyList.Last.Value = aNewNodeNr
                    End If
                    ' Verify if the List of PK's sent is the same as the Event Object PKs
                    ' and if TypeId are the same
                    ' Make sure to take into account the last PK of the node event list.
                    If lEvent.ObjectIds.SequenceEqual(aPrimaryKeys, New PrimaryKeyComparer) Then
                        lEvent.ObjectIds.Last.Value = aNewNodeNr
                    End If
                End If
            Next
        End Sub
#End Region

#End Region

        Public Class StubEntityPair(Of TEntity As IHasNodeNumber)
            Public Property Stub As TStub
            Public Property Entity As TEntity
        End Class

    End Class
End Namespace
