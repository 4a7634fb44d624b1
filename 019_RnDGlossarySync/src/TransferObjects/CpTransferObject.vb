' Synchronises a component (RndvCp) between a source and a target database by filling in the hooks
' of GenericTransferObject, which drives the create-or-update flow. A new target row starts as a
' copy of the source row holding CP and SHORT_DESC, and then takes a fresh CP from the target
' sequence before it is created. A component counts as modified only when its short description
' differs between the two databases.
Option Explicit On
Option Strict On

Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.Repo.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Model.Repo.EF.UnitOfWork

Namespace TransferObjects
    Public Class CpTransferObject
        Inherits GenericTransferObject(Of RndvCp)

        Protected Overrides Property GetAssociationsInvoked As Boolean
        ''' <summary>
        ''' Components are written through the target unit of work's ComponentRepository, and the
        ''' base Transfer sends its Create and Update calls here.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvCp)
            Get
                Return TargetUnitOfWork.ComponentRepository
            End Get
        End Property

        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            GetAssociationsInvoked = False
        End Sub

        ''' <summary>
        ''' Builds the sync descriptor from an already loaded entity, so the base class later finds
        ''' the source and target rows by this entity's SHORT_DESC.
        ''' </summary>
        Public Sub New(ByVal aEntity As RndvCp, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Component}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
            GetAssociationsInvoked = False
        End Sub


        ''' <summary>
        ''' Copies only CP and SHORT_DESC; Transfer then replaces CP through
        ''' SetPropertiesOnCopiedTargetObject, so the source key does not reach the target row.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvCp
            Return New RndvCp() With {
                    .CP = ObjectFromSourceDB.CP,
                    .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC
                }
        End Function

        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvCp, ByVal aSourceEntity As RndvCp)
            aTargetEntity.CP = aSourceEntity.CP
        End Sub

        Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvCp, ByVal aID As Decimal)
            aTargetEntity.CP = aID
        End Sub

        ''' <summary>
        ''' Runs in Transfer between the shallow copy and Create, so a new target row is keyed by
        ''' the target database's own sequence rather than by the source CP.
        ''' </summary>
        Protected Overrides Sub SetPropertiesOnCopiedTargetObject(ByVal aDestinationObject As RndvCp)
            aDestinationObject.CP = TargetUnitOfWork.GetSequence(Of RndvCp)()
        End Sub

#Region "Check if modified"
        Protected Overrides Function CheckIfModified() As Boolean
            Dim modified As Boolean = False
            modified = CheckCpDifferences()
            Return modified
        End Function

        Protected Overridable Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, CpTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overridable Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            Return Nothing

        End Function

        Protected Overridable Sub TransferAssociations()
        End Sub

        Protected Overridable Sub TransferRelatedData()
        End Sub

#End Region

        ''' <summary>
        ''' Copies the description only; the target's CP stays the key from the target sequence.
        ''' </summary>
        Protected Sub UpdateTargetObject(ByRef aRndvCpToUpdate As RndvCp)
            aRndvCpToUpdate.SHORT_DESC = ObjectFromSourceDB.SHORT_DESC

        End Sub


        ''' <summary>
        ''' True when the two rows' short descriptions differ. Both rows must be loaded, which the
        ''' base CheckIfMustBeTransfered ensures by returning early when either is missing.
        ''' </summary>
        Private Function CheckCpDifferences() As Boolean
            Dim updated As Boolean = False
            updated = ObjectFromTargetDB.SHORT_DESC <> ObjectFromSourceDB.SHORT_DESC

            Return updated
        End Function
    End Class
End Namespace
