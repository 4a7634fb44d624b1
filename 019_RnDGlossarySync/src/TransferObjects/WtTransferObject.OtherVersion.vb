' Copies a worksheet type and everything hanging off it from a source unit of work into a target
' unit of work, as the worksheet-type case of a generic versioned transfer. Before the record
' moves, it gathers attributes, info profiles with their per-profile attribute links, and sample
' types from its rows into nested transfer objects, and wraps the referenced layout as referenced
' data. After those nested objects are transferred, their NewTargetObjectToTransfer supplies the
' target keys used to rebuild each link row and worksheet row against the new WT and VERSION.
' GetAssociatedTransferObjects must run before TransferAssociations, which checks a flag and
' throws otherwise. Lifecycle resolution goes through SyncCommon, and language entities are
' handled in the after-create and after-update hooks.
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

Namespace TransferObjects
''' <summary>
''' Supplies worksheet-type specifics to the generic transfer: which repositories to use, how to
''' copy the entity, and how to collect and recreate its associations.
''' </summary>
Public Class WtTransferObject
  Inherits GenericTransferObjectWithversioning(Of RndvWt, RndvWtHs)

#Region " Properties "
  ''' <summary>
  ''' Set to True only at the end of GetAssociatedTransferObjects; TransferAssociations throws a
  ''' SynchronizationException while it is False.
  ''' </summary>
  Protected Overrides Property GetAssociationsInvoked As Boolean

  ''' <summary>
  ''' Holds AuTransferObject instances only, since TransferAssociations casts each entry. Filled
  ''' from direct attribute links and also from attributes reached only through info profile
  ''' attribute links.
  ''' </summary>
  Protected Overridable Property AssociatedAttributes As List(Of ITransferObject)

  Protected Overridable Property AssociatedInfoProfiles As List(Of ITransferObject)

  ''' <summary>
  ''' One entry per source info profile attribute link row, paired with the profile and attribute
  ''' transfer objects it belongs to. The paired objects are the same instances held in
  ''' AssociatedInfoProfiles and AssociatedAttributes, so their target keys are known once those
  ''' objects are transferred.
  ''' </summary>
  Protected Overridable Property AssociatedInfoProfileAttributes As List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))

  Protected Overridable Property AssociatedSampleTypes As List(Of ITransferObject)

  ''' <summary>
  ''' Stays Nothing when the worksheet type has no positive layout id; when set it is an
  ''' LyTransferObject, which SetSpecificEntityProperties casts to.
  ''' </summary>
  Protected Overridable Property ReferencedLayout As ITransferObject

  Protected Overridable Property ReferencedData As List(Of ITransferObject)

#End Region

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

#Region " Constructor"
  ''' <summary>
  ''' Every constructor creates the same empty association lists, so later code can append to them
  ''' without null checks.
  ''' </summary>
  Public Sub New(
    ByVal aSourceSyncObjectDTO As SyncObjectDTO,
    ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aWtatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)

    MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aWtatusModifierApi, aLanguageEntityTransferer)

    AssociatedAttributes = New List(Of ITransferObject)
    AssociatedInfoProfiles = New List(Of ITransferObject)
    AssociatedInfoProfileAttributes = New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))
    AssociatedSampleTypes = New List(Of ITransferObject)
    ReferencedData = New List(Of ITransferObject)
  End Sub

  ''' <summary>
  ''' Builds the identifying DTO from the entity's short description and version, typed as a
  ''' worksheet type, so the object can be used as a nested dependency of another transfer.
  ''' </summary>
  Public Sub New(ByVal aEntity As RndvWt, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aWtatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
    MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.WorksheetType, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aWtatusModifierApi, aLanguageEntityTransferer)

    AssociatedAttributes = New List(Of ITransferObject)
    AssociatedInfoProfiles = New List(Of ITransferObject)
    AssociatedInfoProfileAttributes = New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))
    AssociatedSampleTypes = New List(Of ITransferObject)
    ReferencedData = New List(Of ITransferObject)
  End Sub

  Public Sub New()
    AssociatedAttributes = New List(Of ITransferObject)
    AssociatedInfoProfiles = New List(Of ITransferObject)
    AssociatedInfoProfileAttributes = New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))
    AssociatedSampleTypes = New List(Of ITransferObject)
    ReferencedData = New List(Of ITransferObject)
  End Sub

#End Region

#Region " Methods "
  ''' <summary>
  ''' Copies only scalar columns. The link collections RndvWtAu, RndvWtIp and RndvWtRows are left
  ''' out and are rebuilt separately by TransferAssociations and TransferRelatedData.
  ''' </summary>
  Protected Overrides Function GetSourceObjectShallowCopy() As RndvWt
    Return New RndvWt With
      {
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
  ''' Used when the target record gets a newly generated id. The layout id is replaced with the
  ''' target layout's LY, so the layout transfer object must already have its target object by the
  ''' time this runs.
  ''' </summary>
  Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvWt, ByVal aID As Decimal)
    'Set newly created id of the record.
    aTargetEntity.WT = aID

    'Set referenced layout.
    If ReferencedLayout IsNot Nothing Then
      aTargetEntity.WS_LY = CType(ReferencedLayout, LyTransferObject).NewTargetObjectToTransfer.LY
    End If
  End Sub

  ''' <summary>
  ''' Used when the target record keeps the source id; the layout id is remapped the same way as in
  ''' the other overload.
  ''' </summary>
  Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvWt, aSourceEntity As RndvWt)
    'Set id of the record.
    aTargetEntity.WT = aSourceEntity.WT

    'Set referenced layout.
    If ReferencedLayout IsNot Nothing Then
      aTargetEntity.WS_LY = CType(ReferencedLayout, LyTransferObject).NewTargetObjectToTransfer.LY
    End If
  End Sub

  ''' <summary>
  ''' Keys the history row to the target worksheet type and labels it with the description text of
  ''' What.WorksheetType.
  ''' </summary>
  Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvWt, aTargetHistoryEntity As RndvWtHs)
    aTargetHistoryEntity.WT = aTargetEntity.WT
    aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
    aTargetHistoryEntity.WHAT = EnumExtensions.GetDescription(What.WorksheetType)
  End Sub

  ''' <summary>
  ''' Order matters: info profiles are collected after direct attributes and may append further
  ''' attributes to AssociatedAttributes. The AddRange calls come after all three collectors, so
  ''' attributes found only through profiles are still returned.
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
  ''' Only the layout counts as referenced data; nothing is added when the worksheet type has no
  ''' layout.
  ''' </summary>
  Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
    GetAssociatedLayout()

    If ReferencedLayout IsNot Nothing Then
      ReferencedData.Add(ReferencedLayout)
    End If

    Return ReferencedData
  End Function

  ''' <summary>
  ''' Recreates the links in order: worksheet-type to attribute, worksheet-type to info profile,
  ''' then the three-way info profile attribute links. Each step reads NewTargetObjectToTransfer
  ''' from nested objects, so those must have been transferred first.
  ''' </summary>
  Protected Overrides Sub TransferAssociations()
    If GetAssociationsInvoked = False Then
      Logger.Instance.Error("Association transfer can not execute without getting associations.")
      Throw New SynchronizationException("Association transfer can not execute without getting associations.")
    End If

    ' A non-AuTransferObject entry in AssociatedAttributes would raise an InvalidCastException
    ' here.
    For Each Attribute As AuTransferObject In AssociatedAttributes
      TransferWtAuAssociation(Attribute)
    Next

    For Each InfoProfile As IpTransferObject In AssociatedInfoProfiles
      TransferWtIpAssociation(InfoProfile)
    Next

    For Each InfoProfileAttribute As Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu) In AssociatedInfoProfileAttributes
      TransferWtIpAuAssociations(InfoProfileAttribute)
    Next
  End Sub

  Protected Overrides Sub TransferRelatedData()
    TransferWtRows()
  End Sub

  ''' <summary>
  ''' Reads access rights matching the source WT and VERSION. When none are found, EventDetails
  ''' becomes an empty array rather than Nothing.
  ''' </summary>
  Protected Overrides Sub GetAccessRights(aSourceEntity As RndvWt)
    Dim lAccessRightsList = New List(Of CustomKeyValuePair(Of String, Object))
    Dim lWtAccessRights = SourceUnitOfWork.WorksheetTypeAccessRights.Read.Where(Function(x) (x.WT = aSourceEntity.WT AndAlso x.VERSION = aSourceEntity.VERSION))
    If lWtAccessRights IsNot Nothing AndAlso lWtAccessRights.Count > 0 Then
      lAccessRightsList = GetAccessRightsFromList(lWtAccessRights)
    End If

    EventDetails = lAccessRightsList.ToArray
  End Sub

  ''' <summary>
  ''' The argument must be a WtTransferObject or the cast throws; this lets a transfer reuse the
  ''' target object already produced by another instance.
  ''' </summary>
  Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
    NewTargetObjectToTransfer = CType(aTransferObject, WtTransferObject).NewTargetObjectToTransfer
  End Sub

  ''' <summary>
  ''' When the worksheet lifecycle is missing on the target, the source lifecycle is read only to
  ''' put its NAME into the logged and thrown message.
  ''' </summary>
  Protected Overrides Sub OperationalLifecycleExists()
    If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.WS_LC, ObjectFromSourceDB.WS_LC_VERSION) Then
      Dim lLifeCycle = SourceUnitOfWork.LifeCycleRepository.Read.FirstOrDefault(Function(x) (x.LC = ObjectFromSourceDB.WS_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.WS_LC_VERSION.Value))

      Logger.Instance.ErrorFormat(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lLifeCycle.NAME, ObjectFromSourceDB.WS_LC_VERSION))
      Throw New SynchronizationException(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lLifeCycle.NAME, ObjectFromSourceDB.WS_LC_VERSION))
    End If
  End Sub

  ''' <summary>
  ''' Rewrites the source entity in place so the copy points at the target lifecycle. For example, a
  ''' resolved lifecycle with LC 12 and VERSION 3 sets 12 and 3; when nothing resolves, both fields
  ''' become 0.
  ''' </summary>
  Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvWt)
    Dim lLifecycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.WS_LC, aObjectFromSourceDB.WS_LC_VERSION)
    aObjectFromSourceDB.WS_LC = If(lLifecycle IsNot Nothing, lLifecycle.LC, 0)
    aObjectFromSourceDB.WS_LC_VERSION = If(lLifecycle IsNot Nothing, lLifecycle.VERSION, 0)
  End Sub

  ''' <summary>
  ''' Language entities are copied after the base hook, using the source object and the newly
  ''' created target.
  ''' </summary>
  Protected Overrides Sub AfterObjectIsCreated(ByVal aDestinationObject As RndvWt)
    MyBase.AfterObjectIsCreated(aDestinationObject)
    TransferLanguageEntities(ObjectFromSourceDB, aDestinationObject)
  End Sub

  ''' <summary>
  ''' Same as after creation, but updates the existing language entities instead of creating them.
  ''' </summary>
  Protected Overrides Sub AfterObjectIsUpdated(aDestinationObject As RndvWt)
    MyBase.AfterObjectIsUpdated(aDestinationObject)
    UpdateLanguageEntities(ObjectFromSourceDB, aDestinationObject)
  End Sub

  Private Sub GetAssociatedAttributes()
    Dim lAttributesSet = GetSetOfAssociatedRndvAu()

    For Each lAttribute In lAttributesSet
      AssociatedAttributes.Add(New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
    Next
  End Sub

  ''' <summary>
  ''' The comparer collapses link rows that resolve to equal attributes. For example, two RndvWtAu
  ''' rows that resolve to the same attribute produce one AuTransferObject.
  ''' </summary>
  Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
    Dim lUniqueAttributeHashset = New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
    For Each lAssociatedAttribute In ObjectFromSourceDB.RndvWtAu
      Dim lAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedAttribute.AU, lAssociatedAttribute.AU_VERSION)
      lUniqueAttributeHashset.Add(lAttribute)
    Next
    Return lUniqueAttributeHashset
  End Function

  ''' <summary>
  ''' Reads the info profile attribute rows matching all four keys of this worksheet-type info
  ''' profile link. Each attribute is matched by short description and version against
  ''' AssociatedAttributes, and an existing transfer object is reused. This keeps one transfer per
  ''' attribute, and the tuple then points at the instance whose target keys are actually filled in.
  ''' </summary>
  Private Sub GetAssociatedInfoProfileAttributes(ByVal aRndvWtIp As RndvWtIp, ByVal aIpTransferObject As IpTransferObject)
    Dim lWtInfoProfileAuRelations = SourceUnitOfWork.WorksheetTypeInfoProfileAttributes.Read.
      Where(Function(x) x.WT = aRndvWtIp.WT AndAlso x.VERSION = aRndvWtIp.VERSION AndAlso x.IP = aRndvWtIp.IP AndAlso x.IP_VERSION = aRndvWtIp.IP_VERSION).ToArray
    Dim lAttributes = New List(Of RndvAu)

    For Each lWtInfoProfileAu As RndvWtIpAu In lWtInfoProfileAuRelations
      Dim lAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lWtInfoProfileAu.AU, lWtInfoProfileAu.AU_VERSION)
      Dim lAuTransferObject As New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

      'Test if AuTransferObject is already added to the list of AssociatedAttributes.
      If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
        'Add AuObjectTransferObject if it isn't already inside AssociatedAttributes.
        AssociatedAttributes.Add(lAuTransferObject)
      Else
        'Use existing AuTransferObject from AssociatedAttributes.
        lAuTransferObject = CType(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First(), AuTransferObject)
      End If

      'Add RndvAu to AssociatedInfoProfileAttributes so that relation can be established at transfer script.
      AssociatedInfoProfileAttributes.Add(New Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu)(aIpTransferObject, lAuTransferObject, lWtInfoProfileAu))
      lAttributes.Add(lAttribute)
    Next
  End Sub

  ''' <summary>
  ''' Deduplicates profiles with InfoProfileComparer. The profile attribute links are read once per
  ''' distinct profile, using the keys of the first link row that reached it.
  ''' </summary>
  Private Sub GetAssociatedInfoProfiles()
    Dim lInfoProfileList As New List(Of RndvIp)

    For Each lAssociatedInfoProfile In ObjectFromSourceDB.RndvWtIp
      Dim lInfoProfile = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lAssociatedInfoProfile.IP, lAssociatedInfoProfile.IP_VERSION)

      If Not lInfoProfileList.Contains(lInfoProfile, New InfoProfileComparer) Then
        Dim lIpTransferObject As New IpTransferObject(lInfoProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
        AssociatedInfoProfiles.Add(lIpTransferObject)
        GetAssociatedInfoProfileAttributes(lAssociatedInfoProfile, lIpTransferObject)

        lInfoProfileList.Add(lInfoProfile)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Any row that references a sample instance (SC) stops the whole transfer. Rows with a sample
  ''' type but no sample type version are skipped and produce no StTransferObject.
  ''' </summary>
  Private Sub GetAssociatedSampleTypes()
    Dim lSampleTypeList As New List(Of RndvSt)

    'Raise error if samples are referenced by worksheet type.
    If ObjectFromSourceDB.RndvWtRows.Any(Function(x) x.SC.HasValue) Then
      Logger.Instance.ErrorFormat("Cannot transfer {0} because sample instance is referenced in worksheet type", SourceSyncObjectDTO.GetIdentityInformation)
      Throw New SynchronizationException("Cannot transfer {0} because sample instance is referenced in worksheet type", SourceSyncObjectDTO.GetIdentityInformation)
    End If

    For Each lAssociatedSampleType In ObjectFromSourceDB.RndvWtRows
      If lAssociatedSampleType.ST.HasValue Then
        If lAssociatedSampleType.ST_VERSION.HasValue Then
          Dim lSampleType = SyncCommon.GetSampleTypeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedSampleType.ST.Value, lAssociatedSampleType.ST_VERSION)

          ' Deduplicates with SampleTypeComparer, so several rows using the same sample type share
          ' one transfer object.
          If Not lSampleTypeList.Contains(lSampleType, New SampleTypeComparer) Then
            Dim lStTransferObject As New StTransferObject(lSampleType, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
            AssociatedSampleTypes.Add(lStTransferObject)
            lSampleTypeList.Add(lSampleType)
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' A layout id of Nothing, zero or below means no layout. A positive id that is absent from the
  ''' source database throws instead of being ignored.
  ''' </summary>
  Private Sub GetAssociatedLayout()
    If ObjectFromSourceDB.WS_LY.HasValue AndAlso ObjectFromSourceDB.WS_LY > 0 Then
      Dim lLayout = SourceUnitOfWork.LayoutRepository.Read.FirstOrDefault(Function(x) x.LY = ObjectFromSourceDB.WS_LY.Value)

      If lLayout IsNot Nothing Then
        ReferencedLayout = New LyTransferObject(lLayout, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
      Else
        Logger.Instance.ErrorFormat("The referenced layout with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.WS_LY, SourceSyncObjectDTO.GetIdentityInformation)
        Throw New SynchronizationException("The referenced layout with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.WS_LY.ToString, SourceSyncObjectDTO.GetIdentityInformation)
      End If
    End If
  End Sub

  Private Sub TransferWtAuAssociation(ByVal aAssociatedAuTransferObject As AuTransferObject)
    ' Only rows whose attribute resolves to the version of this transfer object are recreated
    ' for it.
    Dim lListOfAssociatedWtAus = ObjectFromSourceDB.RndvWtAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
    x.WT = ObjectFromSourceDB.WT AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso
    SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAssociatedAuTransferObject.ObjectFromSourceDB.VERSION).ToList
    If lListOfAssociatedWtAus IsNot Nothing AndAlso lListOfAssociatedWtAus.Count > 0 Then
      For Each lWtAu In lListOfAssociatedWtAus
        'Set version depending on if the attribute is versioned or not.
        Dim lAuVersion = Convert.ToDecimal(IIf(lWtAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION),
                                           CultureInfo.InvariantCulture)
        Dim lNewWtAu = New RndvWtAu With {
          .WT = NewTargetObjectToTransfer.WT,
          .VERSION = NewTargetObjectToTransfer.VERSION,
          .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
          .AU_VERSION = lAuVersion,
          .AUSEQ = lWtAu.AUSEQ,
          .VALUE = lWtAu.VALUE
        }
        TargetUnitOfWork.WorksheetTypeAttributes.Create(lNewWtAu)
        ' Copies the language entities of the source link row onto the new target link row.
        TransferLanguageEntities(lWtAu, lNewWtAu)
      Next
    End If
  End Sub

  Private Sub TransferWtIpAssociation(ByVal aAssociatedIpTranferObject As IpTransferObject)
    ' Matches on IP only, not on IP_VERSION, so every source link to this profile is recreated,
    ' one target row each.
    Dim lListOfAssociatedWtIps = ObjectFromSourceDB.RndvWtIp.Where(Function(x) x.IP = aAssociatedIpTranferObject.ObjectFromSourceDB.IP AndAlso
    x.WT = ObjectFromSourceDB.WT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToList
    If lListOfAssociatedWtIps IsNot Nothing AndAlso lListOfAssociatedWtIps.Count > 0 Then
      For Each lWtIp In lListOfAssociatedWtIps
        'Set version depending on if the info profile is versioned or not.
        Dim lIpVersion = Convert.ToDecimal(IIf(lWtIp.IP_VERSION = -1, -1, aAssociatedIpTranferObject.NewTargetObjectToTransfer.VERSION),
                                           CultureInfo.InvariantCulture)
        ' The copy keeps SEQ, POSITION and the frequency settings; the key columns it also carries
        ' are overwritten on the next lines.
        Dim lNewWtIp = GetShallowCopyRndvWtIp(lWtIp)
        lNewWtIp.WT = NewTargetObjectToTransfer.WT
        lNewWtIp.VERSION = NewTargetObjectToTransfer.VERSION
        lNewWtIp.IP = aAssociatedIpTranferObject.NewTargetObjectToTransfer.IP
        lNewWtIp.IP_VERSION = lIpVersion

        'Set Assignment frequency specific properties.
        SetWtIpAssignmentFrequencyProperties(lNewWtIp, aAssociatedIpTranferObject.ObjectFromTargetDB)

        TargetUnitOfWork.WorksheetTypeInfoProfiles.Create(lNewWtIp)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Resets the scheduling counters and restores them only if this worksheet type and the profile
  ''' already exist on the target and the matching target assignment has identical frequency
  ''' settings. For example, the same FREQ_TP, FREQ_UNIT, INVERT_FREQ and FREQ_VAL keep LAST_SCHED,
  ''' LAST_CNT and LAST_VAL; any difference leaves the counters reset.
  ''' </summary>
  Private Sub SetWtIpAssignmentFrequencyProperties(ByRef aNewTargetWtIp As RndvWtIp, ByVal aIpObjectFromTargetDB As RndvIp)
    'Set assignment frequency properties to default values.
    aNewTargetWtIp.LAST_SCHED = Nothing
    aNewTargetWtIp.LAST_CNT = 0
    aNewTargetWtIp.LAST_VAL = Nothing

    'Check if worksheet type already exists in the target database.
    If ObjectFromTargetDB IsNot Nothing AndAlso aIpObjectFromTargetDB IsNot Nothing Then
      ' Copied to a local because a ByRef parameter cannot be used inside a lambda in Visual
      ' Basic.
      Dim lSeq As Decimal = aNewTargetWtIp.SEQ

      'Get Assosiated info profiles of the copied worksheet type.
      Dim lAssociatedInfoProfiles As IEnumerable(Of RndvWtIp) = ObjectFromTargetDB.RndvWtIp.
        Where(Function(x) x.WT = ObjectFromTargetDB.WT AndAlso x.VERSION = ObjectFromTargetDB.VERSION AndAlso x.IP = aIpObjectFromTargetDB.IP AndAlso (x.IP_VERSION = aIpObjectFromTargetDB.VERSION OrElse x.IP_VERSION = -1) AndAlso x.SEQ = lSeq)

      'Check if there is one associated info profile (alwaz should be)
      If lAssociatedInfoProfiles IsNot Nothing AndAlso lAssociatedInfoProfiles.Count > 0 Then
        ' When several target rows match, only the first is compared.
        Dim lOriginalIpAssignment As RndvWtIp = lAssociatedInfoProfiles.First
        If aNewTargetWtIp.FREQ_TP = lOriginalIpAssignment.FREQ_TP AndAlso
          aNewTargetWtIp.FREQ_UNIT = lOriginalIpAssignment.FREQ_UNIT AndAlso
          aNewTargetWtIp.INVERT_FREQ = lOriginalIpAssignment.INVERT_FREQ AndAlso
          aNewTargetWtIp.FREQ_VAL = lOriginalIpAssignment.FREQ_VAL Then
          aNewTargetWtIp.LAST_SCHED = lOriginalIpAssignment.LAST_SCHED
          aNewTargetWtIp.LAST_CNT = lOriginalIpAssignment.LAST_CNT
          aNewTargetWtIp.LAST_VAL = lOriginalIpAssignment.LAST_VAL
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Each source row is recreated under the new target WT and VERSION. ROWNR, ST_VERSION and the
  ''' other columns are copied unchanged, and only ST is remapped.
  ''' </summary>
  Private Sub TransferWtRows()
    'Transfer the Wt rows by creating them again.
    If ObjectFromSourceDB.RndvWtRows IsNot Nothing AndAlso ObjectFromSourceDB.RndvWtRows.Count > 0 Then
      For Each lAssociatedWtRows In ObjectFromSourceDB.RndvWtRows
        Dim lNewWtRows = GetShallowCopyRndvWtRows(lAssociatedWtRows)
        lNewWtRows.WT = NewTargetObjectToTransfer.WT
        lNewWtRows.VERSION = NewTargetObjectToTransfer.VERSION

        'Find sample type (new target id) and set it to RndvWtRows if referenced sample type is transferred.
        If lAssociatedWtRows.ST.HasValue Then
          lNewWtRows.ST = GetNewStId(lAssociatedWtRows.ST)
        End If

        TargetUnitOfWork.WorksheetTypeRows.Create(lNewWtRows)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Returns the id unchanged when it is Nothing, not positive, or not the source ST of any
  ''' associated sample type. For example, a row ST of 7 whose sample type has target ST 42 returns
  ''' 42. Rows without a sample type version were never collected, so they keep the source id.
  ''' </summary>
  Private Function GetNewStId(aOldId As Decimal?) As Decimal?
    Dim lNewId As Decimal? = aOldId
    If aOldId.HasValue AndAlso aOldId.Value > 0 Then
      For Each lAssociatedStObject As StTransferObject In AssociatedSampleTypes
        Dim lSampleTypeId = lAssociatedStObject.ObjectFromSourceDB.ST

        If lSampleTypeId = aOldId Then
          lNewId = lAssociatedStObject.NewTargetObjectToTransfer.ST
          Exit For
        End If
      Next
    End If

    Return lNewId
  End Function

  ''' <summary>
  ''' Builds one target info profile attribute link from a tuple. IP_VERSION and AU_VERSION each
  ''' stay -1 when unversioned and otherwise take the version of the target profile or attribute.
  ''' SEQ, AUSEQ and VALUE are copied from the source row.
  ''' </summary>
  Private Sub TransferWtIpAuAssociations(ByVal aTuple As Tuple(Of IpTransferObject, AuTransferObject, RndvWtIpAu))
    Dim lNewWtIpAu = New RndvWtIpAu With {
      .WT = NewTargetObjectToTransfer.WT,
      .VERSION = NewTargetObjectToTransfer.VERSION,
      .IP = aTuple.Item1.NewTargetObjectToTransfer.IP,
      .IP_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.IP_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
      .SEQ = aTuple.Item3.SEQ,
      .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
      .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
      .AUSEQ = aTuple.Item3.AUSEQ,
      .VALUE = aTuple.Item3.VALUE
    }

    TargetUnitOfWork.WorksheetTypeInfoProfileAttributes.Create(lNewWtIpAu)
    ' Copies the language entities of the source three-way link onto the new row.
    TransferLanguageEntities(aTuple.Item3, lNewWtIpAu)
  End Sub

  ''' <summary>
  ''' Copies all listed columns, including the source LAST_SCHED, LAST_CNT and LAST_VAL. In
  ''' TransferWtIpAssociation these are then reset or restored by
  ''' SetWtIpAssignmentFrequencyProperties.
  ''' </summary>
  Private Function GetShallowCopyRndvWtIp(ByVal aRndvWtIp As RndvWtIp) As RndvWtIp
    Return New RndvWtIp With {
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
  ''' Copies the row's scalar columns; TransferWtRows then replaces WT and VERSION and remaps ST.
  ''' </summary>
  Private Function GetShallowCopyRndvWtRows(ByVal aRndvWtSt As RndvWtRows) As RndvWtRows
    Return New RndvWtRows With {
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
