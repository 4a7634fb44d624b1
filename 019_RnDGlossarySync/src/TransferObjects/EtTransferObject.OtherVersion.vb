' Copies an event template from the source unit of work into the target one, building on a generic
' versioned transfer base that also keeps history rows. GetReferencedData wraps the referenced
' info profile as an IpTransferObject, and GetAssociatedTransferObjects wraps each distinct
' associated attribute as an AuTransferObject. The target entities of these objects are read
' later. SetSpecificEntityProperties swaps in the info profile's target id, and
' TransferAssociations recreates the template-attribute rows using the attributes' target ids and
' versions. GetAssociatedTransferObjects must run before TransferAssociations, which throws
' otherwise.
#Region "Imports"

Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Imports ITransferObject = RnD.Glossary.Sync.Interfaces.ITransferObject

#End Region

Namespace TransferObjects
Public Class EtTransferObject
    Inherits GenericTransferObjectWithversioning(Of RndvEt, RndvEtHs)

#Region "Properties"
    ''' <summary>
    ''' Set only by GetAssociatedTransferObjects and checked by TransferAssociations, which refuses
    ''' to run while it is False.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean

    ''' <summary>
    ''' Filled by GetAssociatedAttributes with one AuTransferObject per distinct attribute.
    ''' TransferAssociations iterates it as AuTransferObject, so an element of any other type would
    ''' fail the loop's cast.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)()
    ''' <summary>
    ''' Stays Nothing when the template references no info profile. Otherwise it holds an
    ''' IpTransferObject, which SetSpecificEntityProperties casts to read the target IP id.
    ''' </summary>
    Protected Property ReferencedInfoProfile As ITransferObject
    ''' <summary>
    ''' Appended to on each GetReferencedData call and never cleared by this class, so calling that
    ''' method again adds the info profile again.
    ''' </summary>
    Protected Overridable Property ReferencedData As List(Of ITransferObject) = New List(Of ITransferObject)()

    ''' <summary>
    ''' Supplies the target unit of work's event template repository to the base.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectRepository() As IRepository(Of RndvEt)
        Get
            Return TargetUnitOfWork.EventTemplateRepository
        End Get
    End Property
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository() As IRepository(Of RndvEtHs)
        Get
            Return TargetUnitOfWork.EventTemplateHistoryRepository
        End Get
    End Property
#End Region

#Region "Ctors"
    Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub
    Public Sub New(aEntity As RndvEt, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        ' Builds the sync DTO from the entity itself, using its short description, its version and
        ' the EventTemplate object type.
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.EventTemplate, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub
    ''' <summary>
    ''' Only the property initializers run here; no units of work or helpers reach the base.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Copies the template's key and version onto its history row and tags the row as an event
    ''' template synchronization.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvEt, aTargetHistoryEntity As RndvEtHs)
        aTargetHistoryEntity.ET = aTargetEntity.ET
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.EventTemplateSynchronization.GetDescription()
    End Sub
    ''' <summary>
    ''' Reads the access-rights rows that match both the template id and the version. When none
    ''' match, EventDetails becomes an empty array rather than Nothing.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(aSourceEntity As RndvEt)
        Dim lAccessRights As New List(Of CustomKeyValuePair(Of String, Object))()
        Dim lEtAcList = SourceUnitOfWork.EventTemplateAccessRights.Read() _
                                         .Where(Function(x) x.ET = aSourceEntity.ET AndAlso x.VERSION = aSourceEntity.VERSION)
        If lEtAcList IsNot Nothing AndAlso lEtAcList.Count() > 0 Then
            lAccessRights = GetAccessRightsFromList(lEtAcList)
        End If
        EventDetails = lAccessRights.ToArray()
    End Sub

    ''' <summary>
    ''' Resolves the info profile first, so ReferencedInfoProfile is current before it is added. A
    ''' template without a profile yields the list unchanged, which is empty on a first call.
    ''' </summary>
    Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
        GetReferencedInfoProfile()

        If Not (ReferencedInfoProfile Is Nothing) Then
            ReferencedData.Add(ReferencedInfoProfile)
        End If
        Return ReferencedData
    End Function

    Protected Overrides Sub OperationalLifecycleExists()
        'Operational Lifecycle only exists for Event Object
    End Sub

    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aTransferObject As RndvEt)
        'OperationalLifecycle only Exists for Event Object
    End Sub

    ''' <summary>
    ''' Keeps the source id. EV_IP is replaced by the id of the info profile's target copy, so that
    ''' profile's NewTargetObjectToTransfer must already be set. Without a referenced profile, EV_IP
    ''' keeps whatever the target entity already holds.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvEt, ByVal aSourceEntity As RndvEt)
        aTargetEntity.ET = aSourceEntity.ET
        If Not ReferencedInfoProfile Is Nothing Then
            aTargetEntity.EV_IP = DirectCast(ReferencedInfoProfile, IpTransferObject).NewTargetObjectToTransfer.IP
        End If
    End Sub

    ''' <summary>
    ''' Takes the template id from aID instead of from a source entity; the EV_IP mapping is the
    ''' same as in the other overload.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvEt, ByVal aID As Decimal)
        aTargetEntity.ET = aID
        If Not ReferencedInfoProfile Is Nothing Then
            aTargetEntity.EV_IP = DirectCast(ReferencedInfoProfile, IpTransferObject).NewTargetObjectToTransfer.IP
        End If
    End Sub
    ''' <summary>
    ''' Adopts another EtTransferObject's target entity. Any other argument type makes DirectCast
    ''' throw InvalidCastException.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        Me.NewTargetObjectToTransfer = DirectCast(aTransferObject, EtTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' Throws SynchronizationException unless GetAssociatedTransferObjects ran first. Otherwise
    ''' AssociatedAttributes would be empty and no association rows would be written, with no error
    ''' raised.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        If GetAssociationsInvoked = False Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If

        For Each lAuTransferObject As AuTransferObject In AssociatedAttributes
            TransferEtAuAssociation(lAuTransferObject)
        Next

    End Sub
    Protected Overrides Sub TransferRelatedData()
    End Sub

    ''' <summary>
    ''' Copies scalar columns only; navigation collections such as RndvEtAu are not carried into the
    ''' copy.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvEt
        Return New RndvEt() With {
            .ET = ObjectFromSourceDB.ET,
            .VERSION = ObjectFromSourceDB.VERSION,
            .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
            .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
            .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
            .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
            .EV_IP = ObjectFromSourceDB.EV_IP,
            .EV_IP_VERSION = ObjectFromSourceDB.EV_IP_VERSION,
            .LC = ObjectFromSourceDB.LC,
            .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
            .SS = ObjectFromSourceDB.SS,
            .ACTIVE = ObjectFromSourceDB.ACTIVE,
            .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
            .LOG_HS = ObjectFromSourceDB.LOG_HS,
            .SCHEV_LC = ObjectFromSourceDB.SCHEV_LC,
            .SCHEV_LC_VERSION = ObjectFromSourceDB.SCHEV_LC_VERSION,
            .COLOR = ObjectFromSourceDB.COLOR,
            .UNIQUE_ID = ObjectFromSourceDB.UNIQUE_ID,
            .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
        }

    End Function

    ''' <summary>
    ''' Adds the attribute transfer objects to the base's association list, then sets the flag that
    ''' TransferAssociations checks.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        GetAssociatedAttributes()
        AssociatedTransferObjects.AddRange(AssociatedAttributes)
        GetAssociationsInvoked = True
        Return AssociatedTransferObjects
    End Function

    Private Sub GetAssociatedAttributes()
        Dim lAuses As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()
        For Each lRndvAu As RndvAu In lAuses
            AssociatedAttributes.Add(New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' Resolves each association row to its attribute definition. The comparer collapses rows that
    ''' resolve to equal attributes, so one AuTransferObject serves all of them and
    ''' TransferEtAuAssociation copies their rows together.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
        Dim relatedAus As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
        For Each lRndvEtAu As RndvEtAu In ObjectFromSourceDB.RndvEtAu
            Dim lAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvEtAu.AU, lRndvEtAu.AU_VERSION)
            relatedAus.Add(lAu)
        Next
        Return relatedAus
    End Function

    Private Sub GetReferencedInfoProfile()
        ' EV_IP_VERSION picks the lookup. A positive value means that exact version, and a
        ' negative value means the active version. A value of zero, or an EV_IP of zero or less,
        ' means no profile. For example, EV_IP 12 with version 3 reads profile 12 version 3, while
        ' version -1 reads the active profile 12.
        If ObjectFromSourceDB.EV_IP > 0 AndAlso ObjectFromSourceDB.EV_IP_VERSION <> 0 Then
            Dim lIp As RndvIp
            If ObjectFromSourceDB.EV_IP_VERSION > 0 Then
                lIp = SourceUnitOfWork.InfoProfileRepository.Read().Where(Function(x) x.IP = ObjectFromSourceDB.EV_IP And x.VERSION = ObjectFromSourceDB.EV_IP_VERSION).FirstOrDefault()
            Else
                lIp = SourceUnitOfWork.InfoProfileRepository.Read().Where(Function(x) x.IP = ObjectFromSourceDB.EV_IP And x.ACTIVE = NullableBool.True).FirstOrDefault()
            End If

            ' A referenced profile that is missing from the source is logged and then aborts the
            ' transfer with SynchronizationException.
            If Not lIp Is Nothing Then
                ReferencedInfoProfile = New IpTransferObject(lIp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
            Else
                Logger.Instance.ErrorFormat("The referenced info profile with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.EV_IP, SourceSyncObjectDTO.GetIdentityInformation)
                Throw New SynchronizationException("The referenced info profile with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.EV_IP.ToString(), SourceSyncObjectDTO.GetIdentityInformation)
            End If
        End If
    End Sub

    Private Sub TransferEtAuAssociation(lAuTransferObject As AuTransferObject)
        ' Picks every association row of this template version for the attribute. Several rows
        ' with the same AU but different AUSEQ therefore each get a target copy.
        Dim lEtAuWithVersionOfSourceObject As List(Of RndvEtAu) = ObjectFromSourceDB.RndvEtAu.Where(Function(x) x.AU = lAuTransferObject.ObjectFromSourceDB.AU AndAlso
        x.ET = ObjectFromSourceDB.ET AndAlso
        x.VERSION = ObjectFromSourceDB.VERSION).ToList()

        If Not lEtAuWithVersionOfSourceObject Is Nothing AndAlso lEtAuWithVersionOfSourceObject.Count > 0 Then
            For Each lEtAu As RndvEtAu In lEtAuWithVersionOfSourceObject
                ' An AU_VERSION of -1 stays -1. Any other value is replaced by the target
                ' attribute's version: for example, source AU_VERSION 2 with the attribute written
                ' as version 5 gives 5. IIf returns Object, hence the invariant-culture
                ' conversion.
                Dim lCorrectAuVersion As Decimal = Convert.ToDecimal(IIf(lEtAu.AU_VERSION = -1, -1, lAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                Dim lNewEtAuInTarget As New RndvEtAu() With {
                        .ET = NewTargetObjectToTransfer.ET,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = lAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lCorrectAuVersion,
                        .AUSEQ = lEtAu.AUSEQ,
                        .VALUE = lEtAu.VALUE
                }
                ' The row points at the target template's id and version and at the target
                ' attribute, so both target entities must exist first. The source row's language
                ' entities are then copied onto the new row.
                TargetUnitOfWork.EventTemplateAttributesRepository.Create(lNewEtAuInTarget)
                TransferLanguageEntities(lEtAu, lNewEtAuInTarget)
            Next
        End If
    End Sub

#End Region
End Class
End Namespace
