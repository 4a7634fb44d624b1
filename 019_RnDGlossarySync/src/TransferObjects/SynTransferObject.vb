' Transfers one synonym (RndvSyn) from a source to a target database, plugging synonym-specific
' steps into the generic non-versioned transfer base. The caller first obtains the associated
' transfer objects, which builds one RegTransferObject per distinct regulation linked to the
' source synonym. Once the synonym and those regulations have target entities,
' TransferAssociations clears the target's synonym-regulation links and recreates them from the
' source rows. The create and update hooks also carry the synonym's language entities across, and
' an update copies only the description and last-modified time. The GetAssociationsInvoked flag
' enforces the order between fetching and writing associations.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
    Partial Public Class SynTransferObject : Inherits GenericTransferObjectWithoutVersioning(Of RndvSyn, RndvSynHs)

#Region "ctor"

        ''' <summary>
        ''' Each constructor creates both lists empty, so GetAssociatedRegulations can add to
        ''' AssociatedRegulations and TransferAssociations can iterate it even when the synonym has
        ''' no regulations.
        ''' </summary>
        Public Sub New(
                       ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(
                       aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)

            ReferencedData = New List(Of ITransferObject)
            AssociatedRegulations = New List(Of ITransferObject)
        End Sub

        ''' <summary>
        ''' For a synonym already loaded as an entity, a minimal DTO is built from its SHORT_DESC
        ''' and ObjectType.Synonym before the base constructor runs.
        ''' </summary>
        Public Sub New(ByVal aEntity As RndvSyn, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(
                       New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Synonym}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)

            ReferencedData = New List(Of ITransferObject)
            AssociatedRegulations = New List(Of ITransferObject)
        End Sub

        ''' <summary>
        ''' The parameterless constructor still creates both lists, so no member finds them Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ReferencedData = New List(Of ITransferObject)
            AssociatedRegulations = New List(Of ITransferObject)
        End Sub

#End Region

#Region "Properties"
        Protected Overridable Property ReferencedData As List(Of ITransferObject)

        ''' <summary>
        ''' Only GetAssociatedRegulations fills this list, and it adds RegTransferObject instances
        ''' only, which lets TransferAssociations iterate it as RegTransferObject.
        ''' </summary>
        Protected Overridable Property AssociatedRegulations As List(Of ITransferObject)

        ''' <summary>
        ''' GetAssociatedTransferObjects sets this flag, and TransferAssociations throws while it is
        ''' still False.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean
#End Region

#Region "Implemented repositories"

        ''' <summary>
        ''' Created and updated synonyms are written through the target unit of work's synonym
        ''' repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As Model.Repo.Interfaces.IRepository(Of RndvSyn)
            Get
                Return TargetUnitOfWork.SynonymRepository
            End Get
        End Property

        ''' <summary>
        ''' History rows for the synonym go to the target's synonym history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As Model.Repo.Interfaces.IRepository(Of RndvSynHs)
            Get
                Return TargetUnitOfWork.SynonymHistoryRepository
            End Get
        End Property

#End Region

#Region "Public properties"

        ''' <summary>
        ''' Regulations are appended to the base's AssociatedTransferObjects list, so the caller can
        ''' transfer them as separate objects before TransferAssociations links them.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedRegulations()

            AssociatedTransferObjects.AddRange(AssociatedRegulations)

            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        Protected Overrides Sub TransferAssociations()
            ' Without GetAssociatedTransferObjects having run, AssociatedRegulations would be
            ' empty, and every target link would be removed with none recreated.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' Existing links are cleared first so that links dropped in the source do not survive;
            ' for example, a target linked to regulations 1 and 2 and a source linked to 2 and 3
            ' end with links to 2 and 3.
            RemoveSynRegAssociationsFromTarget()

            ' The cast holds because AssociatedRegulations receives only RegTransferObject
            ' instances.
            For Each aReg As RegTransferObject In AssociatedRegulations
                TransferSynRegAssociation(aReg)
            Next
        End Sub

        ''' <summary>
        ''' Takes over the target entity of an equal SynTransferObject, so both objects write to the
        ''' same target synonym; an argument of any other type makes CType throw
        ''' InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = CType(aTransferObject, SynTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub OperationalLifecycleExists()
            'Nothing to do because syn has no related lifecycle objects
        End Sub

        ''' <summary>
        ''' Runs the base hook first, then copies the source synonym's language entities onto the
        ''' newly created target synonym.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvSyn)
            MyBase.AfterObjectIsCreated(aDestinationObject)

            TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub

        ''' <summary>
        ''' The update path calls UpdateLanguageEntities, which refreshes existing language entities
        ''' instead of creating new ones.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvSyn)
            MyBase.AfterObjectIsUpdated(aDestinationObject)

            UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub

        ''' <summary>
        ''' Nothing changes unless the base's CheckIfModified reports a difference. An entity taken
        ''' over through SetNewTargetObjectToTransfer is preferred; otherwise the loaded target
        ''' synonym is edited in place. Only DESCRIPTION and LAST_MODIFIED are copied, so other
        ''' columns such as SHORT_DESC or ACTIVE keep their target values on this path.
        ''' </summary>
        Protected Overrides Sub UpdateTargetObject()
            If CheckIfModified() Then
                If NewTargetObjectToTransfer Is Nothing Then
                    NewTargetObjectToTransfer = ObjectFromTargetDB
                End If
                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
            End If
        End Sub

        ''' <summary>
        ''' Copies the source key, so the target synonym keeps the source's SY.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvSyn, aSourceEntity As RndvSyn)
            aTargetEntity.SY = aSourceEntity.SY
        End Sub

        ''' <summary>
        ''' This overload sets SY to an id supplied by the caller instead of the source's.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvSyn, aID As Decimal)
            aTargetEntity.SY = aID
        End Sub

        ''' <summary>
        ''' Copies only scalar columns into a new RndvSyn and leaves the RndvRegSyn collection
        ''' unset, so regulation links reach the target only through TransferAssociations.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvSyn
            Return New RndvSyn() With
                {
                    .SY = ObjectFromSourceDB.SY,
                    .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                    .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                    .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                    .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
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
            'there is currently no need to transfer related data because we have no subobjects which get transfered
        End Sub

        ''' <summary>
        ''' The history row takes its key from the target synonym, and in this method WHAT always
        ''' receives the description of What.Update.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvSyn, aTargetHistoryEntity As RndvSynHs)
            aTargetHistoryEntity.SY = aTargetEntity.SY
            aTargetHistoryEntity.WHAT = What.Update.GetDescription
        End Sub

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Both this synonym and the regulation must already have a NewTargetObjectToTransfer,
        ''' because the new link is built from their target SY and REG.
        ''' </summary>
        Private Sub TransferSynRegAssociation(aAssociatedRegTransferObject As RegTransferObject)
            ' Finds the link among the source synonym's rows by REG and SY; a regulation with no
            ' matching source row gets no target link.
            Dim aExistentSynRegAssociation As RndvRegSyn = ObjectFromSourceDB.RndvRegSyn.Where(Function(x) x.REG = aAssociatedRegTransferObject.ObjectFromSourceDB.REG AndAlso x.SY = ObjectFromSourceDB.SY).FirstOrDefault()
            If aExistentSynRegAssociation IsNot Nothing Then
                ' If the association exists in the source, create it in the target
                Dim aNewSynRegAssociation As RndvRegSyn = New RndvRegSyn() With {
                    .SY = NewTargetObjectToTransfer.SY,
                    .REG = aAssociatedRegTransferObject.NewTargetObjectToTransfer.REG
                    }
                ' The link is written through the target's SynonymRegulations repository rather
                ' than added to the synonym's collection.
                Me.TargetUnitOfWork.SynonymRegulations.Create(aNewSynRegAssociation)
            End If
        End Sub

        ''' <summary>
        ''' Removes duplicates with RegulationComparer within this call: for source rows A, B and C,
        ''' where C's regulation compares equal to A's, only A and B yield RegTransferObjects.
        ''' </summary>
        Private Sub GetAssociatedRegulations()
            Dim aUniqueRegulationsList As New List(Of RndvReg)
            For Each aSynReg As RndvRegSyn In ObjectFromSourceDB.RndvRegSyn

                ' The regulation is loaded from the source unit of work once per association row,
                ' before the duplicate check.
                Dim aAssociatedRegFromSourceDB As RndvReg = SyncCommon.GetRegulationByAssocId(SourceUnitOfWork, aSynReg.REG)

                '  Check if regulation is already in list, if it's not, add it
                If Not aUniqueRegulationsList.Contains(aAssociatedRegFromSourceDB, New RegulationComparer()) Then
                    ' Create Reg transfer object
                    Dim aAssociatedRegTransferObject As RegTransferObject
                    ' Each new transfer object shares this object's source and target units of
                    ' work, SyncCommon and language entity transferer.
                    aAssociatedRegTransferObject = New RegTransferObject(aAssociatedRegFromSourceDB, SourceUnitOfWork,
                                                                             TargetUnitOfWork, SyncCommon,
                                                                             LanguageEntityTransferer)
                    AssociatedRegulations.Add(aAssociatedRegTransferObject)

                    ' Add Reg to unique list of regs
                    aUniqueRegulationsList.Add(aAssociatedRegFromSourceDB)
                End If

            Next
        End Sub

        Private Sub RemoveSynRegAssociationsFromTarget()
            ' A synonym not yet in the target has no links to clear.
            If ObjectFromTargetDB Is Nothing Then
                Exit Sub
            End If

            ' ToList takes a snapshot of the matches before any removal, because removing from
            ' RndvRegSyn while it is being enumerated would break the enumeration.
            Dim aSynRegAssociations As List(Of RndvRegSyn) = ObjectFromTargetDB.RndvRegSyn.Where(Function(x) x.SY = ObjectFromTargetDB.SY).ToList()

            If aSynRegAssociations IsNot Nothing AndAlso aSynRegAssociations.Count() > 0 Then
                For Each aSynRegAssociation As RndvRegSyn In aSynRegAssociations
                    ObjectFromTargetDB.RndvRegSyn.Remove(aSynRegAssociation)
                Next
            End If
        End Sub

#End Region

    End Class
End Namespace
