Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports PostSharp
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Attributes
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TestPlan
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity.SqlServer
Imports System.ServiceModel
Imports System.Transactions
Imports LorriVio.SolverWrapper.Common
Imports RnD.BusinessLayer.EF.Utilities

Namespace TestPlan
''' <summary>
''' Business object implementing the logic with regard to test plans
''' </summary>
Public Class TestPlan
    Inherits BusinessObject
    Implements ITestPlan


#Region " Fields "

    ''' <summary>
    ''' The logger
    ''' </summary>
    Private Shared Log As ILog = LogManager.GetLogger(GetType(TestPlan))

#End Region ' Fields

#Region " Constructor "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="aSession">The session object</param>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

#End Region ' Constructor

#Region " Methods "

    ''' <summary>
    ''' Get full test plan based on the given input
    ''' </summary>
    ''' <param name="type">Type</param>
    ''' <param name="args">Arguments</param>
    ''' <returns>Test plan item list</returns>
    Public Function GetFull(type As ObjectType, args As String, queryOptions As ODataQueryOptions(Of ITestPlanItem)) As List(Of ITestPlanItem) Implements ITestPlan.GetFull

        ' The custom function is looked up by the enum's description on every call. A missing
        ' configuration throws outside the Try, so it is not logged as an invocation failure.
        Dim cfname As String = CustomFunctionType.TestPlanAssignment.GetDescription()
        Dim cf = CustomFunctionResolver.GetCustomFunction(Of ITestPlanAssignment)(cfname)

        If cf Is Nothing Then
            'System error
            Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), cfname))

        Else
            'we have a custom function configured
            Try
                'measure execution time
                Using New CustomCodeStopwatchScope(Session, cf)

                    'check if the current user has far (GUI - Dialogs - TestPlan)
                    Dim far As Boolean = Session.User.FAR.UserHasFar(Global.RnD.Common.Enums.FunctionalAccessRights.APPLIC.GUI,
                                                                      Global.RnD.Common.Enums.FunctionalAccessRights.FEATURE.Dialogs,
                                                                      Global.RnD.Common.Enums.FunctionalAccessRights.TOPIC.TestPlan)

                    ' The functional access right of the user is passed on so the custom function
                    ' can apply it to the search results.
                    Return cf.GetSearchResults(type, args, queryOptions, far)
                End Using

            Catch ex As Exception
                ' The Using scope has already been disposed here. Only the log keeps the inner
                ' exception, because the rethrown BusinessException does not wrap it.
                Dim msg As String = $"Custom function '{cfname}' invocation failed!"
                Log.Error(msg, ex)
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), cfname))
            End Try
        End If
    End Function

    ''' <summary>
    ''' Get all assignable parameter profile for a given type and args
    ''' </summary>
    ''' <param name="type">Type</param>
    ''' <param name="args">Arguments</param>
    ''' <returns>List of assignable parameter profiles</returns>
    Public Function GetAssignableParameterProfiles(type As ObjectType, args As String) As List(Of ITestPlanItem) Implements ITestPlan.GetAssignableParameterProfiles

        Dim cfname As String = CustomFunctionType.TestPlanAssignment.GetDescription()
        Dim cf = CustomFunctionResolver.GetCustomFunction(Of ITestPlanAssignment)(cfname)

        If cf Is Nothing Then
            'System error
            Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), cfname))

        Else
            'we have a custom function configured
            Try
                'measure execution time
                Using New CustomCodeStopwatchScope(Session, cf)
                    ' No query options are passed for assignable parameter profiles.
                    Return cf.GetAssignableParameterProfiles(type, args, Nothing)
                End Using

            Catch ex As Exception
                Dim msg As String = $"Custom function '{cfname}' invocation failed!"
                Log.Error(msg, ex)
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), cfname))
            End Try
        End If
    End Function

    ''' <summary>
    ''' Get child parameter definitions for a given parent item
    ''' </summary>
    ''' <param name="parentItem">Parent item</param>
    ''' <param name="type">Type</param>
    ''' <param name="args">Arguments</param>
    ''' <returns>List of child parameter definitions</returns>
    Public Function GetChildParameterDefinitions(parentItem As ITestPlanItem, type As ObjectType, args As String) As List(Of ITestPlanItem) Implements ITestPlan.GetChildParameterDefinitions

        Dim cfname As String = CustomFunctionType.TestPlanAssignment.GetDescription()
        Dim cf = CustomFunctionResolver.GetCustomFunction(Of ITestPlanAssignment)(cfname)

        If cf Is Nothing Then
            'System error
            Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), cfname))

        Else
            'we have a custom function configured
            Try
                'measure execution time
                Using New CustomCodeStopwatchScope(Session, cf)
                    ' Failures are rethrown as BusinessException. AssignTestPlan relies on this,
                    ' so a child lookup failure aborts the assignment.
                    Return cf.GetChildParameterDefinitions(parentItem, type, args)
                End Using

            Catch ex As Exception
                Dim msg As String = $"Custom function '{cfname}' invocation failed!"
                Log.Error(msg, ex)
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), cfname))
            End Try
        End If
    End Function

    ''' <summary>
    ''' Get child method definitions for a given parent item
    ''' </summary>
    ''' <param name="parentItem">Parent item</param>
    ''' <param name="type">Type</param>
    ''' <param name="args">Arguments</param>
    ''' <returns>List of child method definitions</returns>
    Public Function GetChildMethodDefinitions(parentItem As ITestPlanItem, type As ObjectType, args As String) As List(Of ITestPlanItem) Implements ITestPlan.GetChildMethodDefinitions

        Dim cfname As String = CustomFunctionType.TestPlanAssignment.GetDescription()
        Dim cf = CustomFunctionResolver.GetCustomFunction(Of ITestPlanAssignment)(cfname)

        If cf Is Nothing Then
            'System error
            Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), cfname))

        Else
            'we have a custom function configured
            Try
                'measure execution time
                Using New CustomCodeStopwatchScope(Session, cf)
                    Return cf.GetChildMethodDefinitions(parentItem, type, args)
                End Using

            Catch ex As Exception
                Dim msg As String = $"Custom function '{cfname}' invocation failed!"
                Log.Error(msg, ex)
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), cfname))
            End Try
        End If
    End Function

    ''' <summary>
    ''' Assign test plan item
    ''' </summary>
    ''' <param name="type">Type</param>
    ''' <param name="args">Arguments</param>
    ''' <param name="assignedItems">Assigned items</param>
    Public Sub AssignTestPlan(type As ObjectType, args As String, assignedItems As List(Of ITestPlanItem)) Implements ITestPlan.AssignTestPlan

        ' args must be comma-separated decimals, for example "12,15" gives {12D, 15D}. An empty
        ' segment or a non-numeric value throws FormatException, and a null args throws
        ' NullReferenceException.
        Dim ids As Decimal() = GetIdsArray(args)
        Dim instrumentIds As Decimal()

        ' For instruments, args holds RQ values. They are matched against RndvRqSc, and the
        ' distinct SC values of the matching rows are passed on. The query runs at ToArray. For
        ' every other type, the parsed ids are passed unchanged.
        If type = ObjectType.Instrument Then

            Dim testSampleParameters As IQueryable(Of RndvRqSc) =
                Session.Context.RndvRqSc.Where(Function(x) ids.Contains(x.RQ))

            instrumentIds = testSampleParameters.[Select](Function(y) y.SC).Distinct().ToArray()
        Else
            instrumentIds = ids
        End If

        ' This query is lazy and is enumerated by the loop below. assignedItems must not grow
        ' inside that loop, which is why the new definitions are collected first and added
        ' afterwards. Adding them inside the loop would throw InvalidOperationException. The check
        ' reads ParameterProfileId.Value on each ParameterProfile item and on the parent, so a
        ' null id there throws InvalidOperationException.
        Dim configParentItemsWithoutChildren = assignedItems.Where(Function(x) x.ObjectType = ObjectType.InstrConfig AndAlso x.HasChildren AndAlso x.Loaded = False)

        Dim parameterDefinitions As New List(Of ITestPlanItem)

        For Each itpi As ITestPlanItem In configParentItemsWithoutChildren

            'For each config-params found in the assigned-items, we should check if the assigned items contains parameters profiles.
            'In those cases, we need to set for those config-params the "parameterProfileId" from the "profile" and add them in the assigned-items list
            If Not assignedItems.Any(Function(x) x.ObjectType = ObjectType.ParameterProfile AndAlso
                                         x.ParameterProfileId.Value = itpi.ParameterProfileId.Value) Then

                ' This resolves and invokes the custom function again for each parent. A failure
                ' throws BusinessException before AssignTestPlan on the custom function runs.
                Dim paramDefinitions = GetChildParameterDefinitions(itpi, type, args)
                paramDefinitions.ForEach(Sub(s)
                                             ' Generated children take over the parent's profile
                                             ' id, sequence and context keys, so they attach to
                                             ' the same profile and context as the parent.
                                             s.ParameterProfileId = itpi.ParameterProfileId
                                             s.ParameterProfileSeq = itpi.ParameterProfileSeq
                                             s.Context = itpi.Context
                                             s.ContextKey1 = itpi.ContextKey1
                                             s.ContextKey2 = itpi.ContextKey2
                                             s.ContextKey3 = itpi.ContextKey3
                                             s.ContextKey4 = itpi.ContextKey4
                                             s.ContextKey5 = itpi.ContextKey5
                                         End Sub)

                parameterDefinitions.AddRange(paramDefinitions)

            End If

        Next

        'The items should be set to children and must be assigned to a certain AssignmentState, e.g. Connected
        For Each itpi As ITestPlanItem In parameterDefinitions

            ' Only config children are forced to Connected. Every other item keeps the
            ' AssignmentState the custom function gave it.
            If itpi.IsConfigChild Then
                itpi.AssignmentState = ThreeState.Yes
            End If

        Next

        'Add parameter definition elements to the 'assignedItems'
        assignedItems.AddRange(parameterDefinitions)

        ' This query is evaluated in the loop below, after the parameter definitions were added,
        ' so it also sees those items. The check reads ParameterProfileId.Value and
        ' ParameterDefinitionId.Value, so null ids on the parent or on any ParameterDefinition
        ' item throw.
        Dim configChildParentsWithoutChildren = assignedItems.Where(Function(x) x.ObjectType = ObjectType.ParameterProfile AndAlso x.HasChildren AndAlso x.Loaded = False)

        Dim methodDefinitions = New List(Of ITestPlanItem)

        For Each itpi As ITestPlanItem In configChildParentsWithoutChildren
            'In case there are "configChildParents" in the list, and their children are not there, then we need to add them in the assigned-items list, and they need to have the "ParameterDefinitionId" set

            If Not assignedItems.Any(Function(x) x.ObjectType = ObjectType.ParameterDefinition AndAlso
                                         x.ParameterProfileId.Value = itpi.ParameterProfileId.Value AndAlso
                                         x.ParameterDefinitionId.Value = itpi.ParameterDefinitionId.Value) Then

                Dim methodDefs = GetChildMethodDefinitions(itpi, type, args)
                methodDefs.ForEach(Sub(s)
                                       s.ParameterProfileId = itpi.ParameterProfileId
                                       s.ParameterProfileSeq = itpi.ParameterProfileSeq
                                       s.Context = itpi.Context
                                       s.ContextKey1 = itpi.ContextKey1
                                       s.ContextKey2 = itpi.ContextKey2
                                       s.ContextKey3 = itpi.ContextKey3
                                       s.ContextKey4 = itpi.ContextKey4
                                       s.ContextKey5 = itpi.ContextKey5
                                       ' Method definitions additionally take the parent's
                                       ' parameter definition id and sequence.
                                       s.ParameterDefinitionId = itpi.ParameterDefinitionId
                                       s.ParameterDefinitionSeq = itpi.ParameterDefinitionSeq
                                   End Sub)

                methodDefinitions.AddRange(methodDefs)

            End If

        Next

        ' Items the custom function returned as NotConnected keep that state. Only the remaining
        ' config children are forced to Connected. Unlike the parameter definition loop, this one
        ' skips NotConnected items.
        For Each s In methodDefinitions.Where(Function(x) x.AssignmentState <> ThreeState.No)

            If s.IsConfigChild Then
                s.AssignmentState = ThreeState.Yes
            End If

        Next

        'Add method definition elements to the 'assignedItems'
        assignedItems.AddRange(methodDefinitions)

        Dim cfname As String = CustomFunctionType.TestPlanAssignment.GetDescription()
        Dim cf = CustomFunctionResolver.GetCustomFunction(Of ITestPlanAssignment)(cfname)

        If cf Is Nothing Then
            'System error
            Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), cfname))

        Else

            'we have a custom function configured
            Try

                'measure execution time
                Using New CustomCodeStopwatchScope(Session, cf)

                    ' The custom function receives the resolved ids and assignedItems including
                    ' the generated children. The id array is the SC list for instruments and the
                    ' raw ids otherwise.
                    cf.AssignTestPlan(type, instrumentIds, assignedItems)

                End Using
            Catch ex As Exception
                'Remove added sample parameters for previous TestSamples in case of exception
                RemoveAssignableObjectsFromCurrentSession()

                ' The original exception is only logged. The caller gets a translated
                ' BusinessException that carries only the function name.
                Dim msg As String = $"Custom function '{cfname}' invocation failed!"
                Log.Error(msg, ex)
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), cfname))
            End Try

            ' Entries reach mObjectsToAssign only through the Mark...ForAssignment methods.
            ' Clearing this transaction's entries after notifying keeps a later call in the same
            ' transaction from raising the same events again.
            If mObjectsToAssign.Count > 0 Then
                NotifyEventManager()
                RemoveAssignableObjectsFromCurrentSession()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Notify event manager
    ''' </summary>
    Private Sub NotifyEventManager()
        ' mObjectsToAssign is Shared, so entries from every session and instance sit in one
        ' dictionary. Only samples marked under the current Session.TransactionId get an event
        ' here, and each distinct sample gets exactly one event.
        For Each sample As Decimal In mObjectsToAssign.Where(Function(x) x.Value.TransactionId = Session.TransactionId).[Select](Function(x) x.Value.Sample).Distinct()
            ' Collects every marked item for this sample into the single event's "TestPlanItem"
            ' payload. Marking the same item twice yields two entries, because each mark gets its
            ' own Guid key.
            Dim testPlanItemDtoList = mObjectsToAssign.Where(Function(x) x.Value.Sample = sample AndAlso x.Value.TransactionId = Session.TransactionId).[Select](Function(x) x.Value.TestPlanItem).ToList()
            'Create event after successful assignments
            InsertEventInNewTransaction(New List(Of PrimaryKey) From {
                    New PrimaryKey With {.Name = "SC", .Value = sample}
            }, ObjectType.Sample, sample, EventType.TestPlanItemAssigned, New CustomKeyValuePair(Of String, Object)() {
                New CustomKeyValuePair(Of String, Object)() With {
                    .Key = "TestPlanItem",
                    .Value = testPlanItemDtoList
                }
            })

            ' Flags the sample entity as modified in the session context. Nothing is saved here.
            Me.Session.Context.RndvSc.FindFast(Me.Session.Context, sample).ALLOW_MODIFY = AllowModify.InTransition

        Next


    End Sub

    ''' <summary>
    ''' Mark parameter profile for assignment
    ''' </summary>
    ''' <param name="aSampleId">Sample ID</param>
    ''' <param name="aParameterProfile">Parameter profile</param>
    Public Sub MarkParameterProfileForAssignment(aSampleId As Decimal, aParameterProfile As ITestPlanItem) Implements ITestPlan.MarkParameterProfileForAssignment

        ' The item is copied into a new DTO, so later changes to aParameterProfile do not alter
        ' the event payload. The fresh Guid key means TryAdd always adds a new entry.
        Dim tpiDtO = MapToTestPlanDTOInstance(aParameterProfile)
        'Create object to assign after successful assignments
        mObjectsToAssign.TryAdd(Guid.NewGuid(), New AssignableTestPlanItem() With {.Sample = aSampleId, .TransactionId = Session.TransactionId, .TestPlanItem = tpiDtO})
    End Sub

    ''' <summary>
    ''' Mark parameter definition for assignment
    ''' </summary>
    ''' <param name="aSampleId">Sample ID</param>
    ''' <param name="aParameter">Parameter</param>
    Public Sub MarkParameterDefinitionForAssignment(aSampleId As Decimal, aParameter As ITestPlanItem) Implements ITestPlan.MarkParameterDefinitionForAssignment

        Dim tpiDtO = MapToTestPlanDTOInstance(aParameter)
        'Create object to assign after successful assignments
        mObjectsToAssign.TryAdd(Guid.NewGuid(), New AssignableTestPlanItem() With {.Sample = aSampleId, .TransactionId = Session.TransactionId, .TestPlanItem = tpiDtO})
    End Sub

    ''' <summary>
    ''' Mark method definition for assignment
    ''' </summary>
    ''' <param name="aSampleId">Sample ID</param>
    ''' <param name="aMethod">Method</param>
    Public Sub MarkMethodDefinitionForAssignment(aSampleId As Decimal, aMethod As ITestPlanItem) Implements ITestPlan.MarkMethodDefinitionForAssignment

        Dim tpiDtO = MapToTestPlanDTOInstance(aMethod)
        'Create object to assign after successful assignments
        mObjectsToAssign.TryAdd(Guid.NewGuid(), New AssignableTestPlanItem() With {.Sample = aSampleId, .TransactionId = Session.TransactionId, .TestPlanItem = tpiDtO})
    End Sub

    ''' <summary>
    ''' Get ids array
    ''' </summary>
    ''' <param name="ids">String with id array</param>
    ''' <returns>Decimal array of ids</returns>
    Private Shared Function GetIdsArray(ids As String) As Decimal()

        ' Decimal.Parse uses the current culture, so the decimal separator depends on it.
        Return ids.Split(","c).[Select](Function(x) Decimal.Parse(x)).ToArray()
    End Function

    ''' <summary>
    ''' Map the <see cref="ITestPlanItem"/> to <see cref="TestPlanItemDTO"/> 
    ''' </summary>
    ''' <param name="aTestPlanItem">Test plan item to be mapped</param>
    ''' <returns>Instance of <see cref="TestPlanItemDTO"/></returns>
    Private Function MapToTestPlanDTOInstance(ByVal aTestPlanItem As ITestPlanItem) As TestPlanItemDTO
        Return New TestPlanItemDTO() With {
            .ShortDescription = aTestPlanItem.ShortDescription,
            .Description = aTestPlanItem.Description,
            .Version = aTestPlanItem.Version,
            .ObjectType = aTestPlanItem.ObjectType,
            .HasChildren = aTestPlanItem.HasChildren,
            .IsDefinition = aTestPlanItem.IsDefinition,
            .AssignmentState = aTestPlanItem.AssignmentState,
            .ContextDescription = aTestPlanItem.ContextDescription,
            .ParameterProfileId = aTestPlanItem.ParameterProfileId,
            .ParameterProfileSeq = aTestPlanItem.ParameterProfileSeq,
            .ParameterGroupNode = aTestPlanItem.ParameterGroupNode,
            .Context = aTestPlanItem.Context,
            .ContextKey1 = aTestPlanItem.ContextKey1,
            .ContextKey2 = aTestPlanItem.ContextKey2,
            .ContextKey3 = aTestPlanItem.ContextKey3,
            .ContextKey4 = aTestPlanItem.ContextKey4,
            .ContextKey5 = aTestPlanItem.ContextKey5,
            .ParameterDefinitionId = aTestPlanItem.ParameterDefinitionId,
            .ParameterDefinitionSeq = aTestPlanItem.ParameterDefinitionSeq,
            .ParameterNode = aTestPlanItem.ParameterNode,
            .MethodDefinitionId = aTestPlanItem.MethodDefinitionId,
            .MethodDefinitionSeq = aTestPlanItem.MethodDefinitionSeq,
            .MethodNode = aTestPlanItem.MethodNode
        }
    End Function

    ''' <summary>
    ''' Remove assignable objects in mObjectsToAssign Set for current session  
    ''' </summary>
    Private Sub RemoveAssignableObjectsFromCurrentSession()

        ' Materialized first so removal runs over a fixed list. TryRemove simply returns False for
        ' a key that is already gone.
        Dim KVPSet = mObjectsToAssign.Where(Function(x) x.Value.TransactionId = Session.TransactionId).ToList()
        For Each sampleItem In KVPSet
            Dim assignableObject As AssignableTestPlanItem = Nothing
            mObjectsToAssign.TryRemove(sampleItem.Key, assignableObject)
        Next
    End Sub

#End Region ' Methods

#Region " Nested classes "

    ''' <summary>
    ''' Wrapper class for the two parameters required for the event.
    ''' </summary>
    ''' <remarks>Use a concurrent dictionary in order to avoid inconsistency.</remarks>
    Private Class AssignableTestPlanItem
        ''' <summary>
        ''' The sample is needed as an argument for the event.
        ''' </summary>
        ''' <value>The sample ID</value>
        Public Property Sample As Decimal

        ''' <summary>
        ''' The test plan item is also needed as an argument for the event.
        ''' </summary>
        ''' <value>The test plan item DTO</value>
        Public Property TestPlanItem As TestPlanItemDTO

        ''' <summary>
        ''' Current transaction ID. Needed for validating the event similar to the other events.
        ''' </summary>
        ''' <value>The transaction ID</value>
        Public Property TransactionId As String
    End Class

    ''' <summary>
    ''' The test plan items that have been marked for assignment.
    ''' </summary>
    Private Shared Property mObjectsToAssign As New ConcurrentDictionary(Of Guid, AssignableTestPlanItem)

#End Region ' Nested classes
End Class
End Namespace
