' Copies glossary objects, each described by a SyncObjectDTO, from a source database to a target
' database, or only reports whether such a copy is needed. The constructor resolves the connection
' strings and database names and looks up the executing user in the target database. Execute and
' CheckIfSynchronisationIsNeeded both sort the DTOs in place and open a fresh source and target
' unit of work for each DTO. Each builds a transfer object through the factory and hands it to the
' recursive TransferObject or CheckObject. The tracking lists and the check cache are instance
' fields shared by these recursive calls, and some of them survive from one call to the next.
Imports RnD.BusinessLayer.Interfaces.GlossarySync
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Factories
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Public Class Synchronizer
    ''' <summary>
    ''' Transfer objects already written to the target. Both public entry points clear it at their
    ''' start, and TransferObject uses it so that an object reached through several reference paths
    ''' is written once.
    ''' </summary>
    Protected mAlreadyTransferedObjects As New List(Of ITransferObject)
    ''' <summary>
    ''' Associated objects that TransferObject has already visited. Only Execute clears it.
    ''' </summary>
    Protected mAlreadyCheckedForTransferedObjects As New List(Of ITransferObject)
    ''' <summary>
    ''' Cache of CheckObject results keyed by source DTO. This class never clears it, so results
    ''' persist across calls for the life of the instance. Lookups scan the keys with
    ''' SyncObjectDTOEqualityComparer rather than relying on the dictionary's own key equality.
    ''' </summary>
    Protected mAlreadyCheckedObject As New Dictionary(Of SyncObjectDTO, CheckResponse)
    ''' <summary>
    ''' Associated objects that CheckObject has already visited. This class never clears it.
    ''' </summary>
    Protected mAlreadyCheckedForSynchronizationObjects As New List(Of ITransferObject)
    Protected mTransferObjectFactory As ITransferObjectFactory
    Protected mUnitOfWorkFactory As IUnitOfWorkFactory
    Protected mSyncCommon As ISyncCommon
    ''' <summary>
    ''' The active target-database user resolved in the constructor. Each Transfer call receives it.
    ''' </summary>
    Protected mSyncExecutor As RndvUs
    Protected mSourceConnectionStringName As String
    Protected mTargetConnectionStringName As String
    Protected mSourceDBName As String
    Protected mTargetDBName As String
    Protected mSourceUserName As String
    Protected mBrowserGuid As Guid
    ''' <summary>
    ''' Number of DTOs handled so far in the current Execute call. It feeds the progress percentage.
    ''' </summary>
    Protected mProcessedObjects As Integer = 0
    Protected mTimeZoneId As TimeZoneId
    Protected mEventManagerClient As RnD.Glossary.Sync.Interfaces.IEventManagerClient

    Protected ReadOnly Property EventManagerClient As IEventManagerClient
        Get
            ' The client is created on first use and then reused for every later event-processing
            ' call on this instance.
            If mEventManagerClient Is Nothing Then
                mEventManagerClient = mUnitOfWorkFactory.GetEventManagerClient(EventManagerType.Synchronous)
            End If
            Return mEventManagerClient
        End Get
    End Property

    Sub New(aSourceDBConStringName As String,
            aTargetDBConStringName As String,
            aTargetUserName As String,
            aTimeZoneId As TimeZoneId,
            Optional aTransferObjectFactory As ITransferObjectFactory = Nothing,
            Optional aUnitOfWorkFactory As IUnitOfWorkFactory = Nothing,
            Optional aSyncCommon As ISyncCommon = Nothing,
            Optional aSourceUserName As String = Nothing,
            Optional aBrowserGuid As Guid = Nothing)
        Logger.Instance.InfoFormat("A new Synchronizer instance is getting created for user with id {0}, source db {1} and target db {2}.", aTargetUserName, aSourceDBConStringName, aTargetDBConStringName)
        mTransferObjectFactory = If(aTransferObjectFactory, New TransferObjectFactory())
        mUnitOfWorkFactory = If(aUnitOfWorkFactory, New UnitOfWorkFactory())
        mSyncCommon = If(aSyncCommon, New SyncCommon())

        ' Later lines read mSourceConnectionStringName and mTargetConnectionStringName, so this
        ' call is relied on to fill both of them.
        mSyncCommon.GetEffectiveConnectionStrings(aSourceDBConStringName, aTargetDBConStringName, mSourceConnectionStringName, mTargetConnectionStringName)

        mSourceDBName = mSyncCommon.GetDatabaseName(mSyncCommon.GetConnectionString(mSourceConnectionStringName))
        mTargetDBName = mSyncCommon.GetDatabaseName(mSyncCommon.GetConnectionString(mTargetConnectionStringName))
        mSourceUserName = aSourceUserName
        mTimeZoneId = aTImeZoneId
        ' This must stay after the connection-string and time-zone assignments.
        ' GetSynchronizationExecutor opens a unit of work on mTargetConnectionStringName with
        ' mTimeZoneId, both read from the fields.
        mSyncExecutor = GetSynchronizationExecutor(aTargetUserName, mSourceConnectionStringName)
        mBrowserGuid = aBrowserGuid
    End Sub
    ''' <summary>
    ''' A null list throws and an empty list does nothing. Otherwise each DTO is transferred and
    ''' saved separately, so a failure in one object's Try block is reported and the loop moves on.
    ''' The mAlreadyCheckedObject cache is not reset here.
    ''' </summary>
    Public Sub Execute(aSyncObjectDTOs As List(Of SyncObjectDTO), Optional aFeedbackProvider As ISynchronizationFeedbackProvider = Nothing)

        If aSyncObjectDTOs Is Nothing Then
            Logger.Instance.Error("Invalid list of objects to be synchronized. List is null.")
            Throw New SynchronizationException("Invalid list of objects to be synchronized. List is null.")
        End If

        Logger.Instance.InfoFormat("{0} objects planned to be transferred.", aSyncObjectDTOs.Count)

        If aSyncObjectDTOs.Count > 0 Then
            mAlreadyTransferedObjects.Clear()
            mAlreadyCheckedForTransferedObjects.Clear()
            mProcessedObjects = 0

            ' The sort mutates the caller's list, and the comparer decides the processing order.
            aSyncObjectDTOs.Sort(New SyncObjectDTOComparer)

            For Each syncObjectDTO As SyncObjectDTO In aSyncObjectDTOs

                ' The source and target units of work differ only in connection string and the
                ' final flag. Both are disposed at the end of each DTO's iteration.
                Using sourceUnitOfWork As IUnitOfWork = mUnitOfWorkFactory.GetUnitOfWork(mSourceConnectionStringName,
                                                                            mTimeZoneId,
                                                                            Nothing,
                                                                            False)

                    Using targetUnitOfWork As IUnitOfWork = mUnitOfWorkFactory.GetUnitOfWork(mTargetConnectionStringName,
                                                                 mTimeZoneId,
                                                                  Nothing,
                                                                 True)

                        ' This check sits outside the Try. If it throws, the exception leaves
                        ' Execute and the remaining DTOs are not processed.
                        mSyncCommon.CheckDatabasesCompatibility(sourceUnitOfWork, targetUnitOfWork)

                        Logger.Instance.InfoFormat("Transferring {0}", syncObjectDTO.GetIdentityInformation())

                        ' The counter is incremented before the transfer is attempted, so failed
                        ' objects also advance the reported percentage.
                        mProcessedObjects += 1

                        Dim languageEntityTransferer = New LanguageEntityTransferer(sourceUnitOfWork, targetUnitOfWork, New LanguageTransferUtils)

                        Dim transferObject As ITransferObject = mTransferObjectFactory.GetObject(syncObjectDTO,
                                                                                                 sourceUnitOfWork,
                                                                                                 targetUnitOfWork,
                                                                                                 mSyncCommon,
                                                                                                 mUnitOfWorkFactory.GetStatusModifierApi(targetUnitOfWork),
                                                                                                 languageEntityTransferer)

                        If transferObject IsNot Nothing Then

                            ' When TransferObject throws, SaveChanges is never reached for this
                            ' object, and the failure is reported with the Fail status.
                            Try

                                Me.TransferObject(transferObject)

                                ' Success is reported before SaveChanges and event processing. If
                                ' either of those then throws, the catch also sends Fail for the
                                ' same object, so one object can be reported twice.
                                If aFeedbackProvider IsNot Nothing Then
                                    ' mProcessedObjects is reset at the start of Execute, so it
                                    ' counts only objects from the current call. The
                                    ' quotient is a Double and Math.Round rounds halves to
                                    ' even: object 1 of 8 gives 12.5, reported as 12, and 3 of
                                    ' 4 gives 75.
                                    aFeedbackProvider.SendProgress(Math.Round(mProcessedObjects / aSyncObjectDTOs.Count * 100), syncObjectDTO, SynchronizationProgressStatus.Success, Nothing, mSourceConnectionStringName, mSourceUserName, mBrowserGuid)
                                End If

                                targetUnitOfWork.SaveChanges("GSM saves changes in target database.")
                                ' Events are processed only after the save succeeds: first for the
                                ' unit of work's own transaction, then for each underlying
                                ' transaction id of its session.
                                EventManagerClient.ProcessEvents(targetUnitOfWork.TransactionId, mTargetConnectionStringName, mTimeZoneId, Nothing, Nothing)

                                For Each transactionId In targetUnitOfWork.Session.UnderlyingTransactionIds
                                    EventManagerClient.ProcessEvents(transactionId, mTargetConnectionStringName, mTimeZoneId, Nothing, Nothing)
                                Next

                            Catch ex As Exception
                                Logger.Instance.Error(ex.Message, ex)
                                If aFeedbackProvider IsNot Nothing Then
                                    aFeedbackProvider.SendProgress(Math.Round(mProcessedObjects / aSyncObjectDTOs.Count * 100), syncObjectDTO, SynchronizationProgressStatus.Fail, ex.Message, mSourceConnectionStringName, mSourceUserName, mBrowserGuid)
                                End If
                            End Try
                        Else
                            Logger.Instance.ErrorFormat("{0} not found.", syncObjectDTO.GetIdentityInformation())
                        End If
                    End Using
                End Using
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns one response per DTO, in the sorted order, and an empty list when the input is
    ''' empty. A null list throws. Nothing is saved to the target here.
    ''' </summary>
    Public Function CheckIfSynchronisationIsNeeded(aSyncObjectDTOs As List(Of SyncObjectDTO)) As List(Of SyncObjectResponseDTO)
        Dim responseSyncObjectDTOs = New List(Of SyncObjectResponseDTO)

        If aSyncObjectDTOs Is Nothing Then
            Logger.Instance.Error("Invalid list of objects to be checked. List is null.")
            Throw New SynchronizationException("Invalid list of objects to be checked. List is null.")
        End If

        Logger.Instance.InfoFormat("{0} objects to be checked for transferability.", aSyncObjectDTOs.Count)

        If aSyncObjectDTOs.Any Then
            mAlreadyTransferedObjects.Clear()
            aSyncObjectDTOs.Sort(New SyncObjectDTOComparer)

            For Each syncObjectDTO As SyncObjectDTO In aSyncObjectDTOs

                Using sourceUnitOfWork As IUnitOfWork = mUnitOfWorkFactory.GetUnitOfWork(mSourceConnectionStringName, mTimeZoneId, Nothing, False)
                    Using targetUnitOfWork As IUnitOfWork = mUnitOfWorkFactory.GetUnitOfWork(mTargetConnectionStringName, mTimeZoneId, Nothing, True)

                        mSyncCommon.CheckDatabasesCompatibility(sourceUnitOfWork, targetUnitOfWork)

                        Logger.Instance.InfoFormat("Checking {0}", syncObjectDTO.GetIdentityInformation())

                        Dim languageEntityTransferer = New LanguageEntityTransferer(sourceUnitOfWork, targetUnitOfWork, New LanguageTransferUtils)

                        Dim transferObject As ITransferObject = mTransferObjectFactory.GetObject(syncObjectDTO, sourceUnitOfWork, targetUnitOfWork, mSyncCommon, mUnitOfWorkFactory.GetStatusModifierApi(targetUnitOfWork), languageEntityTransferer)

                        ' The response is created before the Try so that every DTO still gets an
                        ' entry when the check throws.
                        Dim responseDTO = New SyncObjectResponseDTO(syncObjectDTO)

                        Try
                            If transferObject IsNot Nothing Then
                                responseDTO.Status = CheckObject(transferObject)
                            Else
                                responseDTO.Status = SynchronisationStatus.No_Transferability
                                responseDTO.Message = String.Format("{0} not found.", syncObjectDTO.GetIdentityInformation())
                            End If
                        Catch ex As Exception
                            responseDTO.Message = ex.Message
                            responseDTO.Status = SynchronisationStatus.No_Transferability
                            Logger.Instance.Error(ex.Message)
                        End Try

                        responseSyncObjectDTOs.Add(responseDTO)

                        Logger.Instance.InfoFormat("The state of the checked object is {0}", responseDTO.Status)
                    End Using
                End Using
            Next
        End If
        Return responseSyncObjectDTOs
    End Function

    ''' <summary>
    ''' The order matters. Referenced data is transferred first so that dependencies exist in the
    ''' target, then this object, then its associated objects, and last its associations and related
    ''' data. CheckTransferability is expected to throw when the object cannot be transferred, which
    ''' aborts the whole recursion.
    ''' </summary>
    Protected Overridable Sub TransferObject(aTransferObject As ITransferObject)
        If aTransferObject Is Nothing Then
            Logger.Instance.ErrorFormat("{0} not found.", "Transfer object")
            Throw New SynchronizationException("{0} not found.", "Transfer object")
        End If

        Dim takeOverObject = aTransferObject.CheckIfMustBeTransfered()

        aTransferObject.CheckTransferability()

        ' A duplicate is not written again. Find takes the first recorded object whose source DTO
        ' matches on all eleven listed fields, and that object's target is reused for this one.
        If mAlreadyTransferedObjects.Contains(aTransferObject, New GenericTransferObjectEqualityComparer) Then
            aTransferObject.SetNewTargetObjectToTransfer(mAlreadyTransferedObjects.Find(Function(x) x.SourceSyncObjectDTO.ShortDescription = aTransferObject.SourceSyncObjectDTO.ShortDescription _
                                                                                                AndAlso x.SourceSyncObjectDTO.Version = aTransferObject.SourceSyncObjectDTO.Version _
                                                                                                AndAlso x.SourceSyncObjectDTO.Type = aTransferObject.SourceSyncObjectDTO.Type _
                                                                                                AndAlso x.SourceSyncObjectDTO.Context = aTransferObject.SourceSyncObjectDTO.Context _
                                                                                                AndAlso x.SourceSyncObjectDTO.ContextKey1 = aTransferObject.SourceSyncObjectDTO.ContextKey1 _
                                                                                                AndAlso x.SourceSyncObjectDTO.ContextKey2 = aTransferObject.SourceSyncObjectDTO.ContextKey2 _
                                                                                                AndAlso x.SourceSyncObjectDTO.ContextKey3 = aTransferObject.SourceSyncObjectDTO.ContextKey3 _
                                                                                                AndAlso x.SourceSyncObjectDTO.ContextKey4 = aTransferObject.SourceSyncObjectDTO.ContextKey4 _
                                                                                                AndAlso x.SourceSyncObjectDTO.ContextKey5 = aTransferObject.SourceSyncObjectDTO.ContextKey5 _
                                                                                                AndAlso x.SourceSyncObjectDTO.TaskType = aTransferObject.SourceSyncObjectDTO.TaskType _
                                                                                                AndAlso x.SourceSyncObjectDTO.LayoutType = aTransferObject.SourceSyncObjectDTO.LayoutType))

            Logger.Instance.InfoFormat(String.Format("Skipping {0} because it has been already transferred.", aTransferObject.SourceSyncObjectDTO.GetIdentityInformation()))

            Exit Sub
        End If

        Dim referencedObjects = aTransferObject.GetReferencedData()

        ' Each referenced object is passed on without a null check. A Nothing entry makes the
        ' recursive call throw SynchronizationException.
        If referencedObjects IsNot Nothing AndAlso referencedObjects.Count > 0 Then
            For Each refObj In referencedObjects
                TransferObject(refObj)
            Next
        End If

        ' An object is recorded only when it is actually transferred. An object that does not need
        ' transferring is not recorded, so reaching it again repeats its checks and recursion.
        If takeOverObject Then
            aTransferObject.Transfer(mSyncExecutor, mSourceDBName, mTargetDBName)
            mAlreadyTransferedObjects.Add(aTransferObject)
            Logger.Instance.InfoFormat("{0} has been transferred.", aTransferObject.SourceSyncObjectDTO.GetIdentityInformation())
        End If

        Dim associatedObjects = aTransferObject.GetAssociatedTransferObjects()

        If associatedObjects IsNot Nothing AndAlso associatedObjects.Count > 0 Then

            For Each refObj In associatedObjects
                If refObj IsNot Nothing Then

                    Dim refObjMustBeTransfered = refObj.CheckIfMustBeTransfered()

                    ' An associated object is entered if it has not been visited, or if it reports
                    ' that it must be transferred. In the second case mAlreadyTransferedObjects
                    ' still prevents a second write of it. Both operands are already evaluated, so
                    ' the non-short-circuit Or has no side effect.
                    If Not mAlreadyCheckedForTransferedObjects.Contains(refObj, New GenericTransferObjectEqualityComparer) Or refObjMustBeTransfered Then
                        mAlreadyCheckedForTransferedObjects.Add(refObj)
                        TransferObject(refObj)
                    End If

                End If
            Next
        End If

        ' These steps run after the associated objects have been handled, so associations and
        ' related data can point at objects already present in the target.
        If takeOverObject Then
            aTransferObject.TransferAssociations()
            aTransferObject.TransferRelatedData()
            aTransferObject.DeactivateOldObjectInTargetDatabase()
        End If
    End Sub

    ''' <summary>
    ''' Returns Transferable as soon as this object, or any referenced or associated object reached
    ''' depth-first, must be transferred. Otherwise it returns the status of the last child checked,
    ''' or More_Than_One_Possibility when there was none. For example, an object that needs no
    ''' transfer and has no references or associations yields More_Than_One_Possibility. Every
    ''' outcome is cached.
    ''' </summary>
    Private Function CheckObject(aTransferObject As ITransferObject) As SynchronisationStatus
        Dim status As SynchronisationStatus = SynchronisationStatus.More_Than_One_Possibility
        If aTransferObject Is Nothing Then
            Dim identifier = "Transfer object"
            Logger.Instance.ErrorFormat("{0} not found.", identifier)
            Throw New SynchronizationException("{0} not found.", identifier)
        End If


        ' The lookup scans a copy of the keys with the comparer. A cached No_Transferability is
        ' thrown again with its stored message, so later callers see the same failure as the
        ' first.
        If mAlreadyCheckedObject.Keys.ToList.Contains(aTransferObject.SourceSyncObjectDTO, New SyncObjectDTOEqualityComparer) Then
            Dim key As SyncObjectDTO = mAlreadyCheckedObject.Keys.ToList.Where(Function(x) SyncObjectDTOEqualityComparer.CheckIfEqual(aTransferObject.SourceSyncObjectDTO, x)).First
            If mAlreadyCheckedObject(key).Status = SynchronisationStatus.No_Transferability Then
                Throw New SynchronizationException(mAlreadyCheckedObject(key).Message)
            End If
            Return mAlreadyCheckedObject(key).Status
        End If

        Dim takeOverObject = aTransferObject.CheckIfMustBeTransfered()

        Try
            ' Transferability is checked even when the object itself needs no transfer, because
            ' its children may still be examined.
            aTransferObject.CheckTransferability()
            If takeOverObject Then
                mAlreadyCheckedObject.Add(aTransferObject.SourceSyncObjectDTO, New CheckResponse(SynchronisationStatus.Transferable, Nothing))
                Return SynchronisationStatus.Transferable
            End If
        Catch ex As SynchronizationException
            mAlreadyCheckedObject.Add(aTransferObject.SourceSyncObjectDTO, New CheckResponse(SynchronisationStatus.No_Transferability,
                                                                                             ex.Message))
            Throw ex
        End Try

        Dim referencedObjects = aTransferObject.GetReferencedData()

        If referencedObjects IsNot Nothing AndAlso referencedObjects.Count > 0 Then
            For Each refObj In referencedObjects
                ' The status is overwritten for each referenced object. After the loop it holds
                ' the last child's status.
                status = CheckObject(refObj)
                If status = SynchronisationStatus.Transferable Then
                    mAlreadyCheckedObject.Add(aTransferObject.SourceSyncObjectDTO, New CheckResponse(SynchronisationStatus.Transferable, Nothing))
                    Return status
                End If
            Next
        End If

        Dim associatedObjects = aTransferObject.GetAssociatedTransferObjects()

        If associatedObjects IsNot Nothing AndAlso associatedObjects.Count > 0 Then

            For Each refObj In associatedObjects
                If refObj IsNot Nothing Then
                    ' Each associated object is examined once per instance. The set is never
                    ' cleared, so a later check call skips associated objects that an earlier call
                    ' already saw.
                    If Not mAlreadyCheckedForSynchronizationObjects.Contains(refObj, New GenericTransferObjectEqualityComparer) Then
                        mAlreadyCheckedForSynchronizationObjects.Add(refObj)
                        status = CheckObject(refObj)
                        If status = SynchronisationStatus.Transferable Then
                            mAlreadyCheckedObject.Add(aTransferObject.SourceSyncObjectDTO, New CheckResponse(SynchronisationStatus.Transferable, Nothing))
                            Return status
                        End If
                    End If
                End If
            Next
        End If
        mAlreadyCheckedObject.Add(aTransferObject.SourceSyncObjectDTO, New CheckResponse(status, Nothing))
        Return status
    End Function

    ''' <summary>
    ''' The user is looked up in the target database by a case-insensitive comparison of lowercased
    ''' names, and only active users match. First throws InvalidOperationException when nothing
    ''' matches. A Nothing user name fails at ToLower. Either failure propagates out of the
    ''' constructor.
    ''' </summary>
    Private Function GetSynchronizationExecutor(aUsername As String,
                                                aSourceConnection As String) As RndvUs

        Logger.Instance.InfoFormat("Getting executor user object with user name {0}.", aUsername)

        Using unitOfWork As IUnitOfWork = mUnitOfWorkFactory.GetUnitOfWork(mTargetConnectionStringName, mTimeZoneId, aSourceConnection, True)
            Dim userName As String = aUsername.ToLower()
            Return unitOfWork.UserRepository.
                Read().
                Where(Function(x) x.USERNAME.ToLower = userName AndAlso x.ACTIVE = NullableBool.True).
                First
        End Using
    End Function
End Class
