' Copies a scheduler template (RndvScht) from a source unit of work to a target one, together with
' its history row, its attribute and event-template association rows and the task it points to.
' The generic base class drives the transfer, and this class supplies the template-specific parts:
' the repositories to write to, a shallow copy of the source row, key remapping and collectors for
' associated and referenced transfer objects. GetAssociatedTransferObjects has to run before
' TransferAssociations, which throws otherwise. When a task is referenced,
' SetSpecificEntityProperties reads the TK of that task object's NewTargetObjectToTransfer, so
' that object must already hold its target row.
Imports System.Globalization
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
    Public Class SchtTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvScht, RndvSchtHs)


#Region " Members "

        ''' <summary>
        ''' Set only by GetAssociatedTransferObjects; TransferAssociations checks it so association
        ''' rows are never written before the association lists are filled.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean
        ''' <summary>
        ''' Filled by GetAssociatedAttributes with one AuTransferObject per distinct attribute, then
        ''' appended to AssociatedTransferObjects.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
        ''' <summary>
        ''' Filled by GetAssociatedEventTemplates with one EtTransferObject per distinct event
        ''' template, then appended to AssociatedTransferObjects.
        ''' </summary>
        Protected Overridable Property AssociatedEventTemplates As New List(Of ITransferObject)
        ''' <summary>
        ''' Stays Nothing when SCH_TK is not above zero; otherwise set by GetAssociatedTask and
        ''' later used to replace SCH_TK with the task's target key.
        ''' </summary>
        Protected Overridable Property ReferencedTask As ITransferObject
        Protected Overridable Property ReferencedData As New List(Of ITransferObject)

        ''' <summary>
        ''' History rows for transferred templates are written to the target unit of work's
        ''' scheduler template history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvSchtHs)
            Get
                Return TargetUnitOfWork.SchedulerTemplateHistoryRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvScht)
            Get
                Return TargetUnitOfWork.SchedulerTemplateRepository
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Builds the transfer object from a sync DTO, passing every dependency straight to the
        ''' base.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        Public Sub New(aEntity As RndvScht, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' Builds the identifying DTO from the entity itself, with its short description, its
            ' version and the SchedulerTemplate type.
            MyBase.New(New BusinessLayer.Interfaces.Model.SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.SchedulerTemplate, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Passes nothing to the base; no unit of work or sync helper is assigned by this
        ''' constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies only scalar columns, so navigation collections such as RndvSchtAu and RndvSchtEt
        ''' are left empty on the copy; association rows are written separately by
        ''' TransferAssociations. SCH_TK still holds the source task id at this point.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvScht
            Dim lShallowCopy As New RndvScht

            lShallowCopy.SCHT = ObjectFromSourceDB.SCHT
            lShallowCopy.VERSION = ObjectFromSourceDB.VERSION
            lShallowCopy.SHORT_DESC = ObjectFromSourceDB.SHORT_DESC
            lShallowCopy.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
            lShallowCopy.EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM
            lShallowCopy.EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL
            lShallowCopy.SCH_TK = ObjectFromSourceDB.SCH_TK
            lShallowCopy.LC = ObjectFromSourceDB.LC
            lShallowCopy.LC_VERSION = ObjectFromSourceDB.LC_VERSION
            lShallowCopy.SS = ObjectFromSourceDB.SS
            lShallowCopy.ACTIVE = ObjectFromSourceDB.ACTIVE
            lShallowCopy.ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY
            lShallowCopy.LOG_HS = ObjectFromSourceDB.LOG_HS
            lShallowCopy.INHERIT_AU = ObjectFromSourceDB.INHERIT_AU
            lShallowCopy.SCH_LC = ObjectFromSourceDB.SCH_LC
            lShallowCopy.SCH_LC_VERSION = ObjectFromSourceDB.SCH_LC_VERSION
            lShallowCopy.AR = ObjectFromSourceDB.AR
            lShallowCopy.TRANSFERRED = ObjectFromSourceDB.TRANSFERRED

            Return lShallowCopy
        End Function

        ''' <summary>
        ''' Gives the target row the supplied key and, when a task is referenced, swaps the source
        ''' SCH_TK for the target task's TK; with no referenced task SCH_TK keeps the value it
        ''' already has.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvScht, aID As Decimal)
            aTargetEntity.SCHT = aID

            If ReferencedTask IsNot Nothing Then aTargetEntity.SCH_TK = DirectCast(ReferencedTask, TkTransferObject).NewTargetObjectToTransfer.TK
        End Sub

        ''' <summary>
        ''' Same remapping as the other overload, except that the target row keeps the source SCHT
        ''' as its key.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvScht, aSourceEntity As RndvScht)
            aTargetEntity.SCHT = aSourceEntity.SCHT

            If ReferencedTask IsNot Nothing Then aTargetEntity.SCH_TK = DirectCast(ReferencedTask, TkTransferObject).NewTargetObjectToTransfer.TK
        End Sub

        ''' <summary>
        ''' Keys the history row by the target row's SCHT and VERSION and records the
        ''' ObjectTransferred description as the WHAT text.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvScht, aTargetHistoryEntity As RndvSchtHs)
            aTargetHistoryEntity.SCHT = aTargetEntity.SCHT
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.ObjectTransferred.GetDescription()
        End Sub


#Region " Get Associations And Referenced Data "

        ''' <summary>
        ''' Attributes are appended before event templates, and the flag is set only after both
        ''' lists are filled.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            GetAssociatedEventTemplates()

            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedEventTemplates)

            GetAssociationsInvoked = True

            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' After a single call ReferencedData holds the task transfer object, or nothing when the
        ''' template has no task.
        ''' </summary>
        Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
            GetAssociatedTask()

            If ReferencedTask IsNot Nothing Then ReferencedData.Add(ReferencedTask)

            Return ReferencedData
        End Function

#End Region


        ''' <summary>
        ''' Event template associations are written before attribute associations; without the flag
        ''' it logs and throws a SynchronizationException.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            If Not GetAssociationsInvoked Then
                Common.Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New Exceptions.SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' The typed loop variable casts each element; the list holds only EtTransferObject
            ' instances because GetAssociatedEventTemplates adds nothing else.
            For Each lAssociatedEtTransferObject As EtTransferObject In AssociatedEventTemplates
                TransferSchtEtAssociation(lAssociatedEtTransferObject)
            Next

            For Each lAssociatedAuTransferObject As AuTransferObject In AssociatedAttributes
                TransferSchtAuAssociation(lAssociatedAuTransferObject)
            Next
        End Sub

        ''' <summary>
        ''' Nothing to do here; the referenced task is returned by GetReferencedData and its key is
        ''' remapped in SetSpecificEntityProperties.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
        End Sub

#Region "Get Access Rights"

        ''' <summary>
        ''' Reads the source rights rows matching the template's SCHT and VERSION; EventDetails is
        ''' always assigned, and becomes an empty array when no rights exist.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvScht)
            Dim lEventDetails As New List(Of CustomKeyValuePair(Of String, Object))
            Dim lSchtAccessRightsList = From x In SourceUnitOfWork.SchedulerTemplateAccessRights.Read()
                                        Where x.SCHT = aSourceEntity.SCHT AndAlso x.VERSION = aSourceEntity.VERSION

            ' Count() runs the query; with zero rows GetAccessRightsFromList is skipped and the
            ' empty list is kept.
            If lSchtAccessRightsList IsNot Nothing AndAlso lSchtAccessRightsList.Count() > 0 Then
                lEventDetails = GetAccessRightsFromList(lSchtAccessRightsList)
            End If

            EventDetails = lEventDetails.ToArray()
        End Sub

#End Region

        ''' <summary>
        ''' The argument must be a SchtTransferObject, otherwise DirectCast throws an
        ''' InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, SchtTransferObject).NewTargetObjectToTransfer
        End Sub

#Region " Operational Lifecycle "

        ''' <summary>
        ''' When the target lacks the scheduler lifecycle, the source lifecycle is looked up only to
        ''' put its NAME into the logged and thrown message.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SCH_LC, ObjectFromSourceDB.SCH_LC_VERSION) Then
                Dim lOperationalLifecycle = (From x In SourceUnitOfWork.LifeCycleRepository.Read()
                                             Where x.LC = ObjectFromSourceDB.SCH_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SCH_LC_VERSION.Value).FirstOrDefault()
                Common.Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lOperationalLifecycle.NAME} and version = {ObjectFromSourceDB.SCH_LC_VERSION} does not exist on the target database.")
                Throw New Exceptions.SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lOperationalLifecycle.NAME} and version = {ObjectFromSourceDB.SCH_LC_VERSION} does not exist on the target database.")
            End If
        End Sub

        ''' <summary>
        ''' Replaces the source lifecycle key and version with the target ones; when no target
        ''' lifecycle resolves, both are set to 0.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aTransferObject As RndvScht)
            Dim lLifecycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aTransferObject.SCH_LC, aTransferObject.SCH_LC_VERSION)
            aTransferObject.SCH_LC = If(lLifecycle IsNot Nothing, lLifecycle.LC, 0)
            aTransferObject.SCH_LC_VERSION = If(lLifecycle IsNot Nothing, lLifecycle.VERSION, 0)
        End Sub

#End Region

#Region "Associations"

#Region "Transfers"
#Region "Get"
        ''' <summary>
        ''' Wraps each distinct associated attribute in its own AuTransferObject sharing this
        ''' object's units of work and helpers.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim lAttributes = GetSetOfAssociatedRndvAu()

            For Each lAttribute In lAttributes
                AssociatedAttributes.Add(New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' The HashSet uses AttributeDefinitionComparer, so association rows that resolve to
        ''' attributes equal under that comparer, for example the same attribute used with AUSEQ 1
        ''' and 2, produce one entry and later one transfer object.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim lAssociatedAttributes As New HashSet(Of RndvAu)(New Comparers.AttributeDefinitionComparer())

            For Each lSchtAttributeAssoc In ObjectFromSourceDB.RndvSchtAu
                Dim lAssociatedAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lSchtAttributeAssoc.AU, lSchtAttributeAssoc.AU_VERSION)
                lAssociatedAttributes.Add(lAssociatedAttribute)
            Next

            Return lAssociatedAttributes
        End Function

        ''' <summary>
        ''' A SCH_TK of 0 or less means no task. Otherwise an active task with that id must exist in
        ''' the source, or the method logs and throws a SynchronizationException.
        ''' </summary>
        Private Sub GetAssociatedTask()
            If ObjectFromSourceDB.SCH_TK > 0 Then
                Dim lAssociatedTask = (From x In SourceUnitOfWork.TaskRepository.Read()
                                       Where x.TK = ObjectFromSourceDB.SCH_TK AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault()
                If lAssociatedTask IsNot Nothing Then
                    ReferencedTask = New TkTransferObject(lAssociatedTask, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                Else
                    Common.Logger.Instance.ErrorFormat("The referenced task with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.SCH_TK, SourceSyncObjectDTO.GetIdentityInformation())
                    Throw New Exceptions.SynchronizationException("The referenced task with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.SCH_TK.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes duplicates with a list and EventTemplateComparer, so two association rows
        ''' resolving to equal event templates yield one EtTransferObject.
        ''' </summary>
        Private Sub GetAssociatedEventTemplates()
            Dim lAlreadyAssociatedEventTemplates As New List(Of RndvEt)

            For Each lSchtEventTemplateAssoc In ObjectFromSourceDB.RndvSchtEt
                Dim lAssociatedEventTemplate = SyncCommon.GetEventTemplateByAssocId(SourceUnitOfWork, lSchtEventTemplateAssoc.ET)

                If Not lAlreadyAssociatedEventTemplates.Contains(lAssociatedEventTemplate, New Comparers.EventTemplateComparer()) Then
                    Dim lEtTransferObject = New EtTransferObject(lAssociatedEventTemplate, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedEventTemplates.Add(lEtTransferObject)
                    lAlreadyAssociatedEventTemplates.Add(lAssociatedEventTemplate)
                End If
            Next
        End Sub

#End Region

#Region "Transfer"

        ''' <summary>
        ''' Each source row for this attribute and template becomes one target row keyed by the
        ''' target template and target attribute, keeping AUSEQ and VALUE.
        ''' </summary>
        Private Sub TransferSchtAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
            Dim lRndvSchtAuList = ObjectFromSourceDB.RndvSchtAu.
                Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                                  x.SCHT = ObjectFromSourceDB.SCHT AndAlso
                                  x.VERSION = ObjectFromSourceDB.VERSION).
                ToList()

            If lRndvSchtAuList IsNot Nothing AndAlso lRndvSchtAuList.Count > 0 Then
                For Each lRndvSchtAu In lRndvSchtAuList
                    ' An AU_VERSION of -1 is kept as -1, and any other value is replaced by the
                    ' target attribute's version: a source row with version 3 whose attribute was
                    ' transferred as version 5 is written with 5. IIf returns Object and evaluates
                    ' both branches, hence the conversion, and the target version is read even
                    ' when -1 is chosen.
                    Dim lTargetAuVersion = Convert.ToDecimal(IIf(lRndvSchtAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim lTargetRndvSchtAu As New RndvSchtAu With {
                        .SCHT = NewTargetObjectToTransfer.SCHT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lTargetAuVersion,
                        .AUSEQ = lRndvSchtAu.AUSEQ,
                        .VALUE = lRndvSchtAu.VALUE
                    }

                    TargetUnitOfWork.SchedulerTemplateAttributes.Create(lTargetRndvSchtAu)

                    ' Runs after Create so the source row's language entities are copied onto the
                    ' new target association row.
                    TransferLanguageEntities(lRndvSchtAu, lTargetRndvSchtAu)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Each matching source row becomes one target row holding only the target template key,
        ''' version and target event template key.
        ''' </summary>
        Private Sub TransferSchtEtAssociation(aAssociatedEtTransferObject As EtTransferObject)
            Dim lRndvSchtEtList = (From x In ObjectFromSourceDB.RndvSchtEt
                                   Where x.ET = aAssociatedEtTransferObject.ObjectFromSourceDB.ET AndAlso
                                         x.SCHT = Me.ObjectFromSourceDB.SCHT AndAlso
                                         x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList()

            If lRndvSchtEtList IsNot Nothing AndAlso lRndvSchtEtList.Count > 0 Then
                For Each lRndvSchtEt In lRndvSchtEtList
                    Dim lTargetRndvSchtEt As New RndvSchtEt() With {
                        .SCHT = Me.NewTargetObjectToTransfer.SCHT,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .ET = aAssociatedEtTransferObject.NewTargetObjectToTransfer.ET
                        }
                    TargetUnitOfWork.SchedulerTemplateEventTemplates.Create(lTargetRndvSchtEt)
                Next
            End If
        End Sub

#End Region

#End Region

#End Region

    End Class
End Namespace
