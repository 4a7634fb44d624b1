' Copies one lifecycle (RndvLc) from the source unit of work into the target one, together with
' everything hanging off it: transitions, their action-function and FA rows, the users or user
' profiles tied to those FA rows, lifecycle-status rows and lifecycle-type links.
' GetAssociatedTransferObjects must run first. It collects the distinct statuses and lifecycle
' types the source lifecycle references, wraps each in its own transfer object and sets
' GetAssociationsInvoked. TransferAssociations refuses to run until that flag is set. It then
' rebuilds every association row with the target lifecycle's LC and VERSION and with the target
' ids held by those transfer objects' NewTargetObjectToTransfer. Users and user profiles are
' matched across databases by username and description, not by id.
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Filters
Imports RnD.Customizations.Interfaces
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.Repo.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace TransferObjects

    ''' <summary>
    ''' Lifecycle-specific transfer object. The generic base takes the entity and history types and
    ''' calls the overrides below; reads go through SourceUnitOfWork and every Create goes through
    ''' TargetUnitOfWork.
    ''' </summary>
    Public Class LcTransferObject
        Inherits GenericTransferObjectWithVersioning(Of RndvLc, RndvLcHs)

        ''' <summary>
        ''' Set only at the end of GetAssociatedTransferObjects; TransferAssociations throws a
        ''' SynchronizationException while it is still False.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean = False
        ''' <summary>
        ''' One transfer object per distinct source status. TransferLifeCycleTransitionsAssociations
        ''' searches it by source SS id to find the target SS id.
        ''' </summary>
        Protected Overridable Property AssociatedStatuses As List(Of SsTransferObject) = New List(Of SsTransferObject)
        ''' <summary>
        ''' Typed as ITransferObject but filled only with LcTypeTransferObject instances;
        ''' TransferAssociations casts each element to that type, so any other type added here would
        ''' raise an InvalidCastException there.
        ''' </summary>
        Protected Overridable Property AssociatedLifeCycleTypes As List(Of ITransferObject) = New List(Of ITransferObject)

#Region "Constructor"
        ''' <summary>
        ''' Builds the transfer object from a sync descriptor; the source entity is then resolved by
        ''' the base class.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Builds the descriptor from an entity already loaded: its NAME becomes ShortDescription
        ''' and its VERSION the version, with type ObjectType.Lc.
        ''' </summary>
        Public Sub New(aEntity As RndvLc, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {
                       .ShortDescription = aEntity.NAME,
                       .Type = ObjectType.Lc,
                       .Version = aEntity.VERSION
                       }, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' The property initializers above still run here, so the association lists are empty
        ''' rather than Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' Copies only the scalar columns of the source lifecycle. Navigation collections such as
        ''' RndvLcTr, RndvLcSs and RndvLcLcType are left unset, so the copy carries no associations;
        ''' TransferAssociations recreates those rows itself.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvLc
            Return (New RndvLc With {
                    .LC = ObjectFromSourceDB.LC,
                    .VERSION = ObjectFromSourceDB.VERSION,
                    .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                    .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                    .NAME = ObjectFromSourceDB.NAME,
                    .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                    .INTENDED_USE = ObjectFromSourceDB.INTENDED_USE,
                    .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
                    .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                    .SS_AFTER_REANALYSIS = ObjectFromSourceDB.SS_AFTER_REANALYSIS,
                    .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                    .LC_CLASS = ObjectFromSourceDB.LC_CLASS,
                    .LOG_HS = ObjectFromSourceDB.LOG_HS,
                    .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                    .ACTIVE = ObjectFromSourceDB.ACTIVE,
                    .LC_LC = ObjectFromSourceDB.LC_LC,
                    .LC_LC_VERSION = ObjectFromSourceDB.LC_LC_VERSION,
                    .SS = ObjectFromSourceDB.SS,
                    .LC_DESC = ObjectFromSourceDB.LC_DESC,
                    .LC_LC_DESC = ObjectFromSourceDB.LC_LC_DESC,
                    .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
                })
        End Function

        ''' <summary>
        ''' History rows for the lifecycle are written through the target unit of work.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository() As IRepository(Of RndvLcHs)
            Get
                Return TargetUnitOfWork.LifeCycleHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Lifecycle rows are written to the target database, never the source.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository() As IRepository(Of RndvLc)
            Get
                Return TargetUnitOfWork.LifeCycleRepository
            End Get
        End Property

        ''' <summary>
        ''' Overload that puts a newly supplied id into the target lifecycle's LC key.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLc, aID As Decimal)
            aTargetEntity.LC = aID
        End Sub

        ''' <summary>
        ''' Overload that keeps the source lifecycle's LC key on the target entity, so both
        ''' databases share the same id.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLc, aSourceEntity As RndvLc)
            aTargetEntity.LC = aSourceEntity.LC
        End Sub

        ''' <summary>
        ''' A history row is keyed by the target lifecycle's LC and VERSION. WHAT holds the
        ''' description of the What.Lifecycles enum value.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvLc, aTargetHistoryEntity As RndvLcHs)
            aTargetHistoryEntity.LC = aTargetEntity.LC
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.Lifecycles.GetDescription()
        End Sub

#End Region

#Region "MethodsProtected"

        ''' <summary>
        ''' Fills the two association lists and appends them to AssociatedTransferObjects. Nothing
        ''' here clears a list, so a second call on the same instance would add every entry again.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedStatuses()
            GetAssociatedLifeCycleTypes()

            ' Add items in specific order.
            Me.AssociatedTransferObjects.AddRange(AssociatedStatuses)
            ' The returned list holds all statuses first, then all lifecycle types.
            Me.AssociatedTransferObjects.AddRange(AssociatedLifeCycleTypes)
            ' The flag is set only after both lists are complete, which unlocks
            ' TransferAssociations.
            GetAssociationsInvoked = True
            Return Me.AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Writes the association rows for the already transferred target lifecycle. The steps run
        ''' in this order: transitions with their child rows, then lifecycle-status rows, then
        ''' lifecycle-type rows.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            Dim msg As String
            If Not GetAssociationsInvoked Then
                msg = "Association transfer can not execute without getting associations."
                Logger.Instance.Error(msg)
                Throw New SynchronizationException(msg)
            End If
            TransferLifeCycleTransitionsAssociations()
            For Each lineStsTo As SsTransferObject In AssociatedStatuses
                TransferLcSsAssociation(lineStsTo)
            Next
            ' The loop variable's type forces a cast of each ITransferObject element to
            ' LcTypeTransferObject.
            For Each lineStsTo As LcTypeTransferObject In AssociatedLifeCycleTypes
                TransferLcLcTypeAssociation(lineStsTo)
            Next
        End Sub

        ''' <summary>
        ''' Left empty; a lifecycle transfer has no related-data step.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
        End Sub

        ''' <summary>
        ''' Left empty; no access rights are read for a lifecycle.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvLc)

        End Sub

        ''' <summary>
        ''' DirectCast throws an InvalidCastException unless the argument is an LcTransferObject;
        ''' only its target entity reference is taken over.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, LcTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub OperationalLifecycleExists()
            ' Override the default behaviour.
        End Sub

        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvLc)
            ' Override the default behaviour.
        End Sub
#End Region

#Region "MethodsPrivate"

        ''' <summary>
        ''' Wraps each distinct status in an SsTransferObject that shares this object's source and
        ''' target units of work.
        ''' </summary>
        Private Sub GetAssociatedStatuses()
            Dim uniqueStatusesIncludedInAssocList = GetSetOfAssociatedRndvSs()
            For Each lineStatusIncludedInAssocList In uniqueStatusesIncludedInAssocList
                AssociatedStatuses.Add(New SsTransferObject(lineStatusIncludedInAssocList, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' The StatusComparer decides which statuses count as equal. For example, transitions A→B
        ''' and B→C plus lifecycle-status rows for A, B, C and D yield the set {A, B, C, D}, so D is
        ''' synced even though no transition uses it.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvSs() As HashSet(Of RndvSs)
            Dim uniqueStatusesIncludedInAssocList As New HashSet(Of RndvSs)(New StatusComparer)
            ' Both ends of every transition are resolved to RndvSs entities through the source
            ' unit of work.
            For Each lineLcTrFromSource As RndvLcTr In ObjectFromSourceDB.RndvLcTr
                Dim ssFrom = SyncCommon.GetStatusByAssocId(SourceUnitOfWork, lineLcTrFromSource.SS_FROM)
                Dim ssTo = SyncCommon.GetStatusByAssocId(SourceUnitOfWork, lineLcTrFromSource.SS_TO)
                uniqueStatusesIncludedInAssocList.Add(ssFrom)
                uniqueStatusesIncludedInAssocList.Add(ssTo)
            Next

            ' Statuses attached to the lifecycle directly, with or without a transition, are added
            ' as well.
            For Each lineLcSsFromSource As RndvLcSs In ObjectFromSourceDB.RndvLcSs
                Dim st = SyncCommon.GetStatusByAssocId(SourceUnitOfWork, lineLcSsFromSource.SS)
                uniqueStatusesIncludedInAssocList.Add(st)
            Next
            Return uniqueStatusesIncludedInAssocList
        End Function

        ''' <summary>
        ''' Wraps each distinct lifecycle type in an LcTypeTransferObject.
        ''' </summary>
        Private Sub GetAssociatedLifeCycleTypes()
            Dim uniqueLcTypesIncludedInAssocList = GetSetOfAssociatedRndvLcType()
            For Each lineLcTypesIncludedInAssocList In uniqueLcTypesIncludedInAssocList
                AssociatedLifeCycleTypes.Add(New LcTypeTransferObject(lineLcTypesIncludedInAssocList, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Duplicate LCTYPE links collapse into one entry according to LifeCycleTypeComparer.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvLcType() As HashSet(Of RndvLcType)
            Dim uniqueLcTypesIncludedInAssocList As New HashSet(Of RndvLcType)(New LifeCycleTypeComparer)

            For Each lineLcLcTypeFromSource As RndvLcLcType In ObjectFromSourceDB.RndvLcLcType
                Dim lcroleInSource = SyncCommon.GetLifeCycleTypeByAssocId(SourceUnitOfWork, lineLcLcTypeFromSource.LCTYPE)
                uniqueLcTypesIncludedInAssocList.Add(lcroleInSource)
            Next
            Return uniqueLcTypesIncludedInAssocList
        End Function

        ''' <summary>
        ''' For each source transition, finds the transfer objects of both end statuses and reads
        ''' their NewTargetObjectToTransfer.SS as the target ids. Those status objects must already
        ''' hold their target entity when this runs. The transition row is created before its AF and
        ''' FA rows, which reuse the same mapped keys.
        ''' </summary>
        Private Sub TransferLifeCycleTransitionsAssociations()
            Dim lcTransitionListFromSource As List(Of RndvLcTr) = ObjectFromSourceDB.RndvLcTr.ToList()
            If lcTransitionListFromSource Is Nothing OrElse lcTransitionListFromSource.Count <= 0 Then Exit Sub
            For Each lineLcTrFromSource As RndvLcTr In lcTransitionListFromSource
                ' Matching is on the source SS id. A transition end that has no wrapped status
                ' aborts the whole association transfer with an exception.
                Dim ssFromTransferObject = AssociatedStatuses.FirstOrDefault(Function(x) x.ObjectFromSourceDB.SS = lineLcTrFromSource.SS_FROM)
                If ssFromTransferObject Is Nothing Then Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Ss.ToString(), lineLcTrFromSource.SS_FROM.ToString())

                Dim ssToTransferObject = AssociatedStatuses.FirstOrDefault(Function(x) x.ObjectFromSourceDB.SS = lineLcTrFromSource.SS_TO)
                If ssToTransferObject Is Nothing Then Throw New SynchronizationException("No active version found for association of type ""{0}"" with id ""{1}""", ObjectType.Ss.ToString(), lineLcTrFromSource.SS_TO.ToString())

                ' LcTr associations SS_FROM, SS_TO
                TransferLcTrAssociation(lineLcTrFromSource, ssFromTransferObject.NewTargetObjectToTransfer.SS,
                                        ssToTransferObject.NewTargetObjectToTransfer.SS)

                ' LcTrAf associations
                TransferLcTrAfAssociations(lineLcTrFromSource, ssFromTransferObject.NewTargetObjectToTransfer.SS,
                                        ssToTransferObject.NewTargetObjectToTransfer.SS)

                ' LcTrFA associations
                TransferLcTrFaAssociations(lineLcTrFromSource, ssFromTransferObject.NewTargetObjectToTransfer.SS,
                                           ssToTransferObject.NewTargetObjectToTransfer.SS)
            Next

        End Sub

        ''' <summary>
        ''' Creates one target transition row. LC and VERSION come from the new target lifecycle,
        ''' SS_FROM and SS_TO are the mapped target status ids, and TR_NO plus all behaviour columns
        ''' are copied unchanged.
        ''' </summary>
        Private Sub TransferLcTrAssociation(aLcTrFromSource As RndvLcTr, aSsFromInTarget As Decimal, aSsToInTarget As Decimal)
            Dim lcTrInTarget As New RndvLcTr() With {
                .LC = Me.NewTargetObjectToTransfer.LC,
                .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                .SS_FROM = aSsFromInTarget,
                .SS_TO = aSsToInTarget,
                .TR_NO = aLcTrFromSource.TR_NO,
                .CONDITION = aLcTrFromSource.CONDITION,
                .INIT_AF = aLcTrFromSource.INIT_AF,
                .SIGNOFF_REQUIRED = aLcTrFromSource.SIGNOFF_REQUIRED,
                .SIGN_REQUIRED = aLcTrFromSource.SIGN_REQUIRED,
                .NOTIF_REQUIRED = aLcTrFromSource.NOTIF_REQUIRED,
                .COMMENT_REQUIRED = aLcTrFromSource.COMMENT_REQUIRED,
                .DELAY = aLcTrFromSource.DELAY,
                .DELAY_UNIT = aLcTrFromSource.DELAY_UNIT,
                .OVERDUE_AF = aLcTrFromSource.OVERDUE_AF,
                .CASCADE = aLcTrFromSource.CASCADE,
                .TR_ONLYMANUAL = aLcTrFromSource.TR_ONLYMANUAL,
                .LC_DESC = aLcTrFromSource.LC_DESC,
                .STOP_FURTHER_EVAL = aLcTrFromSource.STOP_FURTHER_EVAL
            }
            TargetUnitOfWork.LifeCycleTransitionsRepository.Create(lcTrInTarget)
        End Sub

        ''' <summary>
        ''' Copies the action-function rows of one transition. The Where clause keeps only rows
        ''' whose source key (LC, VERSION, SS_FROM, SS_TO, TR_NO) matches the transition.
        ''' </summary>
        Private Sub TransferLcTrAfAssociations(aLcTrFromSource As RndvLcTr, aSsFromInTarget As Decimal, aSsToInTarget As Decimal)
            Dim rndvLcAfAssocList As List(Of RndvLcAf) = aLcTrFromSource.RndvLcAfs.Where(
                Function(x) x.LC = ObjectFromSourceDB.LC AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.SS_FROM = aLcTrFromSource.SS_FROM AndAlso x.SS_TO = aLcTrFromSource.SS_TO AndAlso x.TR_NO = aLcTrFromSource.TR_NO).ToList()
            If Not (rndvLcAfAssocList Is Nothing OrElse rndvLcAfAssocList.Count <= 0) Then
                ' Associations not empty -> copy lines to target DB.
                For Each lineAfAssoc As RndvLcAf In rndvLcAfAssocList
                    ' The new row takes the target lifecycle key and mapped status ids, and keeps
                    ' TR_NO, SEQ and AF from the source, so the AF order within a transition is
                    ' preserved.
                    Dim lcAfInTarget As New RndvLcAf() With {
                        .LC = Me.NewTargetObjectToTransfer.LC,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .SS_FROM = aSsFromInTarget,
                        .SS_TO = aSsToInTarget,
                        .TR_NO = lineAfAssoc.TR_NO,
                        .SEQ = lineAfAssoc.SEQ,
                        .AF = lineAfAssoc.AF}
                    TargetUnitOfWork.LifeCycleTransitionActionFunctionsRepository.Create(lcAfInTarget)

                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies the FA rows of one transition, filtered by the same five-part source key as the
        ''' AF rows. A row that carries an LCFA_ID also gets its user-profile or user rows copied.
        ''' </summary>
        Private Sub TransferLcTrFaAssociations(aLcTrFromSource As RndvLcTr, aSsFromInTarget As Decimal, aSsToInTarget As Decimal)
            Dim rndvLcFaAssocList As List(Of RndvLcFa) = aLcTrFromSource.RndvLcFas.Where(
            Function(x) x.LC = ObjectFromSourceDB.LC AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.SS_FROM = aLcTrFromSource.SS_FROM AndAlso x.SS_TO = aLcTrFromSource.SS_TO AndAlso x.TR_NO = aLcTrFromSource.TR_NO).ToList()
            If Not (rndvLcFaAssocList Is Nothing OrElse rndvLcFaAssocList.Count <= 0) Then
                ' Associations not empty -> copy lines to target DB.
                For Each lineLcFaAssoc As RndvLcFa In rndvLcFaAssocList
                    ' Stays Nothing when the source row has no LCFA_ID, so the target row also has
                    ' none.
                    Dim newLCFA_ID As Decimal? = Nothing
                    If lineLcFaAssoc.LCFA_ID.HasValue Then
                        ' Source LCFA_ID values are never reused. The target sequence supplies a
                        ' new id, e.g. source 57 might become target 1203, and the child rows are
                        ' later linked to 1203.
                        newLCFA_ID = TargetUnitOfWork.GetSequence(Of RndvLcFa)()
                    End If
                    Dim lcFaInTarget As New RndvLcFa() With {
                        .LC = Me.NewTargetObjectToTransfer.LC,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .SS_FROM = aSsFromInTarget,
                        .SS_TO = aSsToInTarget,
                        .TR_NO = lineLcFaAssoc.TR_NO,
                        .LCFA_TP = lineLcFaAssoc.LCFA_TP,
                        .LCFA_ID = newLCFA_ID,
                        .SIGN_REQUIRED = lineLcFaAssoc.SIGN_REQUIRED,
                        .NOTIF_REQUIRED = lineLcFaAssoc.NOTIF_REQUIRED,
                        .CF = lineLcFaAssoc.CF}
                    ' The FA row is created before its user-profile or user rows, which point to
                    ' it through the new LCFA_ID.
                    TargetUnitOfWork.LifeCycleTransitionFAsRepository.Create(lcFaInTarget)

                    ' newLCFA_ID was assigned under this same HasValue test, so .Value is set
                    ' here. An LCFA_TP other than 2 or 1 creates no child rows.
                    If lineLcFaAssoc.LCFA_ID.HasValue Then
                        If lineLcFaAssoc.LCFA_TP = 2D Then
                            ' User profile association.
                            TransferLcFaUpAssociation(lineLcFaAssoc.LCFA_ID.Value, newLCFA_ID.Value)
                        ElseIf lineLcFaAssoc.LCFA_TP = 1D Then
                            ' User association
                            TransferLcFaUsAssociation(lineLcFaAssoc.LCFA_ID.Value, newLCFA_ID.Value)
                        End If
                    End If
                Next
            End If
        End Sub

        ' Associations between LC and SS.
        Private Sub TransferLcSsAssociation(aAssociatedSsTransferObject As SsTransferObject)
            ' Picks the source lifecycle-status rows for this one status. A status that appears
            ' only in transitions has no such row, and nothing is written for it.
            Dim lcSsAssocListFromSource As List(Of RndvLcSs) = ObjectFromSourceDB.RndvLcSs.Where(
            Function(x) x.SS = aAssociatedSsTransferObject.ObjectFromSourceDB.SS AndAlso x.LC = Me.ObjectFromSourceDB.LC AndAlso
                        x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()

            If Not (lcSsAssocListFromSource Is Nothing OrElse lcSsAssocListFromSource.Count <= 0) Then
                For Each lineLcSsAssoc As RndvLcSs In lcSsAssocListFromSource
                    ' Rebuilds the row with the target lifecycle key and target SS id, keeping the
                    ' action functions, maximum delay and the POS_X/POS_Y layout position.
                    Dim lcSsInTarget As New RndvLcSs() With {
                        .LC = Me.NewTargetObjectToTransfer.LC,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .SS = aAssociatedSsTransferObject.NewTargetObjectToTransfer.SS,
                        .INIT_AF = lineLcSsAssoc.INIT_AF,
                        .MAX_DELAY_UNIT = lineLcSsAssoc.MAX_DELAY_UNIT,
                        .MAX_DELAY_VAL = lineLcSsAssoc.MAX_DELAY_VAL,
                        .OVERDUE_AF = lineLcSsAssoc.OVERDUE_AF,
                        .POS_X = lineLcSsAssoc.POS_X,
                        .POS_Y = lineLcSsAssoc.POS_Y
                    }
                    TargetUnitOfWork.LifeCycleStatusesRepository.Create(lcSsInTarget)
                Next
            End If
        End Sub

        ' Associations between LC and LcType.
        Private Sub TransferLcLcTypeAssociation(aAssociatedLcTypeTransferObject As LcTypeTransferObject)
            ' Picks the source link rows for this one lifecycle type, matched on its source LCTYPE
            ' and on this lifecycle's LC and VERSION.
            Dim lcLcTypeAssocListFromSource As List(Of RndvLcLcType) = ObjectFromSourceDB.RndvLcLcType.Where(
            Function(x) x.LCTYPE = aAssociatedLcTypeTransferObject.ObjectFromSourceDB.LCTYPE AndAlso x.LC = Me.ObjectFromSourceDB.LC AndAlso
                        x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()

            If Not (lcLcTypeAssocListFromSource Is Nothing OrElse lcLcTypeAssocListFromSource.Count <= 0) Then
                Dim lcLcTypeInTarget As RndvLcLcType
                For Each lineLcLcTypeAssoc As RndvLcLcType In lcLcTypeAssocListFromSource
                    lcLcTypeInTarget = New RndvLcLcType() With {
                        .LC = Me.NewTargetObjectToTransfer.LC,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .LCTYPE = aAssociatedLcTypeTransferObject.NewTargetObjectToTransfer.LCTYPE}
                    ' Each link row gets the target LC, VERSION and the lifecycle type's target
                    ' LCTYPE.
                    TargetUnitOfWork.LifeCycleLifeCycleTypesRepository.Create(lcLcTypeInTarget)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies the user-profile rows attached to one FA row. They are looked up in the source by
        ''' the old LCFA_ID and written under the new one.
        ''' </summary>
        Private Sub TransferLcFaUpAssociation(aLCFA_IDFromSource As Decimal, aLCFA_IDFromTarget As Decimal)
            Dim assocList As List(Of RndvLcFaUp) = SourceUnitOfWork.LifeCycleTransitionFAUPsRepository.
                    Read().
                    Where(Function(x) x.LCFA_ID = aLCFA_IDFromSource).
                    ToList()

            If assocList Is Nothing OrElse assocList.Count <= 0 Then Exit Sub

            For Each lineAssoc As RndvLcFaUp In assocList
                ' The profile is carried across by its description. A profile with the same
                ' description must already exist in the target, because its UP is read from the
                ' lookup result without a check.
                Dim upStr = SyncCommon.GetUserProfileDescription(SourceUnitOfWork, lineAssoc.UP)
                ' If the version 1 of user profile (UP) from source DB is mapped to a user with an id, which is not 1 in target DB,
                ' Entity Framework tries to insert new entry in RNDVLC_AF_UP table, marking UP as 1, violating the primary key constraint.
                ' This is why the id of user profile from target DB must be used instead of hard coded UP id 1.
                Dim upInTarget = SyncCommon.GetUserProfileByDescription(TargetUnitOfWork, upStr)

                ' In target RndvLcAf_up entity id of UP is with id from target, while version is always 1.
                Dim objInTarget As New RndvLcFaUp() With {
                    .LCFA_ID = aLCFA_IDFromTarget,
                    .UP_VERSION = 1D, '' version for user profiles is always 1
                    .UP = upInTarget.UP
                }
                TargetUnitOfWork.LifeCycleTransitionFAUPsRepository.Create(objInTarget)
            Next
        End Sub

        ''' <summary>
        ''' Copies the user rows attached to one FA row, remapping the LCFA_ID from the source value
        ''' to the target value.
        ''' </summary>
        Private Sub TransferLcFaUsAssociation(aLCFA_IDFromSource As Decimal, aLCFA_IDFromTarget As Decimal)
            Dim assocList As List(Of RndvLcFaUs) = SourceUnitOfWork.LifeCycleTransitionFAUSsRepository.
                    Read().
                    Where(Function(x) x.LCFA_ID = aLCFA_IDFromSource).
                    ToList()

            If assocList Is Nothing OrElse assocList.Count <= 0 Then Exit Sub

            For Each lineAssoc As RndvLcFaUs In assocList
                Dim usStr = SyncCommon.GetUserName(SourceUnitOfWork, lineAssoc.US)
                ' The user is matched by username in the target. That user must exist there,
                ' because its US is read without a check.
                Dim uiInTarget = SyncCommon.GetUserByUsername(TargetUnitOfWork, usStr)

                Dim objInTarget As New RndvLcFaUs() With {
                    .LCFA_ID = aLCFA_IDFromTarget,
                    .US = uiInTarget.US
                }
                TargetUnitOfWork.LifeCycleTransitionFAUSsRepository.Create(objInTarget)
            Next
        End Sub
#End Region

    End Class

End Namespace
