' Synchronises a competence record (RndvCm) from a source unit of work into a target one, on top
' of the generic transfer base that handles create, update and history rows. It finds the request
' types linked to the competence through competence-training rows in the source, wraps each in an
' RtTransferObject and returns them as associated transfer objects. Later it creates or updates
' the matching competence-training links in the target and drops target links that are not among
' them. It also adds one competence-document link when the target has none and mirrors language
' entities after create or update. GetAssociatedTransferObjects must run before
' TransferAssociations, because both work from AssociatedRequestTypes, and the link methods read
' NewTargetObjectToTransfer.CM.
Imports System.Collections.Generic
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Glossary.Sync.Interfaces

Namespace TransferObjects
    Public Class CmTransferObject : Inherits GenericTransferObjectWithoutVersioning(Of RndvCm, RndvCmHs)

#Region "Reper"
        ''' <summary>
        ''' Holds one RtTransferObject per distinct request type linked to the source competence;
        ''' GetAssociatedRequestTypes fills it, and TransferAssociations and
        ''' RemoveCmRtAssociationsFromTarget read it.
        ''' </summary>
        Protected Overridable Property AssociatedRequestTypes As New List(Of ITransferObject)

        ''' <summary>
        ''' Keeps the status modifier API so that each RtTransferObject built in
        ''' GetAssociatedRequestTypes receives it.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            Me.StatusModifierApi = aStatusModifierApi
        End Sub

        ''' <summary>
        ''' Builds the sync descriptor from the entity itself, using its short description and the
        ''' Competence object type.
        ''' </summary>
        Public Sub New(aEntity As RndvCm, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Competence}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            Me.StatusModifierApi = aStatusModifierApi
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Set to True once GetAssociatedTransferObjects has run.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean = False

        Protected Overrides ReadOnly Property TargetObjectRepository() As IRepository(Of RndvCm)
            Get
                Return TargetUnitOfWork.CompetenceRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectHistoryRepository() As IRepository(Of RndvCmHs)
            Get
                Return TargetUnitOfWork.CompetenceHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Collects the request types first, then appends them to the base list of associated
        ''' transfer objects and marks associations as gathered.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedRequestTypes()
            AssociatedTransferObjects.AddRange(AssociatedRequestTypes)
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        Protected Overrides Sub TransferAssociations()
            ' Pruning is done only when the competence already exists in the target, since that is
            ' the only case where it can have stored links.
            If ObjectFromTargetDB Is Nothing = False Then RemoveCmRtAssociationsFromTarget()

            ' Every item is an RtTransferObject, because GetAssociatedRequestTypes adds nothing
            ' else to this list.
            For Each lTransferObject As RtTransferObject In AssociatedRequestTypes
                TransferCmRtAssociation(lTransferObject)
            Next

        End Sub

        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            ' Takes the target entity from another transfer object; the argument must be a
            ' CmTransferObject, or DirectCast throws InvalidCastException.
            NewTargetObjectToTransfer = DirectCast(aTransferObject, CmTransferObject).NewTargetObjectToTransfer
        End Sub


        Protected Overrides Sub OperationalLifecycleExists()

        End Sub

        ''' <summary>
        ''' Runs only when CheckIfModified reports a change. It falls back to the row already in the
        ''' target and copies only DESCRIPTION and LAST_MODIFIED. A CompetenceUpdated event is then
        ''' written in a separate transaction.
        ''' </summary>
        Protected Overrides Sub UpdateTargetObject()
            If CheckIfModified() Then

                If NewTargetObjectToTransfer Is Nothing Then NewTargetObjectToTransfer = ObjectFromTargetDB

                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED

                ' The event carries the target competence id under the key "CompetenceId".
                Dim additionalParameters As CustomKeyValuePair(Of String, Object)() = {New CustomKeyValuePair(Of String, Object)("CompetenceId", NewTargetObjectToTransfer.CM)}

                TargetUnitOfWork.InsertEventInNewTransaction(NewTargetObjectToTransfer, EventType.CompetenceUpdated, additionalParameters)
            End If

        End Sub

        ''' <summary>
        ''' Key assignment when the target entity is built from a source entity: the source CM is
        ''' kept.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvCm, aSourceEntity As RndvCm)
            aTargetEntity.CM = aSourceEntity.CM
        End Sub

        ''' <summary>
        ''' Key assignment when the target entity gets an explicitly supplied id.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvCm, aID As Decimal)
            aTargetEntity.CM = aID
        End Sub

        ''' <summary>
        ''' Copies the eleven scalar columns into a new entity; no association collections are
        ''' copied, so links are handled separately by TransferAssociations and TransferCmDc.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvCm
            Return New RndvCm With {.CM = ObjectFromSourceDB.CM,
                .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                .LOG_HS = ObjectFromSourceDB.LOG_HS,
                .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                .ACTIVE = ObjectFromSourceDB.ACTIVE,
                .LC = ObjectFromSourceDB.LC,
                .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                .SS = ObjectFromSourceDB.SS,
                .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED,
                .LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
            }
        End Function

        Protected Overrides Sub TransferRelatedData()
            TransferCmDc()
        End Sub

        ''' <summary>
        ''' Each history row points at the target competence and is tagged with the description text
        ''' of What.CompetenceUpdated.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvCm, aTargetHistoryEntity As RndvCmHs)
            aTargetHistoryEntity.CM = aTargetEntity.CM
            aTargetHistoryEntity.WHAT = What.CompetenceUpdated.GetDescription
        End Sub

        ''' <summary>
        ''' Base handling runs first, then the language entities are copied from the source row onto
        ''' the newly created target row.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvCm)
            MyBase.AfterObjectIsCreated(aDestinationObject)
            TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub

        Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvCm)
            MyBase.AfterObjectIsUpdated(aDestinationObject)
            UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub

        ''' <summary>
        ''' The source link is looked up by the source RT and CM, and the target link by the target
        ''' RT and CM. If the source has no link, nothing happens. Otherwise a missing target link
        ''' is created, and an existing one gets its values refreshed.
        ''' </summary>
        Private Sub TransferCmRtAssociation(aAssociatedRtTranferObject As RtTransferObject)
            Dim lCmRtSource = (From x In SourceUnitOfWork.CompetenceTrainingsRepository.Read()
                               Where x.RT = aAssociatedRtTranferObject.ObjectFromSourceDB.RT AndAlso x.CM = ObjectFromSourceDB.CM).FirstOrDefault

            Dim lCmRtTarget = (From x In TargetUnitOfWork.CompetenceTrainingsRepository.Read()
                               Where x.RT = aAssociatedRtTranferObject.NewTargetObjectToTransfer.RT _
                                     AndAlso x.CM = NewTargetObjectToTransfer.CM).FirstOrDefault

            If lCmRtSource Is Nothing = False Then

                If lCmRtTarget Is Nothing = True Then

                    CreateCompetenceTraining(aAssociatedRtTranferObject, lCmRtSource)
                Else
                    UpdateCompetenceTraining(lCmRtSource, lCmRtTarget)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Builds the set of target links that still belong to a current request type, then removes
        ''' every other link from the target competence's RndvCmRt collection. For example, with
        ''' target links to request types 1, 2 and 3, and associated request types resolving to 1
        ''' and 3, only the link to 2 is removed.
        ''' </summary>
        Private Sub RemoveCmRtAssociationsFromTarget()
            Dim lCmRtInTarget As New List(Of RndvCmRt)

            ' It is necessary to extract request types from a current transaction, because it is possible to remove some association in the current transaction
            For Each lTransferObject As RtTransferObject In AssociatedRequestTypes
                Dim lCmRtTarget = (From x In TargetUnitOfWork.CompetenceTrainingsRepository.Read()
                                   Where x.RT = lTransferObject.NewTargetObjectToTransfer.RT _
                                         AndAlso x.CM = NewTargetObjectToTransfer.CM).FirstOrDefault
                If lCmRtTarget Is Nothing = False Then lCmRtInTarget.Add(lCmRtTarget)
            Next

            ' If there are any association in the DB. Remove it.
            Dim lCmRtInTargetFromDb = ObjectFromTargetDB.RndvCmRt.ToList()
            If Not (lCmRtInTargetFromDb Is Nothing) AndAlso lCmRtInTargetFromDb.Count > 0 Then

                For Each lCmRtInDB In lCmRtInTargetFromDb
                    ' Contains uses the entity's own equality to decide whether a stored link is
                    ' one of those found above.
                    If lCmRtInTarget.Contains(lCmRtInDB) Then Continue For
                    ObjectFromTargetDB.RndvCmRt.Remove(lCmRtInDB)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Starts from a copy of the source link, then points it at the target competence and
        ''' target request type, and sets RT_VERSION to -1 before creating it.
        ''' </summary>
        Private Sub CreateCompetenceTraining(aAssociatedRtTranferObject As RtTransferObject, aCmRtSource As RndvCmRt)

            Dim lCmRtTarget As RndvCmRt = GetShallowCopyRndvCmRt(aCmRtSource)

            lCmRtTarget.CM = NewTargetObjectToTransfer.CM
            lCmRtTarget.RT = aAssociatedRtTranferObject.NewTargetObjectToTransfer.RT
            lCmRtTarget.RT_VERSION = -1
            TargetUnitOfWork.CompetenceTrainingsRepository.Create(lCmRtTarget)
        End Sub

        ''' <summary>
        ''' Only VALID_IN_DAYS and REPLAN are refreshed; TR_SEQ and RT_VERSION of the existing
        ''' target link stay as they are.
        ''' </summary>
        Private Sub UpdateCompetenceTraining(aCmRtSource As RndvCmRt, aCmRtTarget As RndvCmRt)
            aCmRtTarget.VALID_IN_DAYS = aCmRtSource.VALID_IN_DAYS
            aCmRtTarget.REPLAN = aCmRtSource.REPLAN

            TargetUnitOfWork.CompetenceTrainingsRepository.Update(aCmRtTarget)
        End Sub

        Private Function GetShallowCopyRndvCmRt(aRndvCmRt As RndvCmRt) As RndvCmRt

            Dim lTargetRndvCmRt = New RndvCmRt With {.CM = aRndvCmRt.CM,
                                                     .RT = aRndvCmRt.RT,
                                                     .RT_VERSION = aRndvCmRt.RT_VERSION,
                                                     .TR_SEQ = aRndvCmRt.TR_SEQ,
                                                     .REPLAN = aRndvCmRt.REPLAN,
                                                     .VALID_IN_DAYS = aRndvCmRt.VALID_IN_DAYS}

            Return lTargetRndvCmRt

        End Function

        ''' <summary>
        ''' Each source link for this competence is resolved to a request type by RT and RT_VERSION.
        ''' A request type that RequestTypeComparer matches with one already seen is skipped, so two
        ''' links that resolve to comparable request types produce only one RtTransferObject.
        ''' </summary>
        Private Sub GetAssociatedRequestTypes()
            Dim lRts As New List(Of RndvRt)
            Dim lAssociatedRtsRndvCmRt = From x In SourceUnitOfWork.CompetenceTrainingsRepository.Read() Where x.CM = ObjectFromSourceDB.CM
            If lAssociatedRtsRndvCmRt Is Nothing = False AndAlso lAssociatedRtsRndvCmRt.Any Then
                For Each lAssociatedRtRndvCmRt As RndvCmRt In lAssociatedRtsRndvCmRt
                    Dim lAssociatedRt As RndvRt = SyncCommon.GetRequestTypeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedRtRndvCmRt.RT, lAssociatedRtRndvCmRt.RT_VERSION)
                    If lRts.Contains(lAssociatedRt, New RequestTypeComparer) = True Then Continue For
                    Dim lRtTransferObject As New RtTransferObject(lAssociatedRt, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedRequestTypes.Add(lRtTransferObject)
                    lRts.Add(lAssociatedRt)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only the first document link of the source competence is considered. It is copied only
        ''' when the target competence has no document link, and an existing target link is left
        ''' unchanged.
        ''' </summary>
        Private Sub TransferCmDc()
            Dim lCmDcFromSource As RndvCmDc = SourceUnitOfWork.CompetenceDocumentRepository.Read().FirstOrDefault(Function(x) x.CM = ObjectFromSourceDB.CM)

            If lCmDcFromSource Is Nothing = False Then
                Dim lCmDcFromTarget As RndvCmDc = TargetUnitOfWork.CompetenceDocumentRepository.Read().FirstOrDefault(Function(x) x.CM = NewTargetObjectToTransfer.CM)

                If lCmDcFromTarget Is Nothing Then
                    CreateCmDcInTargetDB(lCmDcFromSource)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Finds the source document by DC and version, then looks for a target document with the
        ''' same DC_VALUE that is flagged as transferred. A link is created only when both lookups
        ''' succeed.
        ''' </summary>
        Private Sub CreateCmDcInTargetDB(lCmDcFromSource As RndvCmDc)

            Dim lDcFromSource As RndvDc = SourceUnitOfWork.DocumentsRepository.Read().
                FirstOrDefault(Function(x) x.DC = lCmDcFromSource.DC AndAlso x.VERSION = lCmDcFromSource.DC_VERSION)

            Dim lDcToCopy As RndvDc = New RndvDc()
            If lDcFromSource Is Nothing = False Then
                lDcToCopy = TargetUnitOfWork.DocumentsRepository.Read().
                FirstOrDefault(Function(x) x.DC_VALUE = lDcFromSource.DC_VALUE AndAlso x.TRANSFERRED = NullableBool.Yes)

                If lDcToCopy Is Nothing = False Then

                    ' The new link points at the target document's DC but keeps the source
                    ' DC_VERSION, along with the assignment data and last comment.
                    Dim lNewCmDc As RndvCmDc = New RndvCmDc() With {.CM = NewTargetObjectToTransfer.CM,
                                                          .DC = lDcToCopy.DC,
                                                          .DC_VERSION = lCmDcFromSource.DC_VERSION,
                                                          .ASSIGN_BY = lCmDcFromSource.ASSIGN_BY,
                                                          .ASSIGN_DATE = lCmDcFromSource.ASSIGN_DATE,
                                                          .LAST_COMMENT = lCmDcFromSource.LAST_COMMENT}
                    TargetUnitOfWork.CompetenceDocumentRepository.Create(lNewCmDc)

                End If
            End If
        End Sub
#End Region
    End Class

End Namespace
