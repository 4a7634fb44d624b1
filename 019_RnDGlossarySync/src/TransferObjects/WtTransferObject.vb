' Copies one worksheet type and the rows that hang off it from a source unit of work into a target
' unit of work, as a versioned transfer object. The overrides supply the worksheet-type specifics.
' GetAssociatedTransferObjects and GetReferencedData build child transfer objects for the linked
' attributes, info profiles, sample types and layout. TransferAssociations and TransferRelatedData
' later write the link rows and worksheet rows, keyed by the new target identifiers those children
' hold. The association lists are shared state: the Get methods fill them and the Transfer methods
' read them, so the Get methods must run first, and TransferAssociations throws if
' GetAssociationsInvoked is still false.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Exceptions

Namespace TransferObjects
    Public Class WtTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvWt, RndvWtHs)


#Region "Properties"
        ''' <summary>
        ''' Set to True only at the end of GetAssociatedTransferObjects; TransferAssociations
        ''' refuses to run while it is False.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Filled by GetAssociatedAttributes and then extended by
        ''' GetAssociatedInfoProfileAttributes with attributes reached only through info profiles;
        ''' TransferAssociations iterates it as AuTransferObject, so every entry must be of that
        ''' type.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedInfoProfiles As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the info profile transfer object, the attribute transfer object and the
        ''' source WT-IP-AU row; TransferWtIpAuAssociations takes new target keys from the first two
        ''' and copies SEQ, AUSEQ and VALUE from the third.
        ''' </summary>
        Protected Overridable Property AssociatedInfoProfileAttributes As New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))
        Protected Overridable Property AssociatedSampleTypes As New List(Of ITransferObject)
        ''' <summary>
        ''' Set only by GetAssociatedLayout; when present, both SetSpecificEntityProperties
        ''' overloads read its NewTargetObjectToTransfer.LY, so the layout's target object must
        ''' exist before the worksheet type entity is filled.
        ''' </summary>
        Protected Overridable Property ReferencedLayout As ITransferObject
        ''' <summary>
        ''' Returned by GetReferencedData; holds at most the layout.
        ''' </summary>
        Protected Overridable Property ReferencedData As New List(Of ITransferObject)

        ''' <summary>
        ''' History rows are written to the target worksheet type history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvWtHs)
            Get
                Return TargetUnitOfWork.WorksheetTypeHistoryRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvWt)
            Get
                Return TargetUnitOfWork.WorksheetTypeRepository
            End Get
        End Property
#End Region

#Region "C'Tors"

        ''' <summary>
        ''' Builds the transfer object from an existing sync descriptor; all work is delegated to
        ''' the base constructor.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork,
                       aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon,
                       aWtatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)

            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aWtatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Used when a worksheet type entity is already at hand: a descriptor is built from its
        ''' SHORT_DESC and VERSION with type WorksheetType.
        ''' </summary>
        Public Sub New(aEntity As RndvWt, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork,
                        aSyncCommon As ISyncCommon, aWtatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)

            MyBase.New(New SyncObjectDTO() With {
                       .ShortDescription = aEntity.SHORT_DESC,
                       .Type = ObjectType.WorksheetType,
                       .Version = aEntity.VERSION
                       }, aSourceUoW, aTargetUoW, aSyncCommon, aWtatusModifierApi, aLanguageEntityTransferer)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

#End Region

#Region "Protected/Friend Methods"

        ''' <summary>
        ''' Copies every scalar column of the source row but none of its child collections
        ''' (RndvWtAu, RndvWtIp, RndvWtRows), so the copy carries no links; those are written
        ''' separately by TransferAssociations and TransferRelatedData.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvWt
            Return New RndvWt() With {
                 .WT = ObjectFromSourceDB.WT,
                 .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                 .VERSION = ObjectFromSourceDB.VERSION,
                 .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                 .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                 .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                 .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                 .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                 .LOG_HS = ObjectFromSourceDB.LOG_HS,
                 .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                 .ACTIVE = ObjectFromSourceDB.ACTIVE,
                 .LC = ObjectFromSourceDB.LC,
                 .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                 .SS = ObjectFromSourceDB.SS,
                 .DESCR_DOC = ObjectFromSourceDB.DESCR_DOC,
                 .DESCR_DOC_VERSION = ObjectFromSourceDB.DESCR_DOC_VERSION,
                 .MIN_ROWS = ObjectFromSourceDB.MIN_ROWS,
                 .MAX_ROWS = ObjectFromSourceDB.MAX_ROWS,
                 .VALID_CF = ObjectFromSourceDB.VALID_CF,
                 .WS_LY = ObjectFromSourceDB.WS_LY,
                 .WS_UC = ObjectFromSourceDB.WS_UC,
                 .WS_LC = ObjectFromSourceDB.WS_LC,
                 .WS_LC_VERSION = ObjectFromSourceDB.WS_LC_VERSION,
                 .WT_CLASS = ObjectFromSourceDB.WT_CLASS,
                 .WT_TP = ObjectFromSourceDB.WT_TP,
                 .AR = ObjectFromSourceDB.AR,
                 .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
             }
        End Function


        ''' <summary>
        ''' Overload that gives the target row the supplied new key in WT, then points WS_LY at the
        ''' target layout when one was referenced.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvWt, aID As Decimal)
            aTargetEntity.WT = aID

            If ReferencedLayout IsNot Nothing Then
                aTargetEntity.WS_LY = DirectCast(ReferencedLayout, LyTransferObject).NewTargetObjectToTransfer.LY
            End If

        End Sub

        ''' <summary>
        ''' Overload that keeps the source WT key and remaps only WS_LY to the target layout's LY.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvWt, aSourceEntity As RndvWt)
            aTargetEntity.WT = aSourceEntity.WT

            If ReferencedLayout IsNot Nothing Then
                aTargetEntity.WS_LY = DirectCast(ReferencedLayout, LyTransferObject).NewTargetObjectToTransfer.LY
            End If
        End Sub

        ''' <summary>
        ''' The history row takes WT and VERSION from the target entity, and WHAT is always the
        ''' Created description, whatever the operation.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvWt, aTargetHistoryEntity As RndvWtHs)
            aTargetHistoryEntity.WT = aTargetEntity.WT
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.Created.GetDescription()
        End Sub

        ''' <summary>
        ''' Order matters: info profiles are gathered after attributes and may append further
        ''' attributes, and the AddRange calls come after all three gathers so those extra
        ''' attributes are included. Example: two WT-AU rows point at attribute A v1 and info
        ''' profile P has WT-IP-AU rows for A v1 and B v2; the result is A1, B2 and P, with A1 only
        ''' once because the info profile pass reuses the existing object.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)

            GetAssociatedAttributes()

            GetAssociatedInfoProfiles()

            GetAssociatedSampleTypes()

            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedInfoProfiles)
            AssociatedTransferObjects.AddRange(AssociatedSampleTypes)

            GetAssociationsInvoked = True

            Return AssociatedTransferObjects

        End Function

        ''' <summary>
        ''' Resolves the layout first; the returned list is empty when WS_LY is not positive.
        ''' </summary>
        Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
            GetAssociatedLayout()

            If ReferencedLayout IsNot Nothing Then
                ReferencedData.Add(ReferencedLayout)
            End If

            Return ReferencedData
        End Function


        ''' <summary>
        ''' Writes the links in three passes, attributes, then info profiles, then info-profile
        ''' attributes; each pass reads NewTargetObjectToTransfer of the child transfer objects.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()

            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' The loop variable's type casts each entry, so a non-AuTransferObject in the list
            ' raises an InvalidCastException.
            For Each lCurrentAttribute As AuTransferObject In AssociatedAttributes
                TransferWtAuAssociation(lCurrentAttribute)
            Next

            For Each lCurrentInfoProfile As IpTransferObject In AssociatedInfoProfiles
                TransferWtIpAssociation(lCurrentInfoProfile)
            Next

            ' Tuples exist only for info profiles collected by GetAssociatedInfoProfiles.
            For Each lCurrentWorksheetTypeInfoProfileAttribute In AssociatedInfoProfileAttributes
                TransferWtIpAuAssociations(lCurrentWorksheetTypeInfoProfileAttribute)
            Next
        End Sub

        ''' <summary>
        ''' The only related data are the worksheet rows.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferWtRows()
        End Sub

        ''' <summary>
        ''' Collects access-right rows matching the source WT and VERSION and converts them into
        ''' event details; with no matching rows EventDetails becomes an empty array rather than
        ''' Nothing.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvWt)

            Dim lEventDetailsList As New List(Of CustomKeyValuePair(Of String, Object))

            Dim lWtAccessRights = From x In SourceUnitOfWork.WorksheetTypeAccessRights.Read()
                                  Where x.WT = aSourceEntity.WT _
                                       AndAlso x.VERSION = aSourceEntity.VERSION

            If lWtAccessRights IsNot Nothing AndAlso lWtAccessRights.Count > 0 Then
                lEventDetailsList = GetAccessRightsFromList(lWtAccessRights)
            End If

            EventDetails = lEventDetailsList.ToArray()

        End Sub

        ''' <summary>
        ''' Takes the target object already produced by another WtTransferObject; any other argument
        ''' type fails the DirectCast.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)

            NewTargetObjectToTransfer = DirectCast(aTransferObject, WtTransferObject).NewTargetObjectToTransfer

        End Sub

        ''' <summary>
        ''' Checks the operational lifecycle (WS_LC, WS_LC_VERSION) against the target; the source
        ''' lifecycle is read only to put its NAME into the log entry and the exception.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.WS_LC,
                                              ObjectFromSourceDB.WS_LC_VERSION) Then

                Dim lLifeCycle = (From x In SourceUnitOfWork.LifeCycleRepository.Read()
                                  Where x.LC = ObjectFromSourceDB.WS_LC.Value AndAlso
                                  x.VERSION = ObjectFromSourceDB.WS_LC_VERSION.Value).FirstOrDefault()

                Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = " &
                                                $"{lLifeCycle.NAME} and version = {ObjectFromSourceDB.WS_LC_VERSION} does not exist on the target database.")

                Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = " &
                                                    $"{lLifeCycle.NAME} and version = {ObjectFromSourceDB.WS_LC_VERSION} does not exist on the target database.")
            End If

        End Sub

        ''' <summary>
        ''' Replaces the source lifecycle key and version with the matching target lifecycle's
        ''' values; when none resolves, both become 0.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvWt)
            Dim resolvedTargetLifeCycle As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.WS_LC, aObjectFromSourceDB.WS_LC_VERSION)
            ' ByRef lets the caller's entity see the replaced values.
            aObjectFromSourceDB.WS_LC = If(resolvedTargetLifeCycle IsNot Nothing, resolvedTargetLifeCycle.LC, 0)
            aObjectFromSourceDB.WS_LC_VERSION = If(resolvedTargetLifeCycle IsNot Nothing, resolvedTargetLifeCycle.VERSION, 0)
        End Sub

        ''' <summary>
        ''' Language entities are copied after the base creation step has run, from the source row
        ''' onto the newly created target row.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsCreated(aDestinationObject As RndvWt)
            MyBase.AfterObjectIsCreated(aDestinationObject)
            TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub

        ''' <summary>
        ''' Same as creation, but updates the language entities of an existing target row.
        ''' </summary>
        Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvWt)
            MyBase.AfterObjectIsUpdated(aDestinationObject)
            UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
        End Sub
#End Region

#Region "Private Methods"

        ''' <summary>
        ''' One AuTransferObject is created per distinct attribute found through the WT-AU links;
        ''' duplicates are already removed by the set.
        ''' </summary>
        Private Sub GetAssociatedAttributes()

            Dim lSetOfAssociatedRndvAu = GetSetOfAssociatedRndvAu()
            For Each lCurrentAttribute In lSetOfAssociatedRndvAu
                AssociatedAttributes.Add(New AuTransferObject(lCurrentAttribute, SourceUnitOfWork, TargetUnitOfWork,
                                                          SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub


        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            ' The comparer collapses several WT-AU rows that point at the same attribute into one
            ' transfer object. TransferWtAuAssociation later creates a target row for every source
            ' row with that AU whose AU_VERSION resolves to that attribute version.
            Dim lSetOfAssociatedRndvAu = New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
            Dim lRndvAu As RndvAu

            For Each lCurrentRndvWtAtt As RndvWtAu In ObjectFromSourceDB.RndvWtAu

                lRndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lCurrentRndvWtAtt.AU, lCurrentRndvWtAtt.AU_VERSION)

                lSetOfAssociatedRndvAu.Add(lRndvAu)
            Next

            Return lSetOfAssociatedRndvAu

        End Function


        ''' <summary>
        ''' Reads the WT-IP-AU rows whose WT, VERSION, IP and IP_VERSION all match the given WT-IP
        ''' link, and records one tuple per row.
        ''' </summary>
        Private Sub GetAssociatedInfoProfileAttributes(aRndvWtIp As RndvWtIp, aIpTransferObject As IpTransferObject)

            Dim lAssociatedInfoProfileAttributes = SourceUnitOfWork.WorksheetTypeInfoProfileAttributes.Read() _
                                                                   .Where(Function(x) x.WT = aRndvWtIp.WT _
                                                                                  AndAlso x.VERSION = aRndvWtIp.VERSION _
                                                                                  AndAlso x.IP = aRndvWtIp.IP _
                                                                                  AndAlso x.IP_VERSION = aRndvWtIp.IP_VERSION).ToArray()

            Dim lAssociatedRndvAus = New List(Of RndvAu)()

            ' IMPORTANT: the attibutes have to be transferred together with the info profile in order to ensure the creation order. Otherwise error will be thrown.

            For Each lCurrentWorksheetTypeInfoProfileAttribute In lAssociatedInfoProfileAttributes

                ' Each row's AU and AU_VERSION are resolved to a source attribute entity before a
                ' transfer object is built for it.
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lCurrentWorksheetTypeInfoProfileAttribute.AU, lCurrentWorksheetTypeInfoProfileAttribute.AU_VERSION)

                Dim lAttributeTransferObject = New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

                ' Attributes are matched by descriptor short description and version, so an
                ' attribute version already collected, directly or by an earlier info profile, is
                ' not added twice.
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAttributeTransferObject.ObjectFromSourceDB.SHORT_DESC _
                                                AndAlso x.SourceSyncObjectDTO.Version = lAttributeTransferObject.ObjectFromSourceDB.VERSION) Then

                    AssociatedAttributes.Add(lAttributeTransferObject)
                Else
                    ' The tuple must reference the transfer object kept in AssociatedAttributes,
                    ' because only that object is transferred and gets a
                    ' NewTargetObjectToTransfer.
                    lAttributeTransferObject = DirectCast(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAttributeTransferObject.ObjectFromSourceDB.SHORT_DESC _
                                                      AndAlso x.SourceSyncObjectDTO.Version = lAttributeTransferObject.ObjectFromSourceDB.VERSION).First(), AuTransferObject)

                End If

                AssociatedInfoProfileAttributes.Add(New Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu)(aIpTransferObject, lAttributeTransferObject, lCurrentWorksheetTypeInfoProfileAttribute))

                lAssociatedRndvAus.Add(lRndvAu)

            Next

        End Sub

        ''' <summary>
        ''' Each WT-IP link is resolved to its info profile, and InfoProfileComparer keeps one
        ''' transfer object per distinct profile; the attribute rows for that profile are gathered
        ''' using the first link that resolves to it.
        ''' </summary>
        Private Sub GetAssociatedInfoProfiles()

            Dim lSetOfAssociatedRndvIp = New List(Of RndvIp)

            For Each lCurrentWtIp As RndvWtIp In ObjectFromSourceDB.RndvWtIp

                Dim lCurrentRndvIp As RndvIp = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lCurrentWtIp.IP, lCurrentWtIp.IP_VERSION)

                If Not lSetOfAssociatedRndvIp.Contains(lCurrentRndvIp, New InfoProfileComparer()) Then

                    Dim lInfoProfileTransferObject = New IpTransferObject(lCurrentRndvIp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedInfoProfiles.Add(lInfoProfileTransferObject)

                    ' Called here, right after the profile is collected, so its attributes are
                    ' gathered together with it.
                    GetAssociatedInfoProfileAttributes(lCurrentWtIp, lInfoProfileTransferObject)

                    lSetOfAssociatedRndvIp.Add(lCurrentRndvIp)
                End If

            Next
        End Sub

        ''' <summary>
        ''' Collects one StTransferObject per distinct sample type referenced by the worksheet rows,
        ''' deduplicated by SampleTypeComparer.
        ''' </summary>
        Private Sub GetAssociatedSampleTypes()
            Dim lSetOfAssociatedRndvSt As New List(Of RndvSt)

            ' Any row with an SC value stops the whole transfer before any sample type is
            ' collected.
            If ObjectFromSourceDB.RndvWtRows.Any(Function(x) x.SC.HasValue) Then
                Logger.Instance.ErrorFormat("Cannot transfer {0} because sample instance is referenced in worksheet type",
                                            SourceSyncObjectDTO.GetIdentityInformation())

                Throw New SynchronizationException("Cannot transfer {0} because sample instance is referenced in worksheet type",
                                            SourceSyncObjectDTO.GetIdentityInformation())
            End If

            For Each lWtRow In ObjectFromSourceDB.RndvWtRows

                ' Rows lacking ST or ST_VERSION produce no transfer object; TransferWtRows still
                ' copies them.
                If lWtRow.ST.HasValue AndAlso lWtRow.ST_VERSION IsNot Nothing Then

                    Dim lCurrentRndvSt As RndvSt = SyncCommon.GetSampleTypeByAssocIdAndVersion(SourceUnitOfWork, lWtRow.ST.Value, lWtRow.ST_VERSION)

                    If Not lSetOfAssociatedRndvSt.Contains(lCurrentRndvSt, New SampleTypeComparer()) Then

                        Dim lSampleTypeTransferObject = New StTransferObject(lCurrentRndvSt, SourceUnitOfWork, TargetUnitOfWork, SyncCommon,
                                                                            StatusModifierApi, LanguageEntityTransferer)
                        AssociatedSampleTypes.Add(lSampleTypeTransferObject)
                        lSetOfAssociatedRndvSt.Add(lCurrentRndvSt)
                    End If
                End If
            Next
        End Sub



        ''' <summary>
        ''' A Nothing WS_LY makes the comparison Nothing, which the If treats as False, so no layout
        ''' is looked up.
        ''' </summary>
        Private Sub GetAssociatedLayout()
            If ObjectFromSourceDB.WS_LY > 0 Then
                Dim lWtRndvLayout As RndvLy = (From x In SourceUnitOfWork.LayoutRepository.Read()
                                               Where x.LY = ObjectFromSourceDB.WS_LY.Value).FirstOrDefault()

                ' A positive WS_LY that matches no source layout throws instead of syncing without
                ' the layout.
                If lWtRndvLayout IsNot Nothing Then
                    ReferencedLayout = New LyTransferObject(lWtRndvLayout, SourceUnitOfWork,
                                                            TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                Else
                    Logger.Instance.ErrorFormat("The referenced layout with id ""{0}"" of {1} does not exist in the source database",
                                                ObjectFromSourceDB.WS_LY, SourceSyncObjectDTO.GetIdentityInformation())

                    Throw New SynchronizationException("The referenced layout with id ""{0}"" of {1} does not exist in the source database",
                                                       ObjectFromSourceDB.WS_LY.ToString,
                                                       SourceSyncObjectDTO.GetIdentityInformation())
                End If

            End If
        End Sub

        ''' <summary>
        ''' Selects source WT-AU rows for this worksheet type version whose AU matches the attribute
        ''' and whose AU_VERSION resolves to the same attribute version, then creates one target
        ''' link per row.
        ''' </summary>
        Private Sub TransferWtAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
            Dim lWtAtts As List(Of RndvWtAu) = New List(Of RndvWtAu)(ObjectFromSourceDB.RndvWtAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU _
                                                                                                                    AndAlso x.WT = ObjectFromSourceDB.WT _
                                                                                                                    AndAlso x.VERSION = ObjectFromSourceDB.VERSION _
                                                                                                                    AndAlso SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAssociatedAuTransferObject.ObjectFromSourceDB.VERSION))

            If lWtAtts IsNot Nothing AndAlso lWtAtts.Count > 0 Then
                For Each lWorksheetTypeAttribute As RndvWtAu In lWtAtts
                    ' An AU_VERSION of -1 is kept as -1; any other value becomes the new target
                    ' attribute's VERSION. Example: a row with AU_VERSION 3 whose target attribute
                    ' was created as version 1 gets 1. IIf returns Object, so the value is
                    ' converted back to Decimal with the invariant culture.
                    Dim lLinkedAttVersion As Decimal = Convert.ToDecimal(IIf(lWorksheetTypeAttribute.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), Globalization.CultureInfo.InvariantCulture)
                    Dim lRndvWtAu = New RndvWtAu() With {
                        .WT = NewTargetObjectToTransfer.WT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lLinkedAttVersion,
                        .AUSEQ = lWorksheetTypeAttribute.AUSEQ,
                        .VALUE = lWorksheetTypeAttribute.VALUE
                    }
                    ' The target link must exist before its language entities are copied from the
                    ' source link.
                    TargetUnitOfWork.WorksheetTypeAttributes.Create(lRndvWtAu)
                    TransferLanguageEntities(lWorksheetTypeAttribute, lRndvWtAu)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Every source WT-IP row for this worksheet type version with the profile's IP is copied,
        ''' whatever its IP_VERSION; each copy gets the new WT, VERSION and IP keys.
        ''' </summary>
        Private Sub TransferWtIpAssociation(aAssociatedIpTranferObject As IpTransferObject)

            Dim lWtIps = New List(Of RndvWtIp)(ObjectFromSourceDB.RndvWtIp.Where(Function(x) x.IP = aAssociatedIpTranferObject.ObjectFromSourceDB.IP _
                                                                                AndAlso x.WT = ObjectFromSourceDB.WT _
                                                                                AndAlso x.VERSION = ObjectFromSourceDB.VERSION))
            If lWtIps IsNot Nothing AndAlso lWtIps.Count > 0 Then

                For Each lWorksheetTypeInfoProfile In lWtIps
                    ' Same rule as for attributes: -1 stays -1, otherwise the new target info
                    ' profile VERSION is used.
                    Dim lLinkInfoProfileWikiRevision As Decimal = Convert.ToDecimal(IIf(lWorksheetTypeInfoProfile.IP_VERSION = -1, -1, aAssociatedIpTranferObject.NewTargetObjectToTransfer.VERSION), Globalization.CultureInfo.InvariantCulture)
                    Dim lRndvWtIp = GetShallowCopyRndvWtIp(lWorksheetTypeInfoProfile)
                    lRndvWtIp.WT = Me.NewTargetObjectToTransfer.WT
                    lRndvWtIp.VERSION = Me.NewTargetObjectToTransfer.VERSION
                    lRndvWtIp.IP = aAssociatedIpTranferObject.NewTargetObjectToTransfer.IP
                    lRndvWtIp.IP_VERSION = lLinkInfoProfileWikiRevision
                    ' The target-side info profile decides whether existing scheduling state is
                    ' carried over.
                    SetWtIpAssignmentFrequencyProperties(lRndvWtIp, aAssociatedIpTranferObject.ObjectFromTargetDB)
                    TargetUnitOfWork.WorksheetTypeInfoProfiles.Create(lRndvWtIp)
                Next
            End If

        End Sub


        ''' <summary>
        ''' Clears the copied scheduling state (LAST_SCHED, LAST_CNT, LAST_VAL) so source values
        ''' never reach the target. It restores them only from a matching existing target link,
        ''' which must have the same IP, an IP_VERSION equal to the target profile version or -1,
        ''' and the same SEQ.
        ''' </summary>
        Private Sub SetWtIpAssignmentFrequencyProperties(ByRef aNewTargetWtIp As RndvWtIp, aIpObjectFromTargetDB As RndvIp)
            aNewTargetWtIp.LAST_SCHED = Nothing
            aNewTargetWtIp.LAST_CNT = Decimal.Zero
            aNewTargetWtIp.LAST_VAL = Nothing
            If ObjectFromTargetDB IsNot Nothing AndAlso aIpObjectFromTargetDB IsNot Nothing Then
                ' Copied to a local because a ByRef parameter cannot be used inside a lambda.
                Dim lSeq = aNewTargetWtIp.SEQ
                Dim lAssignmentFrequency = ObjectFromTargetDB.RndvWtIp _
                    .Where(Function(x) x.WT = ObjectFromTargetDB.WT _
                           AndAlso x.VERSION = ObjectFromTargetDB.VERSION _
                           AndAlso x.IP = aIpObjectFromTargetDB.IP _
                           AndAlso (x.IP_VERSION = aIpObjectFromTargetDB.VERSION OrElse x.IP_VERSION = -1) _
                           AndAlso x.SEQ = lSeq)
                If lAssignmentFrequency IsNot Nothing AndAlso lAssignmentFrequency.Count > 0 Then

                    Dim lFirstFreq = lAssignmentFrequency.First()
                    ' State is kept only if all four frequency settings are unchanged. Example:
                    ' FREQ_VAL 5 on both sides keeps the target LAST_CNT; source 10 against target
                    ' 5 leaves LAST_CNT at 0.
                    If aNewTargetWtIp.FREQ_TP = lFirstFreq.FREQ_TP _
                    AndAlso aNewTargetWtIp.FREQ_UNIT = lFirstFreq.FREQ_UNIT _
                    AndAlso aNewTargetWtIp.INVERT_FREQ = lFirstFreq.INVERT_FREQ _
                    AndAlso aNewTargetWtIp.FREQ_VAL = lFirstFreq.FREQ_VAL Then
                        aNewTargetWtIp.LAST_SCHED = lFirstFreq.LAST_SCHED
                        aNewTargetWtIp.LAST_CNT = lFirstFreq.LAST_CNT
                        aNewTargetWtIp.LAST_VAL = lFirstFreq.LAST_VAL
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Copies every worksheet row with the new WT and VERSION; ST is remapped to the target
        ''' sample type while ST_VERSION is copied as it stands.
        ''' </summary>
        Private Sub TransferWtRows()
            If ObjectFromSourceDB.RndvWtRows IsNot Nothing AndAlso ObjectFromSourceDB.RndvWtRows.Count > 0 Then
                For Each WtRow In ObjectFromSourceDB.RndvWtRows
                    Dim lRndvWtRow = GetShallowCopyRndvWtRows(WtRow)
                    lRndvWtRow.WT = NewTargetObjectToTransfer.WT
                    lRndvWtRow.VERSION = NewTargetObjectToTransfer.VERSION
                    If WtRow.ST.HasValue Then
                        lRndvWtRow.ST = GetNewStId(WtRow.ST)
                    End If
                    TargetUnitOfWork.WorksheetTypeRows.Create(lRndvWtRow)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Maps a source sample type key to the key of its transferred target object by a linear
        ''' search of AssociatedSampleTypes. Nothing, values of 0 or less, and unmatched keys are
        ''' returned unchanged. Example: source ST 42 transferred as target ST 57 yields 57.
        ''' </summary>
        Private Function GetNewStId(aOldId As Decimal?) As Decimal?
            Dim result As Decimal? = aOldId
            If aOldId.HasValue AndAlso aOldId > 0 Then
                For Each sampleType In AssociatedSampleTypes
                    If DirectCast(sampleType, StTransferObject).ObjectFromSourceDB.ST = aOldId Then
                        result = DirectCast(sampleType, StTransferObject).NewTargetObjectToTransfer.ST
                        Exit For
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Builds one target WT-IP-AU row from a tuple, keeping -1 in IP_VERSION and AU_VERSION and
        ''' otherwise using the target profile and attribute versions, then copies its language
        ''' entities.
        ''' </summary>
        Private Sub TransferWtIpAuAssociations(aTuple As Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))

            Dim lWtIpAu = New RndvWtIpAu() With {
                .WT = NewTargetObjectToTransfer.WT,
                .VERSION = NewTargetObjectToTransfer.VERSION,
                .IP = aTuple.Item1.NewTargetObjectToTransfer.IP,
                .IP_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.IP_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), Globalization.CultureInfo.InvariantCulture),
                .SEQ = aTuple.Item3.SEQ,
                .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), Globalization.CultureInfo.InvariantCulture),
                .AUSEQ = aTuple.Item3.AUSEQ,
                .VALUE = aTuple.Item3.VALUE
            }
            TargetUnitOfWork.WorksheetTypeInfoProfileAttributes.Create(lWtIpAu)
            TransferLanguageEntities(aTuple.Item3, lWtIpAu)
        End Sub

        ''' <summary>
        ''' Copies all scalar columns of a WT-IP link; TransferWtIpAssociation then overwrites the
        ''' keys and the LAST_* scheduling fields.
        ''' </summary>
        Private Function GetShallowCopyRndvWtIp(aRndvWtIp As RndvWtIp) As RndvWtIp
            Return New RndvWtIp() With {
                .WT = aRndvWtIp.WT,
                .VERSION = aRndvWtIp.VERSION,
                .IP = aRndvWtIp.IP,
                .IP_VERSION = aRndvWtIp.IP_VERSION,
                .SEQ = aRndvWtIp.SEQ,
                .IS_PROTECTED = aRndvWtIp.IS_PROTECTED,
                .HIDDEN = aRndvWtIp.HIDDEN,
                .FREQ_TP = aRndvWtIp.FREQ_TP,
                .FREQ_VAL = aRndvWtIp.FREQ_VAL,
                .FREQ_UNIT = aRndvWtIp.FREQ_UNIT,
                .INVERT_FREQ = aRndvWtIp.INVERT_FREQ,
                .LAST_SCHED = aRndvWtIp.LAST_SCHED,
                .LAST_CNT = aRndvWtIp.LAST_CNT,
                .LAST_VAL = aRndvWtIp.LAST_VAL,
                .INHERIT_AU = aRndvWtIp.INHERIT_AU,
                .POSITION = aRndvWtIp.POSITION
            }
        End Function

        ''' <summary>
        ''' Copies a worksheet row including ST, SC and FIXED_POSITION; the caller replaces WT,
        ''' VERSION and, when present, ST.
        ''' </summary>
        Private Function GetShallowCopyRndvWtRows(aRndvWtSt As RndvWtRows) As RndvWtRows
            Return New RndvWtRows() With {
                    .WT = aRndvWtSt.WT,
                    .VERSION = aRndvWtSt.VERSION,
                    .ROWNR = aRndvWtSt.ROWNR,
                    .ST = aRndvWtSt.ST,
                    .ST_VERSION = aRndvWtSt.ST_VERSION,
                    .SC = aRndvWtSt.SC,
                    .SC_CREATE = aRndvWtSt.SC_CREATE,
                    .FIXED_POSITION = aRndvWtSt.FIXED_POSITION
                }
        End Function
#End Region

    End Class
End Namespace
