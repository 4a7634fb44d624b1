' Transfers one event template from a source database to a target database on top of a generic
' base that handles versioning and history rows. Dependencies are gathered as transfer objects
' before the template is written: GetReferencedData yields the info profile it points to, and
' GetAssociatedTransferObjects yields one attribute transfer object per distinct associated
' attribute. When the entity is populated, EV_IP is rewritten to the info profile's target id.
' TransferAssociations then writes target template-attribute rows from the source rows, mapping
' attribute ids and versions to their target copies. The flag GetAssociationsInvoked enforces that
' associations are gathered before they are transferred.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects

    ''' <summary>
    ''' Each instance covers a single template version, whose source entity is ObjectFromSourceDB
    ''' and whose target entity is NewTargetObjectToTransfer.
    ''' </summary>
    Public Class EtTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvEt, RndvEtHs)

#Region "Fields"


        ''' <summary>
        ''' Becomes True only inside GetAssociatedTransferObjects; TransferAssociations throws while
        ''' it is still False.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Attributes that are associated with the Event Template in the source db.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As List(Of ITransferObject)

        ''' <summary>
        ''' The Information Profile that is referenced by this event template.
        ''' </summary>
        Protected Property ReferencedInfoProfile As ITransferObject


        ''' <summary>
        ''' Receives the info profile transfer object when one exists. It is appended to, not reset,
        ''' on each GetReferencedData call.
        ''' </summary>
        Protected Overridable Property ReferencedData As List(Of ITransferObject)

#End Region

#Region "Properties"


        ''' <summary>
        ''' Points the base at the event template repository of the target unit of work.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvEt)
            Get
                Return TargetUnitOfWork.EventTemplateRepository
            End Get
        End Property

        ''' <summary>
        ''' Points the base at the event template history repository of the target unit of work.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvEtHs)
            Get
                Return TargetUnitOfWork.EventTemplateHistoryRepository
            End Get
        End Property


#End Region

#Region "Constructors"

        Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO,
                       ByVal aSourceUoW As IUnitOfWork,
                       ByVal aTargetUoW As IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon,
                       aStatusModifierApi As IStatusModifierApi,
                       aLanguageEntityTransferer As ILanguageEntityTransferer)

            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)

            ' Each constructor creates both lists itself, so the Add calls elsewhere never meet a
            ' Nothing list.
            AssociatedAttributes = New List(Of ITransferObject)()

            ReferencedData = New List(Of ITransferObject)()
        End Sub


        Public Sub New(ByVal aEntity As RndvEt,
                       ByVal aSourceUoW As IUnitOfWork,
                       ByVal aTargetUoW As IUnitOfWork,
                       ByVal aSyncCommon As ISyncCommon,
                       aStatusModifierApi As IStatusModifierApi,
                       aLanguageEntityTransferer As ILanguageEntityTransferer)

            ' Derives the DTO from the entity: short description, version and the EventTemplate
            ' type, with nothing else filled in.
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.EventTemplate, .Version = aEntity.VERSION},
                       aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)

            AssociatedAttributes = New List(Of ITransferObject)()
            ReferencedData = New List(Of ITransferObject)()
        End Sub
        ''' <summary>
        ''' Calls no base constructor arguments, so only the two lists are ready after construction.
        ''' </summary>
        Public Sub New()

            AssociatedAttributes = New List(Of ITransferObject)()
            ReferencedData = New List(Of ITransferObject)()
        End Sub

#End Region

#Region "Public/Friend Methods"

#End Region

#Region "Protected/Private Methods"
        ''' <summary>
        ''' Stamps the history row with the template's id and version and records the action as an
        ''' event template transfer.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvEt, aTargetHistoryEntity As RndvEtHs)

            aTargetHistoryEntity.ET = aTargetEntity.ET

            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.EventTemplateTransferred.GetDescription()

        End Sub


        ''' <summary>
        ''' The query filters on both ET and VERSION, so rights of other versions of the same
        ''' template are ignored. With no rows, EventDetails ends up as an empty array.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvEt)

            Dim lResult As New List(Of CustomKeyValuePair(Of String, Object))
            Dim lAccessRights As IQueryable(Of RndvEtAc) = SourceUnitOfWork.EventTemplateAccessRights.Read.Where(Function(x) x.ET = aSourceEntity.ET AndAlso x.VERSION = aSourceEntity.VERSION)

            If lAccessRights IsNot Nothing AndAlso lAccessRights.Count() > 0 Then
                lResult = GetAccessRightsFromList(lAccessRights)
            End If

            EventDetails = lResult.ToArray()

        End Sub

        ''' <summary>
        ''' Calls GetReferencedInfoProfile each time, which may throw SynchronizationException when
        ''' the referenced profile is missing from the source.
        ''' </summary>
        Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
            GetReferencedInfoProfile()
            If ReferencedInfoProfile IsNot Nothing Then
                ReferencedData.Add(ReferencedInfoProfile)
            End If

            Return ReferencedData
        End Function
        Protected Overrides Sub OperationalLifecycleExists()


        End Sub
        ''' <summary>
        ''' No operational lifecycle is resolved for event templates, so the entity passed ByRef is
        ''' left unchanged.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aTransferObject As RndvEt)

        End Sub

        ''' <summary>
        ''' Copies the source id and, when a profile is referenced, overwrites EV_IP with the IP of
        ''' the profile's target entity. That entity must already be set on the IpTransferObject, or
        ''' reading .IP fails.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvEt, aSourceEntity As RndvEt)

            aTargetEntity.ET = aSourceEntity.ET

            If Not ReferencedInfoProfile Is Nothing Then

                aTargetEntity.EV_IP = DirectCast(ReferencedInfoProfile, IpTransferObject).NewTargetObjectToTransfer.IP

            End If
        End Sub

        ''' <summary>
        ''' Same mapping as the other overload, except that the template id comes from aID.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvEt, aID As Decimal)

            aTargetEntity.ET = aID

            If Not ReferencedInfoProfile Is Nothing Then

                aTargetEntity.EV_IP = DirectCast(ReferencedInfoProfile, IpTransferObject).NewTargetObjectToTransfer.IP

            End If
        End Sub

        ''' <summary>
        ''' DirectCast requires the argument to be an EtTransferObject; anything else throws
        ''' InvalidCastException.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)

            NewTargetObjectToTransfer = DirectCast(aTransferObject, EtTransferObject).NewTargetObjectToTransfer

        End Sub

        ''' <summary>
        ''' Guards against writing associations before they were collected. Without this check the
        ''' loop would run over an empty list and write nothing.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()

            If Not GetAssociationsInvoked Then

                Common.Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")

            End If

            For Each lAttribute As AuTransferObject In AssociatedAttributes
                TransferEtAuAssociation(lAttribute)
            Next
        End Sub


        Protected Overrides Sub TransferRelatedData()

        End Sub

        ''' <summary>
        ''' Only column values are copied; the RndvEtAu collection and other navigation properties
        ''' stay empty on the copy.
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
        ''' Publishes the attributes through the base's AssociatedTransferObjects list and marks
        ''' associations as collected; the returned list is the base's own.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Wraps every distinct attribute in an AuTransferObject sharing this object's source and
        ''' target units of work and helpers.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim lAssociatedAttributes As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

            For Each lAttribute As RndvAu In lAssociatedAttributes

                AssociatedAttributes.Add(New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))

            Next


        End Sub


#Region "Private methods"

        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)

            ' The comparer decides which attributes count as the same, so two association rows
            ' resolving to equal attributes produce one transfer object.
            Dim lResult As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())

            For Each lEtAu As RndvEtAu In ObjectFromSourceDB.RndvEtAu

                Dim lAttribute As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lEtAu.AU, lEtAu.AU_VERSION)

                lResult.Add(lAttribute)
            Next

            Return lResult
        End Function


        ''' <summary>
        ''' Will figure out the info profile referenced by the event template
        ''' </summary>
        Private Sub GetReferencedInfoProfile()
            Dim newIP As RndvIp
            ' A zero EV_IP_VERSION, or an EV_IP of zero or less, means no profile is looked up and
            ' ReferencedInfoProfile keeps its current value. For example, EV_IP 7 with
            ' EV_IP_VERSION 2 reads version 2 of profile 7, while EV_IP_VERSION -1 reads the
            ' active profile 7.
            If ObjectFromSourceDB.EV_IP > 0 AndAlso ObjectFromSourceDB.EV_IP_VERSION <> 0 Then
                If ObjectFromSourceDB.EV_IP_VERSION > 0 Then
                    newIP = SourceUnitOfWork.InfoProfileRepository.Read().Where(Function(x) x.IP = ObjectFromSourceDB.EV_IP And x.VERSION = ObjectFromSourceDB.EV_IP_VERSION).FirstOrDefault()
                Else
                    newIP = SourceUnitOfWork.InfoProfileRepository.Read().Where(Function(x) x.IP = ObjectFromSourceDB.EV_IP And x.ACTIVE = NullableBool.True).FirstOrDefault()
                End If
                ' A missing profile is treated as an error rather than skipped: it is logged and
                ' then thrown as SynchronizationException with the template's identity.
                If newIP IsNot Nothing Then
                    ReferencedInfoProfile = New IpTransferObject(newIP, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                Else
                    Common.Logger.Instance.ErrorFormat("The referenced info profile with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.EV_IP, SourceSyncObjectDTO.GetIdentityInformation())
                    Throw New SynchronizationException(
                        "The referenced info profile with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.EV_IP.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
                End If

            End If
        End Sub

        Private Sub TransferEtAuAssociation(ByVal lAuTransferObject As AuTransferObject)
            ' Matches on the source AU id plus this template's id and version, so every row for
            ' that attribute is copied, including several rows that differ only in AUSEQ.
            Dim lEtAuAssociation As List(Of RndvEtAu) = ObjectFromSourceDB.RndvEtAu.Where(Function(x) x.AU = lAuTransferObject.ObjectFromSourceDB.AU AndAlso x.ET = ObjectFromSourceDB.ET AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList()
            If lEtAuAssociation IsNot Nothing AndAlso lEtAuAssociation.Count > 0 Then
                For Each lEtAuItem As RndvEtAu In lEtAuAssociation

                    ' Null entries in the list are skipped instead of failing on the property
                    ' reads below.
                    If Not lEtAuItem Is Nothing Then

                        ' Keeps -1 as -1; every other source version is replaced by the target
                        ' attribute's version. For instance, a source AU_VERSION of 4 becomes 6
                        ' when the attribute was written to the target as version 6. IIf returns
                        ' Object, which Convert.ToDecimal turns back into a Decimal.
                        Dim lEtAuItemAuVersion As Decimal = Convert.ToDecimal(IIf(lEtAuItem.AU_VERSION = -1, -1, lAuTransferObject.NewTargetObjectToTransfer.VERSION),
                                                                                System.Globalization.CultureInfo.InvariantCulture)

                        Dim lNewEtAu As New RndvEtAu() With {
                                    .ET = NewTargetObjectToTransfer.ET,
                                    .VERSION = NewTargetObjectToTransfer.VERSION,
                                    .AU = lAuTransferObject.NewTargetObjectToTransfer.AU,
                                    .AU_VERSION = lEtAuItemAuVersion,
                                    .AUSEQ = lEtAuItem.AUSEQ,
                                    .VALUE = lEtAuItem.VALUE
                                                           }

                        ' The new row refers to target ids and versions of both the template and
                        ' the attribute, so both must have been written first. Language entities
                        ' of the source row are then copied to the new row.
                        TargetUnitOfWork.EventTemplateAttributesRepository.Create(lNewEtAu)
                        TransferLanguageEntities(lEtAuItem, lNewEtAu)
                    End If
                Next

            End If

        End Sub

#End Region

#End Region

    End Class
End Namespace
