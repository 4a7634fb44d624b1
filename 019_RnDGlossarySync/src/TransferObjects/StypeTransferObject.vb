' Synchronizes one specification type, identified by its STYPE_VALUE, together with its approval
' rows between a source and a target unit of work. The create and update hooks call the base class
' first and then copy or update language entities. On update, only DESCRIPTION, LAST_MODIFIED and
' RELEVANT_TO_REG_ROLLUP are copied, and only when CheckIfModified reports a change.
' TransferAssociations deletes the approval rows the target holds for the loaded target type and
' then recreates one row per source approval. Each recreated row's status, user and user profile
' are looked up on the target by status resolution, username or description. A missing target
' status, or a profile with too few users, aborts with SynchronizationException. An unknown user
' or profile is only logged and stored as empty.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF

Namespace TransferObjects
Partial Public Class StypeTransferObject
    Inherits GenericTransferObjectWithoutVersioning(Of RndvStype, RndvStypeHs)

    Public Sub New(aSourceSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO, aSourceUoW As RnD.Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As RnD.Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As ISyncCommon, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        ' Every constructor initializes ReferencedData, so code that reads it does not meet
        ' Nothing.
        Me.ReferencedData = New List(Of ITransferObject)
    End Sub
    Public Sub New(aEntity As RndvStype, aSourceUoW As RnD.Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As RnD.Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As ISyncCommon, aLanguageEntityTransferer As ILanguageEntityTransferer)
        ' Builds the identifying DTO from the entity itself: STYPE_VALUE becomes the short
        ' description and the type is SpecificationType.
        MyBase.New(New BusinessLayer.Interfaces.Model.SyncObjectDTO() With {.ShortDescription = aEntity.STYPE_VALUE, .Type = ObjectType.SpecificationType}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        Me.ReferencedData = New List(Of ITransferObject)
    End Sub
    Public Sub New()
        Me.ReferencedData = New List(Of ITransferObject)
    End Sub

#Region "Referenced Objects"
    Protected Overridable Property [ReferencedData] As List(Of ITransferObject)
#End Region

#Region "Properties"

    ''' <summary>
    ''' This type reports no associated transfer objects.
    ''' </summary>
    Protected Overridable Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        Return Nothing
    End Function

    ''' <summary>
    ''' Old target approvals are deleted before the source approvals are recreated. Otherwise the
    ''' stale rows would remain next to the new ones.
    ''' </summary>
    Protected Overridable Sub TransferAssociations()
        Me.RemoveStypeApprovalAssociationsFromTarget()
        Me.TransferStypeApprovalAssociations()
    End Sub

    ''' <summary>
    ''' DirectCast throws InvalidCastException when the argument is not a StypeTransferObject.
    ''' </summary>
    Protected Overridable Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        Me.NewTargetObjectToTransfer = DirectCast(aTransferObject, StypeTransferObject).NewTargetObjectToTransfer
    End Sub
    Protected Overrides Property GetAssociationsInvoked As Boolean

    Protected Overrides ReadOnly Property TargetObjectRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvStype)
        Get
            Return Me.TargetUnitOfWork.SpecificationTypeRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As RnD.Model.Repo.Interfaces.IRepository(Of RndvStypeHs)
        Get
            Return Me.TargetUnitOfWork.SpecificationTypeHistoryRepository
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Specification types have no lifecycle, so there is nothing to do here.
    ''' </summary>
    Protected Overrides Sub OperationalLifecycleExists()

    End Sub
    ''' <summary>
    ''' Language entities are copied only after the base hook has run on the newly created target.
    ''' </summary>
    Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvStype)
        MyBase.AfterObjectIsCreated(aDestinationObject)
        Me.TransferLanguageEntities(Me.ObjectFromSourceDB, aDestinationObject)
    End Sub
    Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvStype)
        MyBase.AfterObjectIsUpdated(aDestinationObject)
        Me.UpdateLanguageEntities(Me.ObjectFromSourceDB, aDestinationObject)
    End Sub
    ''' <summary>
    ''' Does nothing unless CheckIfModified is True. For example, a changed SHORT_DESC makes
    ''' CheckIfModified False, so no field is touched here.
    ''' </summary>
    Protected Overrides Sub UpdateTargetObject()
        If Me.CheckIfModified Then
            If (NewTargetObjectToTransfer Is Nothing) Then
                NewTargetObjectToTransfer = ObjectFromTargetDB
            End If
            Me.NewTargetObjectToTransfer.DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION
            Me.NewTargetObjectToTransfer.LAST_MODIFIED = Me.ObjectFromSourceDB.LAST_MODIFIED
            Me.NewTargetObjectToTransfer.RELEVANT_TO_REG_ROLLUP = Me.ObjectFromSourceDB.RELEVANT_TO_REG_ROLLUP
        End If
    End Sub
    ''' <summary>
    ''' Keeps the key of an existing entity, used when a staged target object already exists.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvStype, aSourceEntity As RndvStype)
        aTargetEntity.STYPE = aSourceEntity.STYPE
    End Sub
    ''' <summary>
    ''' Assigns a freshly drawn sequence value as the key of a new target row.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvStype, aID As Decimal)
        aTargetEntity.STYPE = aID
    End Sub
    ''' <summary>
    ''' Copies scalar columns only; related rows such as language entities are moved separately in
    ''' AfterObjectIsCreated.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvStype
        Return New RndvStype() With
            {
                .STYPE = Me.ObjectFromSourceDB.STYPE,
                .STYPE_VALUE = Me.ObjectFromSourceDB.STYPE_VALUE,
                .DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION,
                .EFFECTIVE_FROM = Me.ObjectFromSourceDB.EFFECTIVE_FROM,
                .EFFECTIVE_TILL = Me.ObjectFromSourceDB.EFFECTIVE_TILL,
                .LOG_HS = Me.ObjectFromSourceDB.LOG_HS,
                .ALLOW_MODIFY = Me.ObjectFromSourceDB.ALLOW_MODIFY,
                .ACTIVE = Me.ObjectFromSourceDB.ACTIVE,
                .LC = Me.ObjectFromSourceDB.LC,
                .LC_VERSION = Me.ObjectFromSourceDB.LC_VERSION,
                .SS = Me.ObjectFromSourceDB.SS,
                .TRANSFERRED = Me.ObjectFromSourceDB.TRANSFERRED,
                .LAST_MODIFIED = Me.ObjectFromSourceDB.LAST_MODIFIED,
                .RELEVANT_TO_REG_ROLLUP = Me.ObjectFromSourceDB.RELEVANT_TO_REG_ROLLUP
                }
    End Function

    Protected Overridable Sub TransferRelatedData()
    End Sub
    ''' <summary>
    ''' The history row points at the target key and records a fixed transfer description as WHAT.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvStype, aTargetHistoryEntity As RndvStypeHs)
        aTargetHistoryEntity.STYPE = aTargetEntity.STYPE
        aTargetHistoryEntity.WHAT = RnD.Common.Enums.What.SpecificationTypeTransferred.GetDescription()
    End Sub

    ''' <summary>
    ''' Source approvals are selected by the source STYPE, and each one needs a status that resolves
    ''' on the target. The first unresolved status throws, and approvals already passed to Create
    ''' before it are not undone here.
    ''' </summary>
    Private Sub TransferStypeApprovalAssociations()
        Dim stypeApprovalsQuery = Me.SourceUnitOfWork.SpecificationTypeApprovalsRepository.Read()
        Dim stypeApprovals As List(Of RndvStypeApproval) = stypeApprovalsQuery.Where(Function(x) x.STYPE = Me.ObjectFromSourceDB.STYPE).ToList()

        If Not stypeApprovals Is Nothing AndAlso stypeApprovals.Count > 0 Then
            For Each stypeApproval As RndvStypeApproval In stypeApprovals
                Dim targetStatus As RndvSs = SyncCommon.ResolveTargetStatus(Me.SourceUnitOfWork,
                                                                            Me.TargetUnitOfWork,
                                                                            stypeApproval.SS)
                If Not targetStatus Is Nothing Then
                    Me.TransferStypeApprovalAssociation(stypeApproval, targetStatus.SS)
                Else
                    Logger.Instance.ErrorFormat($"{Me.SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Status with id = {stypeApproval.SS} does not exist on the target database.")
                    Throw New Exceptions.SynchronizationException($"{Me.SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Status with id = {stypeApproval.SS} does not exist on the target database.")
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Checks if the approver user or user profile from the object from the source database, exists in the target database.
    ''' </summary>
    Private Sub TransferStypeApprovalAssociation(aStypeApprovalFromSource As RndvStypeApproval, aStatusIdFromTarget As Decimal)

        ' Only one approver kind is mapped: when APPROVER_US has a value, APPROVER_UP is ignored.
        ' A name that cannot be found leaves the target id as Nothing, and the approval is still
        ' created.
        Dim approverUsEntity = String.Empty
        Dim approverUpEntity = String.Empty
        Dim approverUsFromTarget As Decimal?
        Dim approverUpFromTarget As Decimal?

        If aStypeApprovalFromSource.APPROVER_US.HasValue Then
            approverUsEntity = Me.SyncCommon.GetUserName(Me.SourceUnitOfWork, aStypeApprovalFromSource.APPROVER_US.Value)
            If Not String.IsNullOrEmpty(approverUsEntity) Then
                approverUsFromTarget = Me.GetUserIdFromTarget(approverUsEntity)
                If Not approverUsFromTarget.HasValue Then
                    Logger.Instance.ErrorFormat($"Invalid user. Username '{approverUsEntity}' does not exist in the target database.")
                End If
            End If
        ElseIf aStypeApprovalFromSource.APPROVER_UP.HasValue Then
            approverUpEntity = Me.SyncCommon.GetUserProfileDescription(Me.SourceUnitOfWork, aStypeApprovalFromSource.APPROVER_UP.Value)
            If Not String.IsNullOrEmpty(approverUpEntity) Then
                approverUpFromTarget = Me.GetUserProfileIdFromTarget(approverUpEntity)

                If Not approverUpFromTarget.HasValue Then
                    Logger.Instance.ErrorFormat($"Invalid user profile. The user profile with description '{approverUpEntity}' does not exist in the target database.")
                End If

                ' The target profile must hold at least COUNT_UP users. For example, COUNT_UP 3
                ' against 2 target users throws, while 3 or more users pass.
                If aStypeApprovalFromSource.COUNT_UP.HasValue AndAlso approverUpFromTarget.HasValue Then
                    Dim usersCountFromTarget As Integer = SyncCommon.GetUserProfileUsersCount(Me.TargetUnitOfWork, approverUpFromTarget.Value)
                    If usersCountFromTarget < aStypeApprovalFromSource.COUNT_UP.Value Then
                        Logger.Instance.ErrorFormat($"The approvers count ""{aStypeApprovalFromSource.COUNT_UP.Value}"" on the Specification Type ""{Me.ObjectFromSourceDB.STYPE_VALUE}"" in the source database is greater than the User profile's ""{approverUpEntity}"" users count ""{usersCountFromTarget}"" in the target database")
                        Throw New Exceptions.SynchronizationException($"The approvers count ""{aStypeApprovalFromSource.COUNT_UP.Value}"" on the Specification Type ""{Me.ObjectFromSourceDB.STYPE_VALUE}"" in the source database is greater than the User profile's ""{approverUpEntity}"" users count ""{usersCountFromTarget}"" in the target database")
                    End If
                End If
            End If
        End If
        ' STYPE comes from NewTargetObjectToTransfer, so this needs the target object's key to be
        ' set already. SEQ and COUNT_UP are copied unchanged.
        Dim stypeApprovalToCreate As RndvStypeApproval = New RndvStypeApproval() With {
            .STYPE = Me.NewTargetObjectToTransfer.STYPE,
            .SEQ = aStypeApprovalFromSource.SEQ,
            .APPROVER_UP = approverUpFromTarget,
            .APPROVER_US = approverUsFromTarget,
            .SS = aStatusIdFromTarget,
            .COUNT_UP = aStypeApprovalFromSource.COUNT_UP
        }
        Me.TargetUnitOfWork.SpecificationTypeApprovalsRepository.Create(stypeApprovalToCreate)
    End Sub
    ''' <summary>
    ''' Returns the UP of the first target profile whose DESCRIPTION equals the given text, or
    ''' Nothing when none matches.
    ''' </summary>
    Private Function GetUserProfileIdFromTarget(aUserProfileDescription As String) As Decimal?
        Dim userProfileFromTarget As RndvUp = Me.TargetUnitOfWork.
            UserProfileRepository.Read().
            FirstOrDefault(Function(x) x.DESCRIPTION.Equals(aUserProfileDescription))
        If Not userProfileFromTarget Is Nothing Then
            Return userProfileFromTarget.UP
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns the US of the first target user whose USERNAME equals the given name, or Nothing
    ''' when none matches.
    ''' </summary>
    Private Function GetUserIdFromTarget(aUsername As String) As Decimal?
        Dim userFromTarget As RndvUs = Me.TargetUnitOfWork.
            UserRepository.Read().
            FirstOrDefault(Function(x) x.USERNAME.Equals(aUsername))
        If Not userFromTarget Is Nothing Then
            Return userFromTarget.US
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Runs only when a target row was loaded, and deletes every approval keyed by that row's
    ''' STYPE. A type being created has no rows to delete.
    ''' </summary>
    Private Sub RemoveStypeApprovalAssociationsFromTarget()
        If Not Me.ObjectFromTargetDB Is Nothing Then
            Dim stypeApprovals As List(Of RndvStypeApproval)

            Dim stypeApprovalsQuery = Me.TargetUnitOfWork.SpecificationTypeApprovalsRepository.Read()
            stypeApprovals = stypeApprovalsQuery.Where(Function(x) x.STYPE = Me.ObjectFromTargetDB.STYPE).ToList()

            If Not stypeApprovals Is Nothing AndAlso stypeApprovals.Count > 0 Then
                For Each stypeApproval In stypeApprovals
                    Me.TargetUnitOfWork.SpecificationTypeApprovalsRepository.Delete(stypeApproval)
                Next
            End If
        End If
    End Sub

End Class
End Namespace
