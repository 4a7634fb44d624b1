Imports RnD.Common.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Threading
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Constants
Imports System.Collections.Concurrent
Imports RnD.Model.EF

Namespace Sample
    ''' <summary>
    ''' Collects the sub-sample creation tasks and sessions recorded for each parent sample. Only
    ''' the call made with the head sample waits for the tasks and saves them.
    ''' </summary>
    Public Class SampleSubSampleHandler

        ''' <summary>
        ''' Represents a list of sample sub-samples created within the frame of the 
        ''' business functionality 'CreateSampleSubSamples'. It stores a tuple containing:
        '''   Item1 :   The identifier of the parent sample of the sub-samples.
        '''   Item2 :   The list of tasks that have been executed for the parent sample.
        '''   Item3 :   The session (enumerable of Session(Of RnDConnection)) associated with each created sub-sample. 
        '''             This object contains both the session object as well as the dependants.
        ''' </summary>
        Private SubSamplesCollection As New ConcurrentBag(Of Tuple(Of Decimal, List(Of Task(Of SubSampleCreationResult)), IEnumerable(Of OrderedSession)))

        ''' <summary>
        ''' Represent a list of tasks to be filled as they are created and then executed.
        ''' As soon as a 'Task' is finished the list is cleared during the waiting procedure.
        ''' </summary>
        Private NewTasks As New List(Of Task(Of SubSampleCreationResult))

        ''' <summary>
        ''' Is used to synchronize access to the class-level collections.
        ''' </summary>
        Private SyncObject As New Object

        ''' <summary>
        ''' The wait handle used to wait for the executing tasks.
        ''' </summary>
        Private WaitHandle As New EventWaitHandle(False, EventResetMode.AutoReset)

        ''' <summary>
        ''' Represent the current class logger.
        ''' </summary>
        Private ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Sample))

        ''' <summary>
        ''' Represents the BusinessLayer session used for retrieval and and updating.
        ''' </summary>
        Private Session As Interfaces.ISession(Of RnDConnection)

        ''' <summary>
        ''' Represents a synchronised space for generating a sequence
        ''' df numbers used internally for naming the session objects
        ''' used to create sub-samples.
        ''' </summary>
        Private mSessionsCounter As Integer = 0

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection), ByVal aHeadSample As SampleSequenceRecord)
            Session = aSession

            HeadSample = aHeadSample
        End Sub

        ''' <summary>
        ''' Interlocked keeps the sequence unique across parallel tasks; the first call returns 1.
        ''' </summary>
        Public Function GetNextSessionSequence() As Integer
            Return System.Threading.Interlocked.Increment(mSessionsCounter)
        End Function

        Public Property HeadSample As SampleSequenceRecord

        Private Property mSample As Sample

        ''' <summary>
        ''' Created on first use with the handler's session; it is used only to save the
        ''' parent-child associations.
        ''' </summary>
        Private ReadOnly Property Sample As Sample
            Get
                If mSample Is Nothing Then
                    mSample = New Sample(Session)
                End If
                Return mSample
            End Get
        End Property

        ''' <summary>
        ''' Represents the main method that is invoked for triggering 
        ''' the saving process of all the created sub-samples.
        ''' </summary>
        Public Function InitTasksWaitAndSave(ByVal aSample As SampleSequenceRecord) As List(Of SampleFullDTO)
            ' Calls for any other sample return Nothing without saving, so only the head sample's
            ' call saves the collected sub-samples.
            If Object.ReferenceEquals(aSample, HeadSample) Then
                Return Save()
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Represent the procedure that records the information about the result of the
        ''' creation process of the sub-samples. The created sub-samples information are stored locally and are
        ''' saved onto the database at the appropriate time.
        ''' </summary>
        ''' <param name="aTasks">Represents the list of the tasks executed.</param>
        ''' <param name="aSessions">Represents the of sessions associated to the created sub-samples.</param>
        Public Sub InsertSubSamplesCollection(ByVal aParentSampleId As Decimal, _
                                              ByVal aTasks As List(Of Task(Of SubSampleCreationResult)), _
                                              ByVal aSessions As IEnumerable(Of OrderedSession))
            ' The ConcurrentBag needs no lock, but NewTasks is a plain List, so it is filled under
            ' SyncObject.
            SubSamplesCollection.Add(New Tuple(Of Decimal, List(Of Task(Of SubSampleCreationResult)), IEnumerable(Of OrderedSession))(aParentSampleId, aTasks, aSessions))

            SyncLock SyncObject
                For Each lTask In aTasks
                    NewTasks.Add(lTask)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' The snapshot and clear happen under one lock, so a task added meanwhile goes to the next
        ''' snapshot instead of being lost.
        ''' </summary>
        Private Function GetTasks() As Task(Of SubSampleCreationResult)()
            Dim lTasks As Task(Of SubSampleCreationResult)()
            SyncLock SyncObject
                lTasks = NewTasks.ToArray

                NewTasks.Clear()
            End SyncLock

            Return lTasks
        End Function

        ''' <summary>
        ''' Creates one sub-sample of aParentSample from the details prepared on the calling thread
        ''' (its initializer, info cards and parameter groups), in a session of its own that is added
        ''' to aSessions and saved later by Save. The new sample shares this handler, so its own
        ''' sub-samples are collected here too. The parent-child links, and their sequence, are
        ''' written by Save (AssignSampleToSample), so aSequenceNumber is not stored here.
        ''' </summary>
        Public Function CreateChildSample(ByVal aParentSample As SampleSequenceRecord,
                                          ByVal aChildSampleTypeInformation As SampleTypeInformation,
                                          ByVal aInitializer As Stubs.InitializerStub,
                                          ByVal aReferenceDate As DateTimeOffset,
                                          ByVal aSequenceNumber As Decimal,
                                          ByVal aSessions As ConcurrentBag(Of OrderedSession),
                                          ByVal aInfoCards As ICollection(Of Stubs.InfoCardStub),
                                          ByVal aParameterGroups As ICollection(Of Stubs.ParameterGroupStub)) As SubSampleCreationResult
            aInitializer.ReferenceDate = aReferenceDate
            aInitializer.Template = aChildSampleTypeInformation.SampleType
            aInitializer.TemplateVersion = aChildSampleTypeInformation.SampleTypeVersion
            Return Sessions.CreateNewOrUseExistingForTask(Session, aSessions).InvokeMethodInSession(
                Function(lSession)
                    Dim lSample As New Sample(lSession) With {.SampleSubSampleHandler = Me}
                    Dim lSubSampleDto = lSample.CreateInternal(aInitializer, New List(Of Common.ExtendedParameter), Nothing, Nothing, aInfoCards, aParameterGroups)
                    Dim lSubSample = lSession.Context.RndvSc.Local.First(Function(x) x.SC = aInitializer.SampleId)
                    Return New SubSampleCreationResult(lSubSampleDto, aParentSample, lSubSample)
                End Function)
        End Function

        Public Function Save() As List(Of SampleFullDTO)
            ' A span of -1 milliseconds means an infinite timeout, so WaitAll blocks until every
            ' task ends.
            Dim lTimeOut As New TimeSpan(0, 0, 0, 0, -1)

            ' Stores the tuples denoting the sample association.
            ' Item 1 represents the parent sample identifier
            ' Item 2 represents the sub-sample identifier
            Dim lAssociations As New List(Of Tuple(Of Decimal, Decimal))

            ' Stores the list of DTOs for all created sub-samples during the current invocation of the save method.
            Dim lSubSamples As New List(Of SampleFullDTO)

            ' When nothing was recorded, the result is Nothing rather than an empty list.
            If SubSamplesCollection.Count <= 0 Then
                Return Nothing
            End If

            ' Get the list of tasks currently in the 'NewTasks.
            ' The list of tasks is freed in order to allow additional ones to be added during
            ' the waiting procedure.
            Dim lCurrentTasks As Task(Of SubSampleCreationResult)() = GetTasks()

            ' Wait until all tasks are finished
            Do While lCurrentTasks.Count() > 0
                ' Tasks may record more sub-samples while running, so the loop repeats until a
                ' snapshot comes back empty. If any task faults, the save stops before any session
                ' is saved.
                Try
                    ' a new handle for waiting the executing tasks
                    Global.System.Threading.Tasks.Task.WaitAll(lCurrentTasks, lTimeOut)
                Catch ex As AggregateException
                    ' if extra information is needed at this point it can be obtained from the exception thrown
                    For Each lExceptionItem As Exception In ex.InnerExceptions
                        Log.Error(lExceptionItem)
                    Next
                    Throw New BusinessException("One or more tasks failed while creating the required sub-samples.")
                Catch ex As Exception
                    Throw
                End Try

                ' Set the list of the tasks again
                lCurrentTasks = GetTasks()
            Loop

            Try
                For Each lTuple In SubSamplesCollection
                    Dim lParentSampleId As Decimal = lTuple.Item1
                    Dim lTasks As List(Of Task(Of SubSampleCreationResult)) = lTuple.Item2
                    ' Sessions are saved in creation order. OrderBy is deferred, so the cleanup
                    ' below enumerates the same ordered sessions again.
                    Dim lSessions As IOrderedEnumerable(Of OrderedSession) = lTuple.Item3.OrderBy(Function(x) x.Sequence)

                    Log.Info(String.Format("Save created sub-samples for sample with ID {0}.", lParentSampleId))

                    Try
                        For Each lDependencySession In lSessions
                            Session.EventTree.Insert(lDependencySession, lDependencySession.EventTree)
                            ' The head session's cache is merged into each dependent session.
                            ' When a key is present in both caches, the dependent session's entry is kept.
                            lDependencySession.Authorizer.SampleAuthorizationCache = Session.Authorizer.SampleAuthorizationCache.Concat(lDependencySession.Authorizer.SampleAuthorizationCache).GroupBy(Function(x) x.Key).ToDictionary(Function(g) g.Key, Function(g) g.Last().Value)

                            lDependencySession.SaveChanges("CreateSampleSubSamples", False)
                            lDependencySession.CleanUp(False)
                        Next
                    Catch lException As Exception
                        'try to close all the instances of current transaction if there is 
                        For Each lDependencySession In lSessions
                            ' Every session of this parent is cleaned up, including ones already
                            ' saved, before the error is rethrown.
                            lDependencySession.CleanUp(False)
                        Next

                        Throw
                    End Try

                    For Each lResult In lTasks
                        ' Each task has already completed in the wait loop, so reading Result does
                        ' not block here.
                        lAssociations.Add(New Tuple(Of Decimal, Decimal)(lResult.Result.ParentSample.SC, lResult.Result.SubSample.SC))
                        lSubSamples.Add(lResult.Result.SubSampleDTO)
                    Next
                Next
            Catch lException As Exception
                Log.ErrorFormat("An error occurred during saving the created sub-samples. {0}", New Object() {lException})
                Throw
            End Try

            ' Associations are written only after all sessions are saved, and only pairs reachable
            ' from the head sample are saved.
            SaveAssociation(HeadSample.SC, lAssociations)
            Return lSubSamples
        End Function

        ''' <summary>
        ''' Represents the saving procedure for sample associations for the DTO's 
        ''' and also for each sub-sample.
        ''' </summary>
        ''' <param name="aParentId">Represents the parent sample that would be associated to its children.</param>
        ''' <param name="aListOfResults">Represents the tuple list denoting the association between parent and child samples.</param>
        Private Sub SaveAssociation(ByVal aParentId As Decimal, ByVal aListOfResults As List(Of Tuple(Of Decimal, Decimal)))
            ' Pairs are matched on SC, and children are ordered by ID. For example, with pairs
            ' 10-11, 10-12 and 11-13 from head 10, the order is 10 to [11, 12], then 11 to [13],
            ' then 12 with none. The pairs must form a tree for the recursion to end.
            Dim lSubSamples As IOrderedEnumerable(Of Tuple(Of Decimal, Decimal)) = (From lItem In aListOfResults Where lItem.Item1 = aParentId Order By lItem.Item2)
            If lSubSamples.Count > 0 Then
                Sample.AssignSampleToSample(aParentId, (From lItemToBeSaved In lSubSamples Select New Global.RnD.Common.Interfaces.GenericDTOKeys() With {.ID = lItemToBeSaved.Item2}).ToList)

                For Each lSubSampleItem As Tuple(Of Decimal, Decimal) In lSubSamples
                    SaveAssociation(lSubSampleItem.Item2, aListOfResults)
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Result of one creation task. Save reads the parent and sub-sample SC to build the
    ''' associations, and the DTO for the returned list.
    ''' </summary>
    Public Class SubSampleCreationResult
        Public Property ParentSample As SampleSequenceRecord

        Public Property SubSample As SampleSequenceRecord

        Public Property SubSampleDTO As SampleFullDTO

        Public Sub New(ByVal aSubSampleDTO As SampleFullDTO, _
                       ByVal aParentSample As SampleSequenceRecord, _
                       ByVal aSubSample As SampleSequenceRecord)
            SubSampleDTO = aSubSampleDTO
            ParentSample = aParentSample
            SubSample = aSubSample
        End Sub
    End Class
End Namespace
