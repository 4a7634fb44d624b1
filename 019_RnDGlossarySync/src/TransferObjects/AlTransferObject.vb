' Specialises the unversioned transfer flow for allergen entities and their history rows, routing
' the base class to the target allergen repositories. A create copies every source column and then
' assigns the AL key. An update copies only DESCRIPTION and LAST_MODIFIED, and only when
' CheckIfModified reports a change. Language entities follow the allergen after each create or
' update. The association and related-data hooks do nothing, so an allergen transfers by itself.
#Region "Imports"

Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Glossary.Sync.Extensions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

#End Region

Namespace TransferObjects

    Public Class AlTransferObject
        Inherits GenericTransferObjectWithoutVersioning(Of RndvAl, RndvAlHs)

#Region "Constructors"

        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Identity for the DTO comes only from the entity's SHORT_DESC and the Allergen type.
        ''' </summary>
        Public Sub New(ByVal aEntity As RndvAl, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.Allergen}, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Properties"

        Protected Overridable Property ReferencedData As New List(Of ITransferObject)

        Protected Overrides Property GetAssociationsInvoked As Boolean = False

        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvAl)
            Get
                Return TargetUnitOfWork.AllergenRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvAlHs)
            Get
                Return TargetUnitOfWork.AllergenHistoryRepository
            End Get
        End Property

#End Region

#Region "Protected Methods"


        ''' <summary>
        ''' Returns Nothing rather than an empty list, so callers must handle a null result.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            Return Nothing
        End Function

        Protected Overrides Sub TransferAssociations()
        End Sub

        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            ' DirectCast throws if the argument is not an AlTransferObject. Otherwise it adopts
            ' that instance's pending target object.
            Me.NewTargetObjectToTransfer = DirectCast(aTransferObject, AlTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub OperationalLifecycleExists()
        End Sub

        ''' <summary>
        ''' Base processing runs first, so language entities are transferred against the allergen
        ''' that now carries its assigned AL key.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvAl)
            MyBase.AfterObjectIsCreated(aDestinationObject)
            TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub

        Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvAl)
            MyBase.AfterObjectIsUpdated(aDestinationObject)
            UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub


        ''' <summary>
        ''' Repeats the CheckIfModified test. When it is False, the target is left unchanged,
        ''' although Transfer still sets TRANSFERRED and calls Update. Example: equal timestamps
        ''' mean DESCRIPTION is not copied.
        ''' </summary>
        Protected Overrides Sub UpdateTargetObject()

            If CheckIfModified() Then
                ' This guard makes the method usable even if NewTargetObjectToTransfer was never
                ' assigned.
                If NewTargetObjectToTransfer Is Nothing Then 'object will be updating only
                    Me.NewTargetObjectToTransfer = Me.ObjectFromTargetDB
                End If

                NewTargetObjectToTransfer.DESCRIPTION = ObjectFromSourceDB.DESCRIPTION

                NewTargetObjectToTransfer.LAST_MODIFIED = ObjectFromSourceDB.LAST_MODIFIED
            End If

        End Sub

        ''' <summary>
        ''' Used when a local target object exists, so the new copy takes over that object's AL key.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvAl, aSourceEntity As RndvAl)
            aTargetEntity.AL = aSourceEntity.AL
        End Sub

        ''' <summary>
        ''' Used with the value from the target sequence for a newly created allergen.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvAl, aID As Decimal)
            aTargetEntity.AL = aID
        End Sub

        ''' <summary>
        ''' Copies scalar columns only. TRANSFERRED is later overwritten with Yes, and LC,
        ''' LC_VERSION and SS are remapped by the base before Create.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvAl

            Return New RndvAl With {
                .AL = ObjectFromSourceDB.AL,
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
        End Sub


        ''' <summary>
        ''' Links the history row to the allergen's AL key and sets WHAT to the description text of
        ''' the AllergenTransferred value.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvAl, aTargetHistoryEntity As RndvAlHs)
            aTargetHistoryEntity.AL = aTargetEntity.AL
            aTargetHistoryEntity.WHAT = What.AllergenTransferred.GetDescription()
        End Sub


#End Region


    End Class
End Namespace
