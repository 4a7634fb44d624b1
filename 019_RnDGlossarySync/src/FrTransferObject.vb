' Copies a frame (RndvFr) and its associations from a source unit of work into a target unit of
' work as one step of a versioned synchronization. It first decides whether the target already
' holds the same FR_VERSION and checks that the frame's creator exists as a target user. It then
' gathers child transfer objects for the referenced specification type, directly linked
' attributes, info profiles and info-profile attributes. After the children and the frame have
' target entities, TransferAssociations writes new association rows that point at those target
' ids. GetAssociatedTransferObjects must run before TransferAssociations, which checks a flag and
' throws otherwise.
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Glossary.Sync.Common
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Model.Repo.Interfaces
Imports RnD.Glossary.Sync.Comparers
Imports RnD.BusinessLayer.Interfaces.Model

Public Class FrTransferObject
  Inherits GenericTransferObjectWithversioning(Of RndvFr, RndvFrHs)

#Region "Properties"
  ''' <summary>
  ''' GetAssociatedTransferObjects sets this to True; TransferAssociations refuses to run while it
  ''' is False.
  ''' </summary>
  Protected Overrides Property GetAssociationsInvoked As Boolean

  ''' <summary>
  ''' The As New initializers create the lists for both constructors, so neither constructor needs
  ''' to set them up.
  ''' </summary>
  Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
  Protected Overridable Property AssociatedInfoProfiles As New List(Of ITransferObject)
  ''' <summary>
  ''' Holds one entry per source RndvFrIpAu row, pairing the info profile and attribute transfer
  ''' objects that give target ids with the source row that gives the other columns.
  ''' </summary>
  Protected Overridable Property AssociatedInfoProfileAttributes As New List(Of Tuple(Of IpTransferObject, AuTransferObject, RndvFrIpAu))

  ''' <summary>
  ''' Holds the StypeTransferObject for the frame's STYPE once GetReferencedSpecificationType has
  ''' run.
  ''' </summary>
  Protected Overridable Property ReferencedSpecificationType As ITransferObject
  Protected Overridable Property ReferencedData As New List(Of ITransferObject)


  Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvFrHs)
    Get
      ' Target-side repository for the frame history rows written by this transfer.
      Return TargetUnitOfWork.FrameHistoryRepository
    End Get
  End Property

  Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvFr)
    Get
      Return TargetUnitOfWork.FrameRepository
    End Get
  End Property


#End Region

#Region "Constructors"
  Public Sub New()
    MyBase.New
  End Sub

  Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
    MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
  End Sub
#End Region

  ''' <summary>
  ''' Returns False only when source frame, target context and target frame all exist and the
  ''' FR_VERSION values match. Example: source 6 with target 6 skips; with target 5 it transfers.
  ''' Any missing piece means transfer.
  ''' </summary>
  Public Overrides Function CheckIfMustBeTransfered() As Boolean

    If ObjectFromSourceDB IsNot Nothing AndAlso ContextExistsInTargetDb() AndAlso ObjectFromTargetDB IsNot Nothing Then
      If ObjectFromTargetDB.FR_VERSION = ObjectFromSourceDB.FR_VERSION Then
        ' Reusing the target frame gives dependents and association copying valid target ids even
        ' when nothing is copied.
        NewTargetObjectToTransfer = ObjectFromTargetDB
        Logger.Instance.Info(String.Format("Skipped synchronization of {0}. No changes were detected.", SourceSyncObjectDTO.GetIdentityInformation()))
        Return False
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' Beyond the base checks, a source CREATED_BY id must map through its username to a user in the
  ''' target database, or a SynchronizationException is thrown. An empty CREATED_BY passes.
  ''' </summary>
  Public Overrides Sub CheckTransferability()
    MyBase.CheckTransferability()

    If ObjectFromSourceDB.CREATED_BY.HasValue Then
      Dim lUsername As String = SyncCommon.GetUserName(SourceUnitOfWork, ObjectFromSourceDB.CREATED_BY.Value)
      If SyncCommon.GetUserByUsername(TargetUnitOfWork, lUsername) Is Nothing Then
        Throw New SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""", lUsername, TargetUnitOfWork.GetDatabaseConnectionName())
      End If
    End If


  End Sub

#Region "Private methods"

  ''' <summary>
  ''' The history row gets FR and FR_VERSION from the written target frame, the target context id,
  ''' and the description text of What.FrameTransferred as WHAT.
  ''' </summary>
  Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvFr, aTargetHistoryEntity As RndvFrHs)
    aTargetHistoryEntity.FR = aTargetEntity.FR
    aTargetHistoryEntity.FR_VERSION = aTargetEntity.FR_VERSION
    aTargetHistoryEntity.CONTEXT = TargetContextId
    aTargetHistoryEntity.WHAT = What.FrameTransferred.GetDescription()
  End Sub

  ''' <summary>
  ''' Stores the access rights of the source frame's FR, FR_VERSION and CONTEXT in EventDetails;
  ''' with no rows, EventDetails is an empty array.
  ''' </summary>
  Protected Overrides Sub GetAccessRights(aSourceEntity As RndvFr)
    Dim lAccessRights As New List(Of CustomKeyValuePair(Of String, Object))
    Dim lDbSet = SourceUnitOfWork.FrameAccessRights.Read.Where(Function(x) x.FR = aSourceEntity.FR AndAlso x.FR_VERSION = aSourceEntity.FR_VERSION AndAlso x.CONTEXT = aSourceEntity.CONTEXT)
    If lDbSet IsNot Nothing AndAlso lDbSet.Count() > 0 Then
      lAccessRights = GetAccessRightsFromList(lDbSet)
    End If
    EventDetails = lAccessRights.ToArray()
  End Sub

  ''' <summary>
  ''' Throws when the operational lifecycle is missing from the target, after reading its NAME from
  ''' the source for the message. SP_LC and SP_LC_VERSION are read with .Value on this path.
  ''' </summary>
  Protected Overrides Sub OperationalLifecycleExists()
    If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SP_LC, ObjectFromSourceDB.SP_LC_VERSION) Then
      Dim lLifeCycle = SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = ObjectFromSourceDB.SP_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SP_LC_VERSION.Value).FirstOrDefault()
      Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lLifeCycle.NAME} and version = {ObjectFromSourceDB.SP_LC_VERSION} does not exist on the target database.")
      Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lLifeCycle.NAME} and version = {ObjectFromSourceDB.SP_LC_VERSION} does not exist on the target database.")
    End If
  End Sub

  ''' <summary>
  ''' Replaces SP_LC and SP_LC_VERSION with the resolved target lifecycle's ids, or with 0 for both
  ''' when none resolves.
  ''' </summary>
  Protected Overrides Sub ResolveOperationalLifecycle(ByRef aTransferObject As RndvFr)
    Dim lLifeCycleTarget As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aTransferObject.SP_LC, aTransferObject.SP_LC_VERSION)
    aTransferObject.SP_LC = If(lLifeCycleTarget IsNot Nothing, lLifeCycleTarget.LC, 0)
    aTransferObject.SP_LC_VERSION = If(lLifeCycleTarget IsNot Nothing, lLifeCycleTarget.VERSION, 0)
  End Sub

  ''' <summary>
  ''' Keeps the source FR, moves the frame to the target context, takes the target STYPE id and maps
  ''' the creator to the target user's US id. It throws when that user is missing.
  ''' </summary>
  Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvFr, aSourceEntity As RndvFr)
    aTargetEntity.FR = aSourceEntity.FR
    aTargetEntity.CONTEXT = TargetContextId
    aTargetEntity = SetReferencedSpecificationTypeInTargetEntity(aTargetEntity)

    If aSourceEntity.CREATED_BY.HasValue Then
      Dim lUsername As String = SyncCommon.GetUserName(SourceUnitOfWork, aSourceEntity.CREATED_BY.Value)
      Dim TargetUser As RndvUs = SyncCommon.GetUserByUsername(TargetUnitOfWork, lUsername)
      If TargetUser Is Nothing Then Throw New SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""", lUsername, TargetUnitOfWork.GetDatabaseConnectionName())
      aTargetEntity.CREATED_BY = TargetUser.US
    End If
  End Sub
  ''' <summary>
  ''' Same steps with FR taken from aID; the creator comes from ObjectFromSourceDB because no source
  ''' entity is passed.
  ''' </summary>
  Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvFr, aID As Decimal)
    aTargetEntity.FR = aID
    aTargetEntity.CONTEXT = TargetContextId
    aTargetEntity = SetReferencedSpecificationTypeInTargetEntity(aTargetEntity)

    If ObjectFromSourceDB.CREATED_BY.HasValue Then
      Dim lUsername As String = SyncCommon.GetUserName(SourceUnitOfWork, ObjectFromSourceDB.CREATED_BY.Value)
      Dim TargetUser As RndvUs = SyncCommon.GetUserByUsername(TargetUnitOfWork, lUsername)
      If TargetUser Is Nothing Then Throw New SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""", lUsername, TargetUnitOfWork.GetDatabaseConnectionName())
      aTargetEntity.CREATED_BY = TargetUser.US
    End If
  End Sub

  Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
    ' CType throws InvalidCastException when the argument is not an FrTransferObject.
    NewTargetObjectToTransfer = CType(aTransferObject, FrTransferObject).NewTargetObjectToTransfer
  End Sub

  ''' <summary>
  ''' Creates the direct attribute rows, then the info profile rows, then the info-profile attribute
  ''' rows. Every helper reads NewTargetObjectToTransfer of this frame and of the child objects, so
  ''' those must be populated first.
  ''' </summary>
  Protected Overrides Sub TransferAssociations()

    If Not GetAssociationsInvoked Then
      Logger.Instance.Error("Association transfer can not execute without getting associations.")
      Throw New SynchronizationException("Association transfer can not execute without getting associations.")
    End If

    For Each lAuTransferObject As AuTransferObject In AssociatedAttributes
      TransferFrAuAssociation(lAuTransferObject)
    Next

    For Each lIpTransferObject As IpTransferObject In AssociatedInfoProfiles
      TransferFrIpAssociation(lIpTransferObject)
    Next

    For Each lIpAuTransferObject In AssociatedInfoProfileAttributes
      TransferFrIpAuAssociations(lIpAuTransferObject)
    Next
  End Sub


  Protected Overrides Function GetReferencedData() As List(Of ITransferObject)

    ' Builds the specification-type transfer object before it is added; nothing is added when
    ' there is no source frame.
    GetReferencedSpecificationType()

    If ReferencedSpecificationType IsNot Nothing Then
      ReferencedData.Add(ReferencedSpecificationType)
    End If

    Return ReferencedData

  End Function

  ''' <summary>
  ''' Resolves the frame's STYPE in the source. A missing row is logged and raised as a
  ''' SynchronizationException, stopping the frame's sync.
  ''' </summary>
  Private Sub GetReferencedSpecificationType()
    If ObjectFromSourceDB IsNot Nothing Then
      Dim lSpecType As RndvStype = SourceUnitOfWork.SpecificationTypeRepository.Read().
                                                      Where(Function(x) x.STYPE = ObjectFromSourceDB.STYPE).FirstOrDefault()
      If lSpecType IsNot Nothing Then
        ReferencedSpecificationType = New StypeTransferObject(lSpecType, SourceUnitOfWork, TargetUnitOfWork, Me.SyncCommon, Me.LanguageEntityTransferer)
      Else
        Logger.Instance.ErrorFormat("The referenced specification type with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.STYPE, SourceSyncObjectDTO.GetIdentityInformation())
        Throw New SynchronizationException("The referenced specification type with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.STYPE.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
      End If
    End If
  End Sub

  Protected Overrides Sub TransferRelatedData()
    'Nothing to do
  End Sub

  ''' <summary>
  ''' Copies the scalar columns of the source frame into a new RndvFr. The RndvFrAu and RndvFrIp
  ''' collections are not copied because TransferAssociations recreates those rows.
  ''' </summary>
  Protected Overrides Function GetSourceObjectShallowCopy() As RndvFr
    Return New RndvFr With {.ACTIVE = ObjectFromSourceDB.ACTIVE,
                               .ALLOW_ANY_IP = ObjectFromSourceDB.ALLOW_ANY_IP,
                               .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                               .AR = ObjectFromSourceDB.AR,
                               .CONTEXT = ObjectFromSourceDB.CONTEXT,
                               .CREATED_BY = ObjectFromSourceDB.CREATED_BY,
                               .CREATED_ON = ObjectFromSourceDB.CREATED_ON,
                               .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                               .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                               .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                               .FR = ObjectFromSourceDB.FR,
                               .FR_VALUE = ObjectFromSourceDB.FR_VALUE,
                               .FR_VERSION = ObjectFromSourceDB.FR_VERSION,
                               .IMG_LINK = ObjectFromSourceDB.IMG_LINK,
                               .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                               .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                               .LC = ObjectFromSourceDB.LC,
                               .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                               .SP_LC = ObjectFromSourceDB.SP_LC,
                               .SP_LC_VERSION = ObjectFromSourceDB.SP_LC_VERSION,
                               .SS = ObjectFromSourceDB.SS,
                               .STYPE = ObjectFromSourceDB.STYPE,
                               .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED}
  End Function

  ''' <summary>
  ''' Direct attributes are gathered first, so the info-profile pass can find and reuse them by
  ''' short description and version.
  ''' </summary>
  Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
    GetAssociatedAttributes()
    GetAssociatedInfoProfiles()

    AssociatedTransferObjects.AddRange(AssociatedAttributes)
    AssociatedTransferObjects.AddRange(AssociatedInfoProfiles)
    GetAssociationsInvoked = True
    Return AssociatedTransferObjects
  End Function

  ''' <summary>
  ''' Sets STYPE from the specification type's target entity when one exists; otherwise the entity's
  ''' STYPE is left as it was. Returns the same entity it received.
  ''' </summary>
  Private Function SetReferencedSpecificationTypeInTargetEntity(aTargetEntity As RndvFr) As RndvFr
    If ReferencedSpecificationType IsNot Nothing Then
      Dim lReferencedSpecificationTypeTO As StypeTransferObject = CType(ReferencedSpecificationType, StypeTransferObject)
      If lReferencedSpecificationTypeTO IsNot Nothing AndAlso lReferencedSpecificationTypeTO.NewTargetObjectToTransfer IsNot Nothing Then
        aTargetEntity.STYPE = lReferencedSpecificationTypeTO.NewTargetObjectToTransfer.STYPE
      End If
    End If
    Return aTargetEntity
  End Function

  ''' <summary>
  ''' InfoProfileComparer deduplicates profiles, so a profile linked by several RndvFrIp rows gets
  ''' one transfer object. Its attributes are gathered from the first such row.
  ''' </summary>
  Private Sub GetAssociatedInfoProfiles()
    Dim lInfoProfileList As New List(Of RndvIp)
    For Each lFrIpAssociation As RndvFrIp In ObjectFromSourceDB.RndvFrIp
      Dim lInfoProfile As RndvIp = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lFrIpAssociation.IP, lFrIpAssociation.IP_VERSION)
      If Not lInfoProfileList.Contains(lInfoProfile, New InfoProfileComparer) Then
        Dim lIpSyncObj As New IpTransferObject(lInfoProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer)
        AssociatedInfoProfiles.Add(lIpSyncObj)
        GetAssociatedInfoProfileAttributes(lFrIpAssociation, lIpSyncObj)
        lInfoProfileList.Add(lInfoProfile)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Queries FrIpAu rows by frame key, IP and IP_VERSION without SEQ. When several SEQs share those
  ''' keys, they are all picked up from one call.
  ''' </summary>
  Private Sub GetAssociatedInfoProfileAttributes(aRndvFrIp As RndvFrIp, aIpTransferObject As IpTransferObject)
    Dim lRndvFrIpAus As List(Of RndvFrIpAu) = SourceUnitOfWork.FrameInfoProfileAttributes.Read.
      Where(Function(x) x.FR = aRndvFrIp.FR AndAlso x.FR_VERSION = aRndvFrIp.FR_VERSION AndAlso x.CONTEXT = aRndvFrIp.CONTEXT AndAlso x.IP = aRndvFrIp.IP AndAlso x.IP_VERSION = aRndvFrIp.IP_VERSION).ToList()
    Dim lAttributeList As New List(Of RndvAu)
    For Each lFrIpAu As RndvFrIpAu In lRndvFrIpAus
      Dim lAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lFrIpAu.AU, lFrIpAu.AU_VERSION)
      Dim lAuTransferObject As New AuTransferObject(lAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer)
      ' An attribute with the same short description and version already in AssociatedAttributes
      ' is reused, so it is transferred once and every tuple shares its target id.
      If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
        AssociatedAttributes.Add(lAuTransferObject)
      Else
        lAuTransferObject = CType(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First(), AuTransferObject)
      End If
      ' Each source FrIpAu row gets a tuple even when its attribute was reused, so each row is
      ' recreated later.
      AssociatedInfoProfileAttributes.Add(New Tuple(Of IpTransferObject, AuTransferObject, RndvFrIpAu)(aIpTransferObject, lAuTransferObject, lFrIpAu))
      lAttributeList.Add(lAu)
    Next
  End Sub

  ''' <summary>
  ''' One AuTransferObject is created per source RndvFrAu row, from the attribute that the row's AU
  ''' and AU_VERSION resolve to.
  ''' </summary>
  Private Sub GetAssociatedAttributes()
    For Each lAttributeAssociation As RndvFrAu In ObjectFromSourceDB.RndvFrAu
      Dim lAttribute As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lAttributeAssociation.AU, lAttributeAssociation.AU_VERSION)
      AssociatedAttributes.Add(New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer))
    Next
  End Sub

  Private Sub TransferFrAuAssociation(aTransferObject As AuTransferObject)
    ' Besides matching AU and frame key, each row's AU/AU_VERSION must resolve to an attribute
    ' whose VERSION equals this transfer object's. Example: two rows with AU 10 resolving to
    ' versions 1 and 2; the object for version 2 copies only the second row. The resolving lookup
    ' runs once per row.
    Dim lFrAuAssociations As List(Of RndvFrAu) = ObjectFromSourceDB.RndvFrAu.Where(Function(x) x.AU = aTransferObject.ObjectFromSourceDB.AU AndAlso x.FR = ObjectFromSourceDB.FR AndAlso x.FR_VERSION = ObjectFromSourceDB.FR_VERSION AndAlso x.CONTEXT = ObjectFromSourceDB.CONTEXT AndAlso
                                                                                   SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aTransferObject.ObjectFromSourceDB.VERSION).ToList()
    For Each lFrAu As RndvFrAu In lFrAuAssociations
      Dim lAddRndvFrAu As New RndvFrAu With {.FR = NewTargetObjectToTransfer.FR,
                                             .FR_VERSION = NewTargetObjectToTransfer.FR_VERSION,
                                             .CONTEXT = lFrAu.CONTEXT,
                                             .AU = aTransferObject.NewTargetObjectToTransfer.AU,
                                             .AU_VERSION = If(lFrAu.AU_VERSION = -1, -1, aTransferObject.NewTargetObjectToTransfer.VERSION),
                                             .AUSEQ = lFrAu.AUSEQ,
                                             .VALUE = lFrAu.VALUE}
      TargetUnitOfWork.FrameAttributes.Create(lAddRndvFrAu)
      ' Carries the source row's language entities over to the new row.
      TransferLanguageEntities(lFrAu, lAddRndvFrAu)
    Next
  End Sub

  Private Sub TransferFrIpAssociation(aTransferObject As IpTransferObject)
    ' Selects source FrIp rows for this info profile's IP across all IP versions and SEQ values,
    ' limited to this frame's key.
    Dim lFrIpAssociations As List(Of RndvFrIp) = ObjectFromSourceDB.RndvFrIp.Where(Function(x) x.IP = aTransferObject.ObjectFromSourceDB.IP AndAlso x.FR = ObjectFromSourceDB.FR AndAlso x.FR_VERSION = ObjectFromSourceDB.FR_VERSION AndAlso x.CONTEXT = ObjectFromSourceDB.CONTEXT).ToList()
    For Each lFrIp As RndvFrIp In lFrIpAssociations
      ' The copy lacks FR, FR_VERSION, FR_VALUE, IP and IP_VERSION; the following lines take them
      ' from the target objects.
      Dim lAddRndvFrIp As RndvFrIp = GetShallowCopyRndvFrIp(lFrIp)
      lAddRndvFrIp.FR = NewTargetObjectToTransfer.FR
      lAddRndvFrIp.FR_VERSION = NewTargetObjectToTransfer.FR_VERSION
      lAddRndvFrIp.FR_VALUE = NewTargetObjectToTransfer.FR_VALUE
      lAddRndvFrIp.IP = aTransferObject.NewTargetObjectToTransfer.IP
      lAddRndvFrIp.IP_VERSION = If(lFrIp.IP_VERSION = -1, -1, aTransferObject.NewTargetObjectToTransfer.VERSION)
      ' Replaces the copied LAST_SCHED, LAST_CNT and LAST_VAL with cleared values or with values
      ' from the matching target row.
      SetFrIpAssignmentFrequencyProperties(lAddRndvFrIp, aTransferObject.ObjectFromTargetDB)
      TargetUnitOfWork.FrameInfoProfiles.Create(lAddRndvFrIp)
    Next
  End Sub


  ''' <summary>
  ''' Copies the frequency, display and scheduling columns of an FrIp row; the caller sets the key
  ''' columns.
  ''' </summary>
  Private Function GetShallowCopyRndvFrIp(aRndvFrIp As RndvFrIp) As RndvFrIp
    Return New RndvFrIp With {.CONTEXT = aRndvFrIp.CONTEXT,
                              .DSP_TITLE = aRndvFrIp.DSP_TITLE,
                              .FREQ_TP = aRndvFrIp.FREQ_TP,
                              .FREQ_UNIT = aRndvFrIp.FREQ_UNIT,
                              .FREQ_VAL = aRndvFrIp.FREQ_VAL,
                              .IMG_LINK = aRndvFrIp.IMG_LINK,
                              .INHERIT_AU = aRndvFrIp.INHERIT_AU,
                              .INVERT_FREQ = aRndvFrIp.INVERT_FREQ,
                              .IS_PROTECTED = aRndvFrIp.IS_PROTECTED,
                              .LAST_CNT = aRndvFrIp.LAST_CNT,
                              .LAST_SCHED = aRndvFrIp.LAST_SCHED,
                              .LAST_VAL = aRndvFrIp.LAST_VAL,
                              .POSITION = aRndvFrIp.POSITION,
                              .SEQ = aRndvFrIp.SEQ}
  End Function

  ''' <summary>
  ''' Clears the schedule state of the new assignment, then restores it from the existing target
  ''' assignment with the same target IP, IP version (or -1) and SEQ, but only when its frequency
  ''' settings are unchanged.
  ''' </summary>
  Private Sub SetFrIpAssignmentFrequencyProperties(ByRef aNewTargetFrIp As RndvFrIp, aIpObjectFromTargetDB As RndvIp)
    aNewTargetFrIp.LAST_SCHED = Nothing
    aNewTargetFrIp.LAST_CNT = 0
    aNewTargetFrIp.LAST_VAL = Nothing

    ' Without a target frame or target info profile there is nothing to carry over, so the cleared
    ' state stays.
    If Me.ObjectFromTargetDB IsNot Nothing AndAlso aIpObjectFromTargetDB IsNot Nothing Then
      Dim lSeq As Decimal = aNewTargetFrIp.SEQ
      Dim lExistingTargetFrIp = Me.ObjectFromTargetDB.RndvFrIp.FirstOrDefault(Function(x) x.FR = Me.ObjectFromTargetDB.FR AndAlso
                                                                                          x.FR_VERSION = Me.ObjectFromTargetDB.FR_VERSION AndAlso
                                                                                          x.CONTEXT = Me.ObjectFromTargetDB.CONTEXT AndAlso
                                                                                          x.IP = aIpObjectFromTargetDB.IP AndAlso
                                                                                          (x.IP_VERSION = aIpObjectFromTargetDB.VERSION OrElse x.IP_VERSION = -1) AndAlso
                                                                                          x.SEQ = lSeq)
      If lExistingTargetFrIp IsNot Nothing Then
        ' Example: an existing row with FREQ_VAL 3 and LAST_CNT 7 keeps 7 when the new FREQ_VAL is
        ' also 3. A new FREQ_VAL of 4 leaves LAST_CNT 0 and LAST_SCHED empty.
        If aNewTargetFrIp.FREQ_TP = lExistingTargetFrIp.FREQ_TP AndAlso
           aNewTargetFrIp.FREQ_UNIT = lExistingTargetFrIp.FREQ_UNIT AndAlso
           aNewTargetFrIp.INVERT_FREQ = lExistingTargetFrIp.INVERT_FREQ AndAlso
           aNewTargetFrIp.FREQ_VAL = lExistingTargetFrIp.FREQ_VAL Then
          aNewTargetFrIp.LAST_SCHED = lExistingTargetFrIp.LAST_SCHED
          aNewTargetFrIp.LAST_CNT = lExistingTargetFrIp.LAST_CNT
          aNewTargetFrIp.LAST_VAL = lExistingTargetFrIp.LAST_VAL
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Builds one target FrIpAu row from the frame's new target ids, the target IP and AU of the
  ''' tuple's transfer objects, and the source row's CONTEXT, SEQ, AUSEQ and VALUE. IP_VERSION or
  ''' AU_VERSION of -1 stays -1.
  ''' </summary>
  Private Sub TransferFrIpAuAssociations(aIpAuTransferObject As Tuple(Of IpTransferObject, AuTransferObject, RndvFrIpAu))
    Dim lNewFrIpAu As New RndvFrIpAu With {.FR = NewTargetObjectToTransfer.FR,
                                           .FR_VERSION = NewTargetObjectToTransfer.FR_VERSION,
                                           .CONTEXT = aIpAuTransferObject.Item3.CONTEXT,
                                           .IP = aIpAuTransferObject.Item1.NewTargetObjectToTransfer.IP,
                                           .IP_VERSION = If(aIpAuTransferObject.Item3.IP_VERSION = -1, -1, aIpAuTransferObject.Item1.NewTargetObjectToTransfer.VERSION),
                                           .SEQ = aIpAuTransferObject.Item3.SEQ,
                                           .AU = aIpAuTransferObject.Item2.NewTargetObjectToTransfer.AU,
                                           .AU_VERSION = If(aIpAuTransferObject.Item3.AU_VERSION = -1, -1, aIpAuTransferObject.Item2.NewTargetObjectToTransfer.VERSION),
                                           .AUSEQ = aIpAuTransferObject.Item3.AUSEQ,
                                           .VALUE = aIpAuTransferObject.Item3.VALUE}
    TargetUnitOfWork.FrameInfoProfileAttributes.Create(lNewFrIpAu)
    ' Copies the source row's language entities onto the new row.
    TransferLanguageEntities(aIpAuTransferObject.Item3, lNewFrIpAu)
  End Sub

#End Region

End Class
