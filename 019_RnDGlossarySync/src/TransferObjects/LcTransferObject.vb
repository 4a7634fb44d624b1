' Transfers a lifecycle (RndvLc) from the source database to the target database, including its
' transitions, the transitions' action-function and FA rows, the user and user-profile rows behind
' those FA rows, its lifecycle-status rows and its lifecycle-type links. The calls have to come in
' a fixed order. GetAssociatedTransferObjects gathers the distinct statuses and lifecycle types
' referenced by the source lifecycle and wraps each in a transfer object. It then marks the
' associations as fetched, and without that mark TransferAssociations throws. TransferAssociations
' rebuilds each association row using the new target lifecycle's LC and VERSION and the target ids
' found on the wrapped status and type objects. Users and profiles are carried across by username
' and description.
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
    ''' <summary>
    ''' The generic base class drives the transfer through the overrides below. Source data is read
    ''' through SourceUnitOfWork and every new row is created through TargetUnitOfWork.
    ''' </summary>
    Public Class LcTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvLc, RndvLcHs)

        ' Overridden property
        Protected Overrides Property GetAssociationsInvoked As Boolean
        ' New properties 
        Protected Overridable Property AssociatedStatuses As List(Of SsTransferObject)
        ''' <summary>
        ''' Declared as ITransferObject but filled only with LcTypeTransferObject instances, which
        ''' TransferAssociations relies on when it casts each element.
        ''' </summary>
        Protected Overridable Property AssociatedLifeCycleTypes As List(Of ITransferObject)

#Region " CONSTRUCTORS "

        ''' <summary>
        ''' Builds the transfer object from a sync descriptor. The three auto-properties have no
        ''' initializers, so each constructor has to set them itself.
        ''' </summary>
        Public Sub New(ByVal aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            ' initializing additional fields
            Me.GetAssociationsInvoked = False
            ' The lists must be created here; without that, the first Add in GetAssociatedStatuses
            ' or GetAssociatedLifeCycleTypes would throw a NullReferenceException.
            Me.AssociatedStatuses = New List(Of SsTransferObject)()
            Me.AssociatedLifeCycleTypes = New List(Of ITransferObject)()
        End Sub

        ''' <summary>
        ''' Builds the descriptor from a loaded entity: its NAME becomes ShortDescription and its
        ''' VERSION the version, with type ObjectType.LifeCycle.
        ''' </summary>
        Public Sub New(ByVal aEntity As RndvLc, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New BusinessLayer.Interfaces.Model.SyncObjectDTO() With {.ShortDescription = aEntity.NAME, .Type = ObjectType.LifeCycle, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            ' initializing additional fields
            Me.GetAssociationsInvoked = False
            Me.AssociatedStatuses = New List(Of SsTransferObject)()
            Me.AssociatedLifeCycleTypes = New List(Of ITransferObject)()
        End Sub

        ''' <summary>
        ''' The parameterless path initializes the same state as the other constructors, so the
        ''' association lists are never Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' initializing additional fields
            Me.GetAssociationsInvoked = False
            Me.AssociatedStatuses = New List(Of SsTransferObject)()
            Me.AssociatedLifeCycleTypes = New List(Of ITransferObject)()
        End Sub

#End Region

#Region " PROTECTED METHODS "

        ''' <summary>
        ''' Copies only the scalar lifecycle columns. Navigation collections such as RndvLcTr,
        ''' RndvLcSs and RndvLcLcType are left unset, so the copy has no associations;
        ''' TransferAssociations recreates those rows separately.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvLc
            Return New RndvLc _
                With {.LC = Me.ObjectFromSourceDB.LC, _
                      .VERSION = Me.ObjectFromSourceDB.VERSION, _
                      .EFFECTIVE_FROM = Me.ObjectFromSourceDB.EFFECTIVE_FROM, _
                      .EFFECTIVE_TILL = Me.ObjectFromSourceDB.EFFECTIVE_TILL, _
                      .NAME = Me.ObjectFromSourceDB.NAME, _
                      .DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION, _
                      .INTENDED_USE = Me.ObjectFromSourceDB.INTENDED_USE, _
                      .IS_TEMPLATE = Me.ObjectFromSourceDB.IS_TEMPLATE, _
                      .INHERIT_AU = Me.ObjectFromSourceDB.INHERIT_AU, _
                      .SS_AFTER_REANALYSIS = Me.ObjectFromSourceDB.SS_AFTER_REANALYSIS, _
                      .LAST_COMMENT = Me.ObjectFromSourceDB.LAST_COMMENT, _
                      .LC_CLASS = Me.ObjectFromSourceDB.LC_CLASS, _
                      .LOG_HS = Me.ObjectFromSourceDB.LOG_HS, _
                      .ALLOW_MODIFY = Me.ObjectFromSourceDB.ALLOW_MODIFY, _
                      .ACTIVE = Me.ObjectFromSourceDB.ACTIVE, _
                      .LC_LC = Me.ObjectFromSourceDB.LC_LC, _
                      .LC_LC_VERSION = Me.ObjectFromSourceDB.LC_LC_VERSION, _
                      .SS = Me.ObjectFromSourceDB.SS, _
                      .LC_DESC = Me.ObjectFromSourceDB.LC_DESC, _
                      .LC_LC_DESC = Me.ObjectFromSourceDB.LC_LC_DESC, _
                      .TRANSFERRED = Me.ObjectFromSourceDB.TRANSFERRED}
        End Function

        ''' <summary>
        ''' Lifecycle history rows go into the target database.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvLcHs)
            Get
                Return Me.TargetUnitOfWork.LifeCycleHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' The repository that receives the new target lifecycle row.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvLc)
            Get
                Return Me.TargetUnitOfWork.LifeCycleRepository
            End Get
        End Property

        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvLc, ByVal aID As Decimal)
            ' set custom ID of the LIFECYCLE object to the freshly created ID of the object inside the TARGET database
            aTargetEntity.LC = aID
        End Sub

        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvLc, ByVal aSourceEntity As RndvLc)
            ' set custom ID of the LIFECYCLE object to the same custom ID of the object inside the target database
            aTargetEntity.LC = aSourceEntity.LC
        End Sub

        ''' <summary>
        ''' The history row gets the same LC and VERSION as the target lifecycle it describes.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvLc, ByVal aTargetHistoryEntity As RndvLcHs)
            aTargetHistoryEntity.LC = aTargetEntity.LC
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            ' WHAT holds the description text of the What.LifeCycleCreated enum value.
            aTargetHistoryEntity.WHAT = What.LifeCycleCreated.GetDescription()
        End Sub

        ''' <summary>
        ''' Fills both association lists and appends them to AssociatedTransferObjects, with
        ''' statuses ahead of lifecycle types. No list is cleared first, so calling this twice on
        ''' one instance duplicates every entry.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            ' add to the generic List all TOs that were collected 
            Me.GetAssociatedStatuses()
            Me.GetAssociatedLifeCycleTypes()
            Me.AssociatedTransferObjects.AddRange(Me.AssociatedStatuses)
            Me.AssociatedTransferObjects.AddRange(Me.AssociatedLifeCycleTypes)
            ' Marked only after both lists are complete; TransferAssociations checks this flag.
            Me.GetAssociationsInvoked = True
            Return Me.AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Creates the association rows for the new target lifecycle in three steps. Transitions
        ''' come first, each followed by its AF and FA rows, then lifecycle-status rows per status,
        ''' then lifecycle-type links per type.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            ' checking if we fetched associations before transferring them
            If Not Me.GetAssociationsInvoked Then
                ' The error is logged before it is thrown, so it is recorded even when the caller
                ' handles the exception.
                Common.Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If
            ' do the transfer of associations
            Me.TransferLifeCycleTransitionsAssociations()
            For Each lAssociatedSsTransferObject As SsTransferObject In Me.AssociatedStatuses
                Me.TransferLcSsAssociation(lAssociatedSsTransferObject)
            Next
            ' The loop variable's declared type forces a cast of each ITransferObject element to
            ' LcTypeTransferObject.
            For Each lAssociatedLcTypeTransferObject As LcTypeTransferObject In Me.AssociatedLifeCycleTypes
                Me.TransferLcLcTypeAssociation(lAssociatedLcTypeTransferObject)
            Next
        End Sub

        ''' <summary>
        ''' Empty override: a lifecycle transfer copies no related data.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()

        End Sub

        Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvLc)
            ' do nothing
        End Sub

        ''' <summary>
        ''' CType throws an InvalidCastException unless the argument is an LcTransferObject; only
        ''' its target entity reference is copied onto this instance.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
            Me.NewTargetObjectToTransfer = CType(aTransferObject, LcTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' Empty override: no operational-lifecycle check is made for a lifecycle itself.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()

        End Sub

        ''' <summary>
        ''' Empty override: the source lifecycle passed ByRef is left unchanged.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvLc)

        End Sub

#End Region

#Region " PRIVATE METHODS "

        ''' <summary>
        ''' Creates one SsTransferObject per distinct status, each sharing this object's units of
        ''' work, sync helper and language transferer.
        ''' </summary>
        Private Sub GetAssociatedStatuses()
            Dim lSetOfAssociatedStatuses As HashSet(Of RndvSs) = Me.GetSetOfAssociatedRndvSs()
            For Each lAssociatedStatus As RndvSs In lSetOfAssociatedStatuses
                Dim lTransferObject As New SsTransferObject(lAssociatedStatus, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.LanguageEntityTransferer)
                Me.AssociatedStatuses.Add(lTransferObject)
            Next
        End Sub

        ''' <summary>
        ''' Collects the statuses at both ends of every transition plus every status attached to the
        ''' lifecycle directly. StatusComparer removes duplicates: transitions A→B and B→A plus a
        ''' status row for C yield three entries, A, B and C.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvSs() As HashSet(Of RndvSs)
            Dim lSetOfAssociatedSs As New HashSet(Of RndvSs)(New StatusComparer())
            ' get set of associated RndvSs objects
            For Each lLcTr As RndvLcTr In Me.ObjectFromSourceDB.RndvLcTr
                ' Transition ends store association ids, so each is resolved to a full RndvSs
                ' through the source unit of work.
                Dim lSsFrom As RndvSs = Me.SyncCommon.GetStatusByAssocId(Me.SourceUnitOfWork, lLcTr.SS_FROM)
                Dim lSsTo As RndvSs = Me.SyncCommon.GetStatusByAssocId(Me.SourceUnitOfWork, lLcTr.SS_TO)
                lSetOfAssociatedSs.Add(lSsFrom)
                lSetOfAssociatedSs.Add(lSsTo)
            Next
            ' This second loop picks up statuses that no transition reaches.
            For Each lLcSs As RndvLcSs In Me.ObjectFromSourceDB.RndvLcSs
                Dim lSs As RndvSs = Me.SyncCommon.GetStatusByAssocId(Me.SourceUnitOfWork, lLcSs.SS)
                lSetOfAssociatedSs.Add(lSs)
            Next
            Return lSetOfAssociatedSs
        End Function

        ''' <summary>
        ''' Creates one LcTypeTransferObject per distinct lifecycle type.
        ''' </summary>
        Private Sub GetAssociatedLifeCycleTypes()
            Dim lSetOfAssociatedLcTypes As HashSet(Of RndvLcType) = Me.GetSetOfAssociatedRndvLcType()
            For Each lAssociatedLcType As RndvLcType In lSetOfAssociatedLcTypes
                Dim lTransferObject As New LcTypeTransferObject(lAssociatedLcType, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.LanguageEntityTransferer)
                Me.AssociatedLifeCycleTypes.Add(lTransferObject)
            Next
        End Sub

        ''' <summary>
        ''' LifeCycleTypeComparer merges link rows that point to the same lifecycle type.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvLcType() As HashSet(Of RndvLcType)
            Dim lSetOfAssociatedLcTypes As New HashSet(Of RndvLcType)(New LifeCycleTypeComparer())
            ' get set of associated RndvLcType objects
            For Each lLcLcType As RndvLcLcType In Me.ObjectFromSourceDB.RndvLcLcType
                ' Each LCTYPE id on a link row is resolved to its RndvLcType entity in the source
                ' database.
                Dim lLcType As RndvLcType = Me.SyncCommon.GetLifeCycleTypeByAssocId(Me.SourceUnitOfWork, lLcLcType.LCTYPE)
                lSetOfAssociatedLcTypes.Add(lLcType)
            Next
            Return lSetOfAssociatedLcTypes
        End Function

        ''' <summary>
        ''' Recreates each source transition in the target. Both end statuses must be among
        ''' AssociatedStatuses and already carry their NewTargetObjectToTransfer, because the SS ids
        ''' on that entity replace the source status ids.
        ''' </summary>
        Private Sub TransferLifeCycleTransitionsAssociations()
            ' An empty list skips the whole step, leaving the target lifecycle with no
            ' transitions.
            Dim lAssociatedRndvLcTrList As List(Of RndvLcTr) = Me.ObjectFromSourceDB.RndvLcTr.ToList()
            If lAssociatedRndvLcTrList IsNot Nothing AndAlso lAssociatedRndvLcTrList.Count > 0 Then
                For Each lLcTr As RndvLcTr In lAssociatedRndvLcTrList
                    ' check if association for SS exist in newly transferred STATUSES and if it exists, then use it, otherwise abort operation and throw exception
                    Dim lSsTrFrom As SsTransferObject = Me.AssociatedStatuses.FirstOrDefault(Function(x As SsTransferObject) (x.ObjectFromSourceDB.SS = lLcTr.SS_FROM))
                    ' A missing end status stops the whole association transfer, so no transition
                    ' is left pointing at an unmapped status.
                    If lSsTrFrom Is Nothing Then
                        Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Status.ToString(), lLcTr.SS_FROM.ToString())
                    End If
                    ' check if association for SS exist in newly transferred STATUSES and if it exists, then use it, otherwise abort operation and throw exception
                    Dim lSsTrTo As SsTransferObject = Me.AssociatedStatuses.FirstOrDefault(Function(x As SsTransferObject) (x.ObjectFromSourceDB.SS = lLcTr.SS_TO))
                    If lSsTrTo Is Nothing Then
                        Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Status.ToString(), lLcTr.SS_TO.ToString())
                    End If
                    ' The transition row is created first; its AF and FA rows reuse the same
                    ' target key (LC, VERSION, SS_FROM, SS_TO, TR_NO).
                    Me.TransferLcTrAssociation(lLcTr, lSsTrFrom.NewTargetObjectToTransfer.SS, lSsTrTo.NewTargetObjectToTransfer.SS)
                    Me.TransferLcTrAfAssociations(lLcTr, lSsTrFrom.NewTargetObjectToTransfer.SS, lSsTrTo.NewTargetObjectToTransfer.SS)
                    Me.TransferLcTrFaAssociations(lLcTr, lSsTrFrom.NewTargetObjectToTransfer.SS, lSsTrTo.NewTargetObjectToTransfer.SS)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The target transition keeps TR_NO and every behaviour column (condition, sign-off,
        ''' delay, cascade and the rest) from the source. Only the lifecycle key and the two status
        ''' ids are remapped.
        ''' </summary>
        Private Sub TransferLcTrAssociation(ByVal aLcTrFromSource As RndvLcTr, ByVal aSsFromInTarget As Decimal, ByVal aSsToInTarget As Decimal)
            Dim lNewEntity As New RndvLcTr() With {.LC = NewTargetObjectToTransfer.LC, _
                                                   .VERSION = NewTargetObjectToTransfer.VERSION, _
                                                   .SS_FROM = aSsFromInTarget, _
                                                   .SS_TO = aSsToInTarget, _
                                                   .TR_NO = aLcTrFromSource.TR_NO, _
                                                   .CONDITION = aLcTrFromSource.CONDITION, _
                                                   .INIT_AF = aLcTrFromSource.INIT_AF, _
                                                   .SIGNOFF_REQUIRED = aLcTrFromSource.SIGNOFF_REQUIRED, _
                                                   .SIGN_REQUIRED = aLcTrFromSource.SIGN_REQUIRED, _
                                                   .NOTIF_REQUIRED = aLcTrFromSource.NOTIF_REQUIRED, _
                                                   .COMMENT_REQUIRED = aLcTrFromSource.COMMENT_REQUIRED, _
                                                   .DELAY = aLcTrFromSource.DELAY, _
                                                   .DELAY_UNIT = aLcTrFromSource.DELAY_UNIT, _
                                                   .OVERDUE_AF = aLcTrFromSource.OVERDUE_AF, _
                                                   .CASCADE = aLcTrFromSource.CASCADE, _
                                                   .TR_ONLYMANUAL = aLcTrFromSource.TR_ONLYMANUAL, _
                                                   .LC_DESC = aLcTrFromSource.LC_DESC, _
                                                   .STOP_FURTHER_EVAL = aLcTrFromSource.STOP_FURTHER_EVAL}
            ' Written through the target transitions repository.
            Me.TargetUnitOfWork.LifeCycleTransitionsRepository.Create(lNewEntity)
        End Sub

        ''' <summary>
        ''' Copies the action-function rows of one transition. Only rows whose source LC, VERSION,
        ''' SS_FROM, SS_TO and TR_NO all match the transition are taken.
        ''' </summary>
        Private Sub TransferLcTrAfAssociations(ByVal aLcTrFromSource As RndvLcTr, ByVal aSsFromInTarget As Decimal, ByVal aSsToInTarget As Decimal)
            ' get associated AFs
            Dim lAssociatedRndvLcAfList As List(Of RndvLcAf) = aLcTrFromSource.RndvLcAfs.Where(Function(x As RndvLcAf) x.LC = Me.ObjectFromSourceDB.LC AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso x.SS_FROM = aLcTrFromSource.SS_FROM AndAlso x.SS_TO = aLcTrFromSource.SS_TO AndAlso x.TR_NO = aLcTrFromSource.TR_NO).ToList()
            ' transfer new associations
            If lAssociatedRndvLcAfList IsNot Nothing AndAlso lAssociatedRndvLcAfList.Count > 0 Then
                For Each lRndvLcAf As RndvLcAf In lAssociatedRndvLcAfList
                    ' SEQ and AF are copied unchanged, so each transition's action functions keep
                    ' their order; the key fields come from the target lifecycle and the mapped
                    ' statuses.
                    Dim lNewEntity As New RndvLcAf() With {.LC = Me.NewTargetObjectToTransfer.LC, _
                                                           .VERSION = Me.NewTargetObjectToTransfer.VERSION, _
                                                           .SS_FROM = aSsFromInTarget, _
                                                           .SS_TO = aSsToInTarget, _
                                                           .TR_NO = lRndvLcAf.TR_NO, _
                                                           .SEQ = lRndvLcAf.SEQ, _
                                                           .AF = lRndvLcAf.AF}
                    ' One target row is created for each matching source row.
                    Me.TargetUnitOfWork.LifeCycleTransitionActionFunctionsRepository.Create(lNewEntity)
                Next
            End If
        End Sub

        ' TR-FA-UP and TR-FAUS associations are specific case (depends of LCFA_TP - must be taken into consideration)
        Private Sub TransferLcTrFaAssociations(ByVal aLcTrFromSource As RndvLcTr, ByVal aSsFromInTarget As Decimal, ByVal aSsToInTarget As Decimal)
            ' get associated FAs
            Dim lAssociatedRndvLcFaList As List(Of RndvLcFa) = aLcTrFromSource.RndvLcFas.Where(Function(x As RndvLcFa) x.LC = Me.ObjectFromSourceDB.LC AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso x.SS_FROM = aLcTrFromSource.SS_FROM AndAlso x.SS_TO = aLcTrFromSource.SS_TO AndAlso x.TR_NO = aLcTrFromSource.TR_NO).ToList()
            ' transfer new associations
            If lAssociatedRndvLcFaList IsNot Nothing AndAlso lAssociatedRndvLcFaList.Count > 0 Then
                ' For example, a source FA row with LCFA_ID 57 gets a new target sequence value,
                ' say 1203. Its profile or user rows are then read from the source under 57 and
                ' written under 1203. A row without an LCFA_ID gets none and has no child rows.
                For Each lRndvLcFa As RndvLcFa In lAssociatedRndvLcFaList
                    ' LCFA_ID gets a new sequence value inside the TARGET database only when it is filled in the source record, 
                    ' otherwise it stays empty (constraint RNDVF_LC_FA_LCFA_MODE depends on the combination of LCFA_TP and LCFA_ID).
                    Dim lNewEntity As New RndvLcFa() With {.LC = Me.NewTargetObjectToTransfer.LC, _
                                                           .VERSION = Me.NewTargetObjectToTransfer.VERSION, _
                                                           .SS_FROM = aSsFromInTarget, _
                                                           .SS_TO = aSsToInTarget, _
                                                           .TR_NO = lRndvLcFa.TR_NO, _
                                                           .LCFA_TP = lRndvLcFa.LCFA_TP, _
                                                           .LCFA_ID = If(lRndvLcFa.LCFA_ID.HasValue, Me.TargetUnitOfWork.GetSequence(Of RndvLcFa)(), New Decimal?), _
                                                           .SIGN_REQUIRED = lRndvLcFa.SIGN_REQUIRED, _
                                                           .NOTIF_REQUIRED = lRndvLcFa.NOTIF_REQUIRED, _
                                                           .CF = lRndvLcFa.CF}
                    ' The FA row has to exist before the profile or user rows that point to it by
                    ' LCFA_ID.
                    Me.TargetUnitOfWork.LifeCycleTransitionFAsRepository.Create(lNewEntity)
                    ' LCFA_ID is the key that connects a record in RNDVF_LC_FA table 1 : 1 with its records in RNDVF_LC_FAUP or RNDVF_LC_FAUS tables 
                    ' (user profiles or users). If LCFA_ID is filled, we need to transfer these additional user profiles (LCFA_TP = 2) or users (LCFA_TP = 1).
                    If lRndvLcFa.LCFA_ID.HasValue Then
                        ' Both branches read lNewEntity.LCFA_ID.Value, which is set here because
                        ' the source LCFA_ID has a value. An LCFA_TP matching neither constant
                        ' creates no child rows.
                        If lRndvLcFa.LCFA_TP = RnD.BusinessLayer.EF.Constants.CustomConstants.UserProfileSpecifier Then
                            Me.TransferLcFaUpAssociation(lRndvLcFa.LCFA_ID.Value, lNewEntity.LCFA_ID.Value)
                        ElseIf lRndvLcFa.LCFA_TP = RnD.BusinessLayer.EF.Constants.CustomConstants.UserSpecifier Then
                            Me.TransferLcFaUsAssociation(lRndvLcFa.LCFA_ID.Value, lNewEntity.LCFA_ID.Value)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes the lifecycle-status rows for one wrapped status. A status that only appears in
        ''' transitions has no such row in the source, and nothing is created for it.
        ''' </summary>
        Private Sub TransferLcSsAssociation(ByVal aAssociatedSsTransferObject As SsTransferObject)
            ' get associated SSs
            Dim lAssociatedRndvLcSsList As List(Of RndvLcSs) = Me.ObjectFromSourceDB.RndvLcSs.Where(Function(x As RndvLcSs) x.SS = aAssociatedSsTransferObject.ObjectFromSourceDB.SS AndAlso x.LC = Me.ObjectFromSourceDB.LC AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            ' transfer new associations
            If lAssociatedRndvLcSsList IsNot Nothing AndAlso lAssociatedRndvLcSsList.Count > 0 Then
                For Each lRndvLcSs As RndvLcSs In lAssociatedRndvLcSsList
                    ' Uses the target lifecycle key and the status's target SS id. The action
                    ' functions, maximum delay and the POS_X/POS_Y layout position are copied from
                    ' the source row.
                    Dim lNewEntity As New RndvLcSs() With {.LC = Me.NewTargetObjectToTransfer.LC, _
                                                           .VERSION = Me.NewTargetObjectToTransfer.VERSION, _
                                                           .SS = aAssociatedSsTransferObject.NewTargetObjectToTransfer.SS, _
                                                           .INIT_AF = lRndvLcSs.INIT_AF, _
                                                           .MAX_DELAY_UNIT = lRndvLcSs.MAX_DELAY_UNIT, _
                                                           .MAX_DELAY_VAL = lRndvLcSs.MAX_DELAY_VAL, _
                                                           .OVERDUE_AF = lRndvLcSs.OVERDUE_AF, _
                                                           .POS_X = lRndvLcSs.POS_X, _
                                                           .POS_Y = lRndvLcSs.POS_Y}
                    Me.TargetUnitOfWork.LifeCycleStatusesRepository.Create(lNewEntity)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes the lifecycle-type links for one wrapped type, matched in the source on its
        ''' LCTYPE and on this lifecycle's LC and VERSION.
        ''' </summary>
        Private Sub TransferLcLcTypeAssociation(ByVal aAssociatedLcTypeTransferObject As LcTypeTransferObject)
            ' get associated LC types
            Dim lAssociatedRndvLcLcTypeList As List(Of RndvLcLcType) = Me.ObjectFromSourceDB.RndvLcLcType.Where(Function(x As RndvLcLcType) x.LCTYPE = aAssociatedLcTypeTransferObject.ObjectFromSourceDB.LCTYPE AndAlso x.LC = Me.ObjectFromSourceDB.LC AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()
            ' transfer new associations
            If lAssociatedRndvLcLcTypeList IsNot Nothing AndAlso lAssociatedRndvLcLcTypeList.Count > 0 Then
                For Each lAssociatedRndvLcLcType As RndvLcLcType In lAssociatedRndvLcLcTypeList
                    ' Only the key columns exist; LCTYPE is taken from the lifecycle type's target
                    ' entity.
                    Dim lNewEntity As New RndvLcLcType() With {.LC = Me.NewTargetObjectToTransfer.LC, _
                                                               .VERSION = Me.NewTargetObjectToTransfer.VERSION, _
                                                               .LCTYPE = aAssociatedLcTypeTransferObject.NewTargetObjectToTransfer.LCTYPE}
                    Me.TargetUnitOfWork.LifeCycleLifeCycleTypesRepository.Create(lNewEntity)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies the user-profile rows behind one FA row. Profiles are carried across by
        ''' description, so a profile with the same description must already exist in the target;
        ''' its UP is read without a check.
        ''' </summary>
        Private Sub TransferLcFaUpAssociation(ByVal aLCFA_IDFromSource As Decimal, ByVal aLCFA_IDFromTarget As Decimal)
            ' Source rows are selected by the old LCFA_ID; the new rows get the target LCFA_ID
            ' passed in.
            Dim lAssociatedRndvLcFaUpList As List(Of RndvLcFaUp) = Me.SourceUnitOfWork.LifeCycleTransitionFAUPsRepository.Read().Where(Function(x As RndvLcFaUp) x.LCFA_ID = aLCFA_IDFromSource).ToList()
            If lAssociatedRndvLcFaUpList IsNot Nothing AndAlso lAssociatedRndvLcFaUpList.Count > 0 Then
                For Each lRndvLcFaUp As RndvLcFaUp In lAssociatedRndvLcFaUpList
                    ' get userprofile value
                    Dim lUpDesc As String = Me.SyncCommon.GetUserProfileDescription(Me.SourceUnitOfWork, lRndvLcFaUp.UP)
                    ' get UP entity inside TARGET DB based on the UP description from the SOURCE DB
                    Dim lRndvUpInTarget As RndvUp = Me.SyncCommon.GetUserProfileByDescription(Me.TargetUnitOfWork, lUpDesc)
                    ' create new object (transfer new association between FA and UP in TARGET DB)
                    Dim lNewEntity As New RndvLcFaUp() With {.LCFA_ID = aLCFA_IDFromTarget, _
                                                             .UP_VERSION = 1, _
                                                             .UP = lRndvUpInTarget.UP}
                    Me.TargetUnitOfWork.LifeCycleTransitionFAUPsRepository.Create(lNewEntity)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies the user rows behind one FA row. Users are matched by username, so the target
        ''' must already contain that user; its US is read without a check.
        ''' </summary>
        Private Sub TransferLcFaUsAssociation(ByVal aLCFA_IDFromSource As Decimal, ByVal aLCFA_IDFromTarget As Decimal)
            Dim lAssociatedRndvLcFaUsList As List(Of RndvLcFaUs) = Me.SourceUnitOfWork.LifeCycleTransitionFAUSsRepository.Read().Where(Function(x As RndvLcFaUs) x.LCFA_ID = aLCFA_IDFromSource).ToList()
            If lAssociatedRndvLcFaUsList IsNot Nothing AndAlso lAssociatedRndvLcFaUsList.Count > 0 Then
                ' Each source user id is turned into a username in the source and back into an id
                ' in the target, since ids can differ between the databases.
                For Each lRndvLcFaUs As RndvLcFaUs In lAssociatedRndvLcFaUsList
                    ' get user value
                    Dim lUsUsername As String = Me.SyncCommon.GetUserName(Me.SourceUnitOfWork, lRndvLcFaUs.US)
                    ' get US entity inside TARGET DB based on the user name from the SOURCE DB
                    Dim lRndvUsInTarget As RndvUs = Me.SyncCommon.GetUserByUsername(Me.TargetUnitOfWork, lUsUsername)
                    ' create new object (transfer new association between FA and US in TARGET DB)
                    Dim lNewEntity As New RndvLcFaUs() With {.LCFA_ID = aLCFA_IDFromTarget, _
                                                             .US = lRndvUsInTarget.US}
                    ' One target row is created per source row, linked to the new LCFA_ID.
                    Me.TargetUnitOfWork.LifeCycleTransitionFAUSsRepository.Create(lNewEntity)
                Next
            End If
        End Sub

#End Region

    End Class
End Namespace
