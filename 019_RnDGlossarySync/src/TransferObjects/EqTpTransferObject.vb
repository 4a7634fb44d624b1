' Synchronizes equipment type rows (RndvEqTp) from the source to the target through the generic
' no-history transfer flow. It supplies the target repository, a shallow copy of the source row
' and key assignment. It also adds a timestamp-based change check that decides when DESCRIPTION
' and LAST_MODIFIED are copied onto an existing target row. After a row is created or updated, its
' language entities are transferred or updated. Private helpers gather the equipment linked
' through RndvEqEqTp and copy or remove those links in the target. GetAssociatedTransferObjects
' must run before TransferAssociations.
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Namespace TransferObjects

    Public Class EqTpTransferObject
        Inherits GenericTransferObjectWithoutHistory(Of RndvEqTp)


        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO,
                       ByVal aSourceUoW As RnD.Model.Repo.Interfaces.IUnitOfWork,
                       ByVal aTargetUoW As RnD.Model.Repo.Interfaces.IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon,
                       ByVal aStatusModifierApi As IStatusModifierApi,
                       ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            Me.StatusModifierApi = aStatusModifierApi
        End Sub

        Public Sub New(ByVal aEntity As RndvEqTp,
                       ByVal aSourceUoW As RnD.Model.Repo.Interfaces.IUnitOfWork,
                       ByVal aTargetUoW As RnD.Model.Repo.Interfaces.IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon,
                       ByVal aStatusModifierApi As IStatusModifierApi,
                       ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' Builds the sync DTO from the entity itself, identified by SHORT_DESC with type
            ' EquipmentType, so a caller holding an entity needs no DTO.
            MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.EquipmentType}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            Me.StatusModifierApi = aStatusModifierApi
        End Sub


        Public Sub New()
        End Sub
        ''' <summary>
        ''' Set by GetAssociatedTransferObjects and checked by TransferAssociations, which enforces
        ''' their call order.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Filled by GetAssociatedEquipments with one EqTransferObject per distinct linked
        ''' equipment.
        ''' </summary>
        Protected Overridable Property AssociatedEquipments As New List(Of ITransferObject)

        Protected Overrides ReadOnly Property TargetObjectRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvEqTp)
            Get
                Return TargetUnitOfWork.EquipmentTypeRepository
            End Get
        End Property

        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociationsInvoked = True
            Return Me.AssociatedTransferObjects
        End Function

        Protected Overrides Sub TransferAssociations()
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error($"Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If
        End Sub

        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            ' The argument must be an EqTpTransferObject, because CType throws
            ' InvalidCastException for other types. Both instances then share the same pending
            ' target entity.
            NewTargetObjectToTransfer = CType(aTransferObject, EqTpTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub OperationalLifecycleExists()
        End Sub

        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvEqTp, ByVal aSourceEntity As RndvEqTp)
            ' Only EQ_TP is copied. Transfer uses this overload to give a new copy the key of an
            ' object already pending in the target unit of work.
            aTargetEntity.EQ_TP = aSourceEntity.EQ_TP
        End Sub

        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvEqTp, ByVal aID As Decimal)
            ' Overload used when a row is created: aID is the next value from the target sequence
            ' and becomes the new row's EQ_TP.
            aTargetEntity.EQ_TP = aID
        End Sub

        Protected Overrides Function GetSourceObjectShallowCopy() As RndvEqTp
            ' Copies only the scalar columns. Navigation collections such as RndvEqEqTp are not
            ' copied, and EQ_TP is later replaced by a target key when the row is created.
            Return New RndvEqTp() With {
                .EQ_TP = Me.ObjectFromSourceDB.EQ_TP,
                .SHORT_DESC = Me.ObjectFromSourceDB.SHORT_DESC,
                .DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION,
                .LAST_MODIFIED = Me.ObjectFromSourceDB.LAST_MODIFIED,
                .TRANSFERRED = Me.ObjectFromSourceDB.TRANSFERRED}
        End Function

        Protected Overrides Sub TransferRelatedData()
        End Sub

        Protected Overrides Function CheckIfModified() As Boolean
            ' If either timestamp is missing, the target is treated as unchanged.
            If Me.ObjectFromSourceDB.LAST_MODIFIED.HasValue AndAlso Me.ObjectFromTargetDB.LAST_MODIFIED.HasValue Then
                Dim lDifferentialLastModified = DateTimeOffset.Compare(Me.ObjectFromSourceDB.LAST_MODIFIED.Value, Me.ObjectFromTargetDB.LAST_MODIFIED.Value)
                ' True only when the names match, the target is marked transferred and the
                ' timestamps differ in either direction. For example, a source one hour newer
                ' gives Compare 1, so the row is updated, while equal timestamps give 0 and False.
                Return Me.ObjectFromSourceDB.SHORT_DESC = Me.ObjectFromTargetDB.SHORT_DESC AndAlso
                        Me.ObjectFromTargetDB.TRANSFERRED = NullableBool.TRUE AndAlso
                        lDifferentialLastModified <> 0
            End If
            Return False
        End Function
        Protected Overrides Sub UpdateTargetObject()

            ' Runs from the update path of Transfer. When CheckIfModified is False, the row is
            ' saved with only TRANSFERRED set.
            If CheckIfModified() Then
                ' When called from Transfer this is already ObjectFromTargetDB; the fallback
                ' covers other callers.
                If NewTargetObjectToTransfer Is Nothing Then NewTargetObjectToTransfer = ObjectFromTargetDB
                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
            End If

        End Sub

        Protected Overrides Sub AfterObjectIsCreated(ByVal aDestinationObject As RndvEqTp)
            MyBase.AfterObjectIsCreated(aDestinationObject)
            ' The base work runs first, and then the source row's language entities are
            ' transferred to the new target row.
            TransferLanguageEntities(Me.ObjectFromSourceDB, aDestinationObject)
        End Sub

        Protected Overrides Sub AfterObjectIsUpdated(ByVal aDestinationObject As RndvEqTp)
            MyBase.AfterObjectIsUpdated(aDestinationObject)
            ' Same order as creation, but the existing language entities of the target row are
            ' updated from the source.
            UpdateLanguageEntities(Me.ObjectFromSourceDB, aDestinationObject)
        End Sub



        Private Sub GetAssociatedEquipments()
            ' Each link is resolved to its equipment, but the set keeps only one entry per
            ' equipment, as judged by EquipmentDefinitionComparer.
            Dim lSetOfAssociatedRndvEq As HashSet(Of RndvEq) = GetSetOfAssociatedRndvEq()

            For Each lAssociatedRndvEq As RndvEq In lSetOfAssociatedRndvEq
                AssociatedEquipments.Add(New EqTransferObject(lAssociatedRndvEq, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer))
            Next
        End Sub
        Private Function GetSetOfAssociatedRndvEq() As HashSet(Of RndvEq)
            Dim lSetOfAssociatedRndvEq As New HashSet(Of RndvEq)(New EquipmentDefinitionComparer)

            For Each lAssociatedBomcEqEqTp In ObjectFromSourceDB.RndvEqEqTp
                ' Resolves the link to its equipment by EQ and VERSION in the source unit of work.
                Dim lAssociatedEqArr = SyncCommon.GetEquipmentByAssocIdAndVersion(SourceUnitOfWork, lAssociatedBomcEqEqTp.EQ, lAssociatedBomcEqEqTp.VERSION)
                lSetOfAssociatedRndvEq.Add(lAssociatedEqArr)
            Next
            Return lSetOfAssociatedRndvEq
        End Function
        Private Sub TransferEqEqTpAssociation(ByVal aAssociatedEqTransferObject As EqTransferObject)
            ' The filter matches on EQ, VERSION and EQ_TP. Only the version of the equipment
            ' being transferred is processed.
            Dim lLsAssociatedRndvEqEqTp = ObjectFromSourceDB.RndvEqEqTp.Where(Function(x) x.EQ = aAssociatedEqTransferObject.ObjectFromSourceDB.EQ AndAlso
                                                                              x.VERSION = aAssociatedEqTransferObject.ObjectFromSourceDB.VERSION AndAlso
                                                                              x.EQ_TP = ObjectFromSourceDB.EQ_TP).ToList
            If Not lLsAssociatedRndvEqEqTp Is Nothing AndAlso lLsAssociatedRndvEqEqTp.Count > 0 Then
                For Each lAssociatedRndvEqEqTp In lLsAssociatedRndvEqEqTp
                    ' Looks up links already held locally by the target unit of work, using the
                    ' target-side EQ, VERSION and EQ_TP, so a link added earlier in the same run
                    ' is not created twice.
                    Dim lTargetRndvEqEqTpLocal = TargetUnitOfWork.EquipmentEquipmentTypes.ReadLocal.FirstOrDefault(Function(x) x.EQ = aAssociatedEqTransferObject.NewTargetObjectToTransfer.EQ AndAlso
                                                                                                                x.VERSION = aAssociatedEqTransferObject.NewTargetObjectToTransfer.VERSION AndAlso
                                                                                                                x.EQ_TP = NewTargetObjectToTransfer.EQ_TP
                                                                                                                )
                    If lTargetRndvEqEqTpLocal Is Nothing Then
                        ' The keys come from the target-side objects, so the link uses the target
                        ' EQ_TP and equipment identity. SEQ is copied from the source link.
                        Dim lNewEqEqTpAssociation As New RndvEqEqTp With {
                            .EQ = aAssociatedEqTransferObject.NewTargetObjectToTransfer.EQ,
                            .VERSION = aAssociatedEqTransferObject.NewTargetObjectToTransfer.VERSION,
                            .EQ_TP = NewTargetObjectToTransfer.EQ_TP,
                            .SEQ = lAssociatedRndvEqEqTp.SEQ
                        }
                        TargetUnitOfWork.EquipmentEquipmentTypes.Create(lNewEqEqTpAssociation)
                    End If
                Next
            End If
        End Sub

        Private Sub RemoveEqEqTpAssociationsFromTarget()
            If Not Me.ObjectFromTargetDB Is Nothing Then
                ' ToList takes a snapshot, so removing from RndvEqEqTp inside the loop does not
                ' change the sequence being enumerated.
                Dim lListOfRemovedRndvEqEqTp = Me.ObjectFromTargetDB.RndvEqEqTp.Where(Function(x) x.EQ_TP = Me.ObjectFromTargetDB.EQ_TP).ToList
                If Not lListOfRemovedRndvEqEqTp Is Nothing AndAlso lListOfRemovedRndvEqEqTp.Count > 0 Then
                    For Each lRndvEqEqTp In lListOfRemovedRndvEqEqTp
                        Me.ObjectFromTargetDB.RndvEqEqTp.Remove(lRndvEqEqTp)
                    Next
                End If
            End If
        End Sub

    End Class

End Namespace
