Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

''' <summary>
''' Transfers a lifecycle type without history. The request class whose RT_CL equals the type's
''' LCTYPE_VALUE is checked and transferred along with it.
''' </summary>
Public Class LcTypeTransferObject
    Inherits GenericTransferObjectWithoutHistory(Of RndvLcType)

#Region "Constructors"

    Sub New(aSourceSyncObjectDTO As SyncObjectDTO,
            aSourceUoW As IUnitOfWork,
            aTargetUoW As IUnitOfWork,
            aSyncCommon As ISyncCommon,
            aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub

    Sub New(aEntity As RndvLcType,
            aSourceUoW As IUnitOfWork,
            aTargetUoW As IUnitOfWork,
            aSyncCommon As ISyncCommon,
            aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.LCTYPE_VALUE, .Type = ObjectType.LifeCycleType}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
    End Sub

    Sub New()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Checks if the object is transferable in general.
    ''' </summary>
    Public Overrides Sub CheckTransferability()
        ' Base checks run first. The request class check below runs only if they do not throw.
        MyBase.CheckTransferability()

        ' The request class is matched by LCTYPE_VALUE, not by the numeric LCTYPE.
        Dim rRtClFromSourceDB As RndvRtCl = SourceUnitOfWork.RequestTypeClass.Read().FirstOrDefault(
            Function(x) x.RT_CL = ObjectFromSourceDB.LCTYPE_VALUE)

        ' A missing source request class is not rejected here. TransferRtCl throws for it later.
        If rRtClFromSourceDB IsNot Nothing Then
            Dim rRtClFromTargetDB As RndvRtCl = TargetUnitOfWork.RequestTypeClass.Read().FirstOrDefault(
                Function(x) x.RT_CL = ObjectFromSourceDB.LCTYPE_VALUE)

            ' In case the RtCl from the source database does already exist in the target database,
            ' it must be a transferred object.
            If rRtClFromTargetDB IsNot Nothing Then
                ' Any TRANSFERRED value other than fTrue rejects the whole lifecycle type,
                ' including an unset value.
                If rRtClFromTargetDB.TRANSFERRED <> NullableBool.True Then
                    Dim rSyncObjectDTO As New SyncObjectDTO With {.ShortDescription = rRtClFromSourceDB.RT_CL, .Type = ObjectType.RequestTemplateClass}
                    Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.",
                                                rSyncObjectDTO.GetIdentityInformation())
                    Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.",
                                                    rSyncObjectDTO.GetIdentityInformation())
                End If
            End If
        End If
    End Sub

    Protected Overrides Property GetAssociationsInvoked As Boolean = False

    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvLcType)
        Get
            Return TargetUnitOfWork.LifeCycleTypeRepository
        End Get
    End Property

    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        Return Nothing
    End Function
    Protected Overrides Sub TransferAssociations()
    End Sub

    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = CType(aTransferObject, LcTypeTransferObject).NewTargetObjectToTransfer
    End Sub

    Protected Overrides Sub OperationalLifecycleExists()
    End Sub

    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLcType, aSourceEntity As RndvLcType)
        aTargetEntity.LCTYPE = aSourceEntity.LCTYPE
    End Sub

    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvLcType, aID As Decimal)
        aTargetEntity.LCTYPE = aID
    End Sub

    Protected Overrides Function GetSourceObjectShallowCopy() As RndvLcType
        Return New RndvLcType With {.LCTYPE = ObjectFromSourceDB.LCTYPE,
                                    .LCTYPE_VALUE = ObjectFromSourceDB.LCTYPE_VALUE,
                                    .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED}
    End Function

    Protected Overrides Sub TransferRelatedData()

        ' Transfer the RtCl of the LcType
        TransferRtCl()
    End Sub

    ''' <summary>
    ''' Checks if the object is modified in source database compared to the target database.
    ''' </summary>
    ''' <returns>The boolean result of the operation.</returns>
    Protected Overrides Function CheckIfModified() As Boolean

        ' Only the request class decides whether anything changed. The lifecycle type's own
        ' columns are never compared.
        Dim rRtClFromSourceDB As RndvRtCl = SourceUnitOfWork.RequestTypeClass.Read().FirstOrDefault(
            Function(x) x.RT_CL = ObjectFromSourceDB.LCTYPE_VALUE)

        If rRtClFromSourceDB IsNot Nothing Then
            Dim rRtClFromTargetDB As RndvRtCl = TargetUnitOfWork.RequestTypeClass.Read().FirstOrDefault(
                Function(x) x.RT_CL = ObjectFromSourceDB.LCTYPE_VALUE)

            ' Returns False when either request class is missing or either LAST_MODIFIED is
            ' Nothing.
            If rRtClFromTargetDB IsNot Nothing Then
                If rRtClFromSourceDB.LAST_MODIFIED IsNot Nothing AndAlso
                    rRtClFromTargetDB.LAST_MODIFIED IsNot Nothing Then
                    Dim rLastModifiedCompareResult As Integer = DateTimeOffset.Compare(rRtClFromSourceDB.LAST_MODIFIED.Value,
                                                                                       rRtClFromTargetDB.LAST_MODIFIED.Value)
                    ' Any difference counts, in either direction. Source 10:00 against target
                    ' 09:00 compares to 1, and the reverse to -1; both are modified. A target that
                    ' is not transferred yields False here instead of an error.
                    Return (rRtClFromTargetDB.TRANSFERRED = NullableBool.True AndAlso
                            rLastModifiedCompareResult <> 0)
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Transfer the RtCl related to the LcType object.
    ''' </summary>
    Private Sub TransferRtCl()
        ' NOTE: Since the database contains already the RtCl, which refers to the LcType, no additional transfer is needed.
        '       However, for safety measures we have implemented this additional method which handles the reverse usecase,
        '       where in a run with the DataLoadService the production database will be rebuild and then the RtCls are
        '       surely missing

        ' Get RtCl from the source database
        Dim rRtClFromSource As RndvRtCl = SourceUnitOfWork.RequestTypeClass.Read().FirstOrDefault(
            Function(x) x.RT_CL = ObjectFromSourceDB.LCTYPE_VALUE)

        ' The request class must exist in the source database, otherwise the lifecycle type
        ' transfer is aborted.
        If rRtClFromSource IsNot Nothing Then
            ' Get RtCl from the target database
            Dim rRtClFromTargetDB As RndvRtCl = TargetUnitOfWork.RequestTypeClass.Read().FirstOrDefault(
                Function(x) x.RT_CL = rRtClFromSource.RT_CL)

            If rRtClFromTargetDB Is Nothing Then
                CreateNewRtClInTargetDB(rRtClFromSource)
            Else
                ' The RtCl already exists in the target database, therefore it will be updated there.
                UpdateRtClInTargetDB(rRtClFromSource, rRtClFromTargetDB)
            End If
        Else
            ' In the case the referenced RtCl doesn't exist in the source database - log an error and do not transfer the LcType.
            Logger.Instance.Error(String.Format("The referenced request class with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.LCTYPE_VALUE, SourceSyncObjectDTO.GetIdentityInformation))
            Throw New SynchronizationException("The referenced request class with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.LCTYPE_VALUE, SourceSyncObjectDTO.GetIdentityInformation)
        End If
    End Sub

    ''' <summary>
    ''' Creates a new RtCl in the target database with the data from the RtCl in the source database.
    ''' </summary>
    ''' <param name="aRtClFromSource">The RtCl from source database.</param>
    Private Sub CreateNewRtClInTargetDB(aRtClFromSource As RndvRtCl)
        Dim rRtClToCreate As New RndvRtCl()

        rRtClToCreate.RT_CL = aRtClFromSource.RT_CL
        rRtClToCreate.DESCRIPTION = aRtClFromSource.DESCRIPTION
        rRtClToCreate.LAST_MODIFIED = aRtClFromSource.LAST_MODIFIED
        ' Marked as transferred so that later runs pass CheckTransferability and may update this
        ' row.
        rRtClToCreate.TRANSFERRED = NullableBool.True

        ' The row is registered before its translations are copied, so they are attached to the
        ' new target object.
        TargetUnitOfWork.RequestTypeClass.Create(rRtClToCreate)
        TransferLanguageEntities(aRtClFromSource, rRtClToCreate)
    End Sub

    ''' <summary>
    ''' Updates the RtCl in target database with the data from the RtCl in the source database.
    ''' </summary>
    ''' <param name="aRtClFromSource">The RtCl from source database.</param>
    ''' <param name="aRtClFromTarget">The RtCl from target database.</param>
    Private Sub UpdateRtClInTargetDB(aRtClFromSource As RndvRtCl, aRtClFromTarget As RndvRtCl)

        ' If either timestamp is Nothing, nothing is updated. Even a target that is not
        ' transferred is then not reported.
        If aRtClFromSource.LAST_MODIFIED IsNot Nothing AndAlso
            aRtClFromTarget.LAST_MODIFIED IsNot Nothing Then
            Dim rLastModifiedCompareResult As Integer = DateTimeOffset.Compare(aRtClFromSource.LAST_MODIFIED.Value,
                                                                               aRtClFromTarget.LAST_MODIFIED.Value)

            ' CASE: transferred | not modified -> do not update
            ' CASE: transferred |     modified -> do update
            ' CASE: not transferred            -> Error
            If aRtClFromTarget.TRANSFERRED = NullableBool.True Then
                ' Equal timestamps skip the update, even when the descriptions differ.
                If Not (rLastModifiedCompareResult = 0) Then

                    aRtClFromTarget.DESCRIPTION = aRtClFromSource.DESCRIPTION
                    aRtClFromTarget.LAST_MODIFIED = aRtClFromSource.LAST_MODIFIED
                    aRtClFromTarget.TRANSFERRED = NullableBool.True

                    TargetUnitOfWork.RequestTypeClass.Update(aRtClFromTarget)

                    ' Translations are updated only when the request class itself was updated.
                    UpdateLanguageEntities(aRtClFromSource, aRtClFromTarget)
                End If
            Else
                ' A request class that was created directly in the target database is never
                ' overwritten. The transfer stops with an error.
                Dim rSyncObjectDTO As New SyncObjectDTO With {.ShortDescription = aRtClFromTarget.RT_CL, .Type = ObjectType.RequestTemplateClass}
                Logger.Instance.ErrorFormat("{0} is not transferable because target object is not a transferred object.",
                                            rSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("{0} is not transferable because target object is not a transferred object.",
                                                rSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

#End Region

End Class

End Namespace
