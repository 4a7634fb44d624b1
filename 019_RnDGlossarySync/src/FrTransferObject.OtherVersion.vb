' Synchronizes one frame (RndvFr) from a source unit of work into a target unit of work, filling
' in the frame-specific steps of the generic versioned transfer base. CheckIfMustBeTransfered
' decides whether a copy is needed at all. CheckTransferability requires the frame's creator to
' exist as a user in the target. GetReferencedData and GetAssociatedTransferObjects build child
' transfer objects for the specification type, attributes and info profiles of the source frame.
' TransferAssociations then recreates the frame-attribute, frame-info-profile and
' frame-info-profile-attribute rows in the target, swapping in the target ids held by each child's
' NewTargetObjectToTransfer. TransferAssociations throws unless GetAssociatedTransferObjects has
' run first.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo
Imports RnD.Model.Repo.Interfaces

''' <summary>
''' RndvFr is the frame entity and RndvFrHs the history row type handled by the versioning base.
''' </summary>
Public Class FrTransferObject
    Inherits TransferObjects.GenericTransferObjectWithversioning(Of RndvFr, RndvFrHs)

#Region "Properties"
    ''' <summary>
    ''' GetAssociatedTransferObjects sets this to True; TransferAssociations throws a
    ''' SynchronizationException while it is still False.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean
    ''' <summary>
    ''' Holds AuTransferObjects for attributes linked directly through RndvFrAu, plus attributes
    ''' first met through info-profile attribute rows.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As List(Of ITransferObject)
    Protected Overridable Property AssociatedInfoProfiles As List(Of ITransferObject)
    ''' <summary>
    ''' Holds one tuple per source RndvFrIpAu row. The info profile and attribute transfer objects
    ''' supply target IP and AU ids, and the source row supplies the remaining columns.
    ''' </summary>
    Protected Overridable Property AssociatedInfoProfileAttributes As List(Of Tuple(Of TransferObjects.IpTransferObject, TransferObjects.AuTransferObject, RndvFrIpAu))
    ''' <summary>
    ''' GetReferencedSpecificationType sets this to the StypeTransferObject for the frame's STYPE;
    ''' it stays Nothing until then.
    ''' </summary>
    Protected Overridable Property ReferencedSpecificationType As ITransferObject
    Protected Overridable Property ReferencedData As List(Of ITransferObject)
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvFrHs)
        Get
            ' Target-side repository for the frame history rows of this transfer.
            Return TargetUnitOfWork.FrameHistoryRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvFr)
        Get
            Return TargetUnitOfWork.FrameRepository
        End Get
    End Property
#End Region


    ''' <summary>
    ''' The property declarations have no initializers, so the lists are created here; the
    ''' association getters can then call Add without null checks.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AssociatedAttributes = New List(Of ITransferObject)
        AssociatedInfoProfiles = New List(Of ITransferObject)
        AssociatedInfoProfileAttributes = New List(Of Tuple(Of TransferObjects.IpTransferObject, TransferObjects.AuTransferObject, RndvFrIpAu))
        ReferencedData = New List(Of ITransferObject)
    End Sub


    ''' <summary>
    ''' After the base stores the DTO, both units of work and the helper services, the lists are set
    ''' up the same way as in the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        AssociatedAttributes = New List(Of ITransferObject)
        AssociatedInfoProfiles = New List(Of ITransferObject)
        AssociatedInfoProfileAttributes = New List(Of Tuple(Of TransferObjects.IpTransferObject, TransferObjects.AuTransferObject, RndvFrIpAu))
        ReferencedData = New List(Of ITransferObject)
    End Sub

#Region "Public Methods"
    ''' <summary>
    ''' Returns False only when the frame exists in the target context with the same FR_VERSION as
    ''' the source. A missing source object, missing target context or missing target frame all
    ''' return True. Example: source FR_VERSION 4 with target 4 gives False; with target 3 it gives
    ''' True.
    ''' </summary>
    Public Overrides Function CheckIfMustBeTransfered() As Boolean
        If ObjectFromSourceDB Is Nothing Then Return True
        If Not ContextExistsInTargetDb() Then Return True
        If ObjectFromTargetDB Is Nothing Then Return True
        'if source FR version is equal to target FR version then object is not transferable
        If ObjectFromTargetDB.FR_VERSION = ObjectFromSourceDB.FR_VERSION Then
            ' The existing target frame becomes the result, so code reading
            ' NewTargetObjectToTransfer, such as association copying, still gets target ids when
            ' nothing is copied.
            NewTargetObjectToTransfer = ObjectFromTargetDB
            Logger.Instance.Info($"Skipped synchronization of {SourceSyncObjectDTO.GetIdentityInformation()}. No changes were detected.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Adds a creator check to the base checks. The source CREATED_BY id is turned into a username,
    ''' and that username must resolve to a user in the target. Otherwise a SynchronizationException
    ''' names the username and the target connection. An empty CREATED_BY skips the check.
    ''' </summary>
    Public Overrides Sub CheckTransferability()
        MyBase.CheckTransferability()

        If ObjectFromSourceDB.CREATED_BY IsNot Nothing Then
            Dim lCreatedBy = SyncCommon.GetUserName(SourceUnitOfWork, ObjectFromSourceDB.CREATED_BY)
            Dim lUserInTarget = SyncCommon.GetUserByUsername(TargetUnitOfWork, lCreatedBy)
            If lUserInTarget Is Nothing Then Throw New SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""", lCreatedBy, TargetUnitOfWork.GetDatabaseConnectionName())
        End If

    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' The history row takes FR and FR_VERSION from the written target entity, the target context
    ''' id, and the description text of What.Frame as WHAT.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvFr, aTargetHistoryEntity As RndvFrHs)
        aTargetHistoryEntity.FR = aTargetEntity.FR
        aTargetHistoryEntity.FR_VERSION = aTargetEntity.FR_VERSION
        aTargetHistoryEntity.CONTEXT = TargetContextId
        aTargetHistoryEntity.WHAT = EnumExtensions.GetDescription(What.Frame)
    End Sub
    ''' <summary>
    ''' Collects the source access-right rows that match the frame's FR, FR_VERSION and CONTEXT and
    ''' stores them in EventDetails as key/value pairs. With no matching rows, EventDetails becomes
    ''' an empty array.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(aSourceEntity As RndvFr)
        Dim lListAU As New List(Of CustomKeyValuePair(Of String, Object))

        Dim lAUs = SourceUnitOfWork.FrameAccessRights.Read().Where(Function(x) x.FR = aSourceEntity.FR AndAlso x.FR_VERSION = aSourceEntity.FR_VERSION AndAlso x.CONTEXT = aSourceEntity.CONTEXT)

        If lAUs IsNot Nothing AndAlso lAUs.Count > 0 Then
            lListAU = GetAccessRightsFromList(lAUs)
        End If
        Me.EventDetails = lListAU.ToArray()
    End Sub

    ''' <summary>
    ''' Returns quietly when the SP_LC/SP_LC_VERSION lifecycle exists in the target. Otherwise it
    ''' reads the lifecycle NAME from the source so the log and the thrown SynchronizationException
    ''' can show it.
    ''' </summary>
    Protected Overrides Sub OperationalLifecycleExists()
        If SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SP_LC, ObjectFromSourceDB.SP_LC_VERSION) Then
            Return
        End If

        ' SP_LC and SP_LC_VERSION are read with .Value, so this path expects both to hold values.
        Dim lLcInSource = SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = ObjectFromSourceDB.SP_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SP_LC_VERSION.Value).FirstOrDefault()
        Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lLcInSource.NAME} and version = {ObjectFromSourceDB.SP_LC_VERSION} does not exist on the target database.")
        Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lLcInSource.NAME} and version = {ObjectFromSourceDB.SP_LC_VERSION} does not exist on the target database.")
    End Sub


    ''' <summary>
    ''' Rewrites SP_LC and SP_LC_VERSION on the entity being transferred to the ids of the matching
    ''' target lifecycle. When no lifecycle resolves, both become 0 instead of keeping the source
    ''' ids.
    ''' </summary>
    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aTransferObject As RndvFr)
        Dim lTargetLifecycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aTransferObject.SP_LC, aTransferObject.SP_LC_VERSION)

        aTransferObject.SP_LC = If(lTargetLifecycle IsNot Nothing, lTargetLifecycle.LC, CType(0, Decimal))
        aTransferObject.SP_LC_VERSION = If(lTargetLifecycle IsNot Nothing, lTargetLifecycle.VERSION, CType(0, Decimal))
    End Sub

    ''' <summary>
    ''' Fills the target frame: it keeps the source FR id, moves the frame into the target context,
    ''' swaps in the target STYPE id and maps CREATED_BY to the target user's US id.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvFr, aSourceEntity As RndvFr)
        aTargetEntity.FR = aSourceEntity.FR
        aTargetEntity.CONTEXT = TargetContextId

        'resolve associations and set referenced object id's
        aTargetEntity = SetReferencedSpecificationTypeInTargetEntity(aTargetEntity)

        If aSourceEntity.CREATED_BY IsNot Nothing Then
            Dim lCreatedBy = SyncCommon.GetUserName(SourceUnitOfWork, aSourceEntity.CREATED_BY)
            Dim lUserInTarget = SyncCommon.GetUserByUsername(TargetUnitOfWork, lCreatedBy)
            ' Repeats the lookup from CheckTransferability because this step needs the target
            ' user's id, not just proof that the user exists.
            If lUserInTarget Is Nothing Then Throw New SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""", lCreatedBy, TargetUnitOfWork.GetDatabaseConnectionName())
            aTargetEntity.CREATED_BY = lUserInTarget.US
        End If
    End Sub
    ''' <summary>
    ''' Same as the overload above, except FR comes from aID and the creator is read from
    ''' ObjectFromSourceDB, since no source entity is passed in.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvFr, aID As Decimal)
        aTargetEntity.FR = aID
        aTargetEntity.CONTEXT = TargetContextId

        'resolve associations and set referenced object id's
        aTargetEntity = SetReferencedSpecificationTypeInTargetEntity(aTargetEntity)

        If ObjectFromSourceDB.CREATED_BY IsNot Nothing Then
            Dim lCreatedBy = SyncCommon.GetUserName(SourceUnitOfWork, ObjectFromSourceDB.CREATED_BY)
            Dim lUserInTarget = SyncCommon.GetUserByUsername(TargetUnitOfWork, lCreatedBy)
            If lUserInTarget Is Nothing Then Throw New SynchronizationException("No active User found with Username ""{0}"" in database ""{1}""", lCreatedBy, TargetUnitOfWork.GetDatabaseConnectionName())
            aTargetEntity.CREATED_BY = lUserInTarget.US
        End If
    End Sub


    ''' <summary>
    ''' Takes the resulting target frame from another FrTransferObject; DirectCast throws
    ''' InvalidCastException for any other type.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = DirectCast(aTransferObject, FrTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' Recreates the three kinds of frame association rows in the target. Each helper reads
    ''' NewTargetObjectToTransfer of this frame and of the child transfer objects, so all of them
    ''' need target entities before this runs.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        If GetAssociationsInvoked = False Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If

        For Each lAuTransferObject As TransferObjects.AuTransferObject In AssociatedAttributes
            TransferFrAuAssociation(lAuTransferObject)
        Next

        For Each lIpTransferObject As TransferObjects.IpTransferObject In AssociatedInfoProfiles
            TransferFrIpAssociation(lIpTransferObject)
        Next

        ' Each tuple's row needs the target ids of both its info profile and its attribute, which
        ' the two loops above have already relied on.
        For Each lIpAuTransferObject As Tuple(Of TransferObjects.IpTransferObject, TransferObjects.AuTransferObject, RndvFrIpAu) In AssociatedInfoProfileAttributes
            TransferFrIpAuAssociations(lIpAuTransferObject)
        Next
    End Sub

    ''' <summary>
    ''' returns referenced data
    ''' </summary>
    Protected Overrides Function GetReferencedData() As List(Of ITransferObject)
        ' Builds the specification-type transfer object and appends it when present. When there is
        ' no source frame, nothing is added and the list comes back as it was.
        GetReferencedSpecificationType()

        If ReferencedSpecificationType IsNot Nothing Then ReferencedData.Add(ReferencedSpecificationType)

        Return ReferencedData
    End Function

    ''' <summary>
    ''' Looks up the source STYPE row that the frame references. A missing row is logged and thrown
    ''' as a SynchronizationException, so a frame whose STYPE has no source row cannot be synced.
    ''' </summary>
    Private Sub GetReferencedSpecificationType()
        If ObjectFromSourceDB IsNot Nothing Then
            Dim lStype = SourceUnitOfWork.SpecificationTypeRepository.Read().Where(Function(x) x.STYPE = ObjectFromSourceDB.STYPE).FirstOrDefault()

            If lStype IsNot Nothing Then
                ReferencedSpecificationType = New TransferObjects.StypeTransferObject(lStype, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, Me.LanguageEntityTransferer)
            Else
                Logger.Instance.ErrorFormat("The referenced specification type with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.STYPE, SourceSyncObjectDTO.GetIdentityInformation())
                Throw New SynchronizationException("The referenced specification type with id ""{0}"" of {1} does not exist in the source database", ObjectFromSourceDB.STYPE.ToString(), SourceSyncObjectDTO.GetIdentityInformation())
            End If
        End If
    End Sub

    Protected Overrides Sub TransferRelatedData()
        'no related data
    End Sub
    ''' <summary>
    ''' Builds a new RndvFr holding the source frame's scalar columns. The RndvFrAu and RndvFrIp
    ''' collections are left out because TransferAssociations recreates those rows separately.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvFr

        Return New RndvFr() With {
            .ACTIVE = ObjectFromSourceDB.ACTIVE,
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
            .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
        }

    End Function

    ''' <summary>
    ''' Collects direct attributes before info profiles. That way AssociatedAttributes already holds
    ''' them when info-profile attributes are matched by short description and version for reuse. It
    ''' then sets the flag that TransferAssociations checks.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        GetAssociatedAttributes()
        GetAssociatedInfoProfiles()
        ' Only attributes and info profiles go into AssociatedTransferObjects; the info-profile
        ' attribute tuples are used by TransferAssociations.
        AssociatedTransferObjects.AddRange(AssociatedAttributes)
        AssociatedTransferObjects.AddRange(AssociatedInfoProfiles)
        GetAssociationsInvoked = True
        Return AssociatedTransferObjects
    End Function

#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Copies the target STYPE id onto the frame when the specification type transfer object has a
    ''' NewTargetObjectToTransfer. Otherwise STYPE keeps the value the entity already had.
    ''' </summary>
    Private Function SetReferencedSpecificationTypeInTargetEntity(aTargetEntity As RndvFr) As RndvFr
        If ReferencedSpecificationType IsNot Nothing Then

            '1. Get the NewTargetObjectToTransfer: the object that is transferred
            Dim lStype As TransferObjects.StypeTransferObject = ReferencedSpecificationType

            Dim lReferencedObjectWasTransfered As Boolean = lStype IsNot Nothing AndAlso lStype.NewTargetObjectToTransfer IsNot Nothing

            '2. Set the id of the object: if associated with an object that has "Not required for transfer" status
            'then the id will not be set
            If lReferencedObjectWasTransfered Then
                aTargetEntity.STYPE = lStype.NewTargetObjectToTransfer.STYPE
            End If
        End If
        Return aTargetEntity
    End Function


    Private Sub GetAssociatedInfoProfiles()
        Dim lCanBeTransferedIPAssocIds = New List(Of RndvIp)()

        ' Example: two source RndvFrIp rows for one info profile, with SEQ 1 and 2, yield one
        ' IpTransferObject. Attributes are gathered from the first row's query, which matches IP
        ' and IP_VERSION but not SEQ. Rows of both sequences are therefore picked up when their
        ' IP_VERSION is the same.
        For Each lRndvFrIp In ObjectFromSourceDB.RndvFrIp

            Dim lInfoProfile = SyncCommon.GetInfoProfileByAssocIdAndVersion(SourceUnitOfWork, lRndvFrIp.IP, lRndvFrIp.IP_VERSION)

            ' InfoProfileComparer decides sameness, so a profile linked several times is
            ' transferred and scanned for attributes once.
            If lCanBeTransferedIPAssocIds.Contains(lInfoProfile, New InfoProfileComparer()) Then
                Continue For
            End If

            Dim lIpTransferObject = New TransferObjects.IpTransferObject(lInfoProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
            AssociatedInfoProfiles.Add(lIpTransferObject)
            GetAssociatedInfoProfileAttributes(lRndvFrIp, lIpTransferObject)
            lCanBeTransferedIPAssocIds.Add(lInfoProfile)
        Next

    End Sub

    Private Sub GetAssociatedInfoProfileAttributes(aRndvFrIp As RndvFrIp, ByVal aIpTransferObject As TransferObjects.IpTransferObject)
        ' Reads the source FrIpAu rows for this frame version, context, IP and IP_VERSION, across
        ' all SEQ values.
        Dim lListIpAU = SourceUnitOfWork.FrameInfoProfileAttributes.Read().Where(Function(x) x.FR = aRndvFrIp.FR AndAlso x.FR_VERSION = aRndvFrIp.FR_VERSION AndAlso x.CONTEXT = aRndvFrIp.CONTEXT AndAlso x.IP = aRndvFrIp.IP AndAlso x.IP_VERSION = aRndvFrIp.IP_VERSION).ToList
        Dim lCanBeTransferedAttrAssocIds = New List(Of RndvAu)

        For Each lFrIpAu As RndvFrIpAu In lListIpAU
            Dim lAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lFrIpAu.AU, lFrIpAu.AU_VERSION)
            Dim lAuTransferObject = New TransferObjects.AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

            ' An attribute already in AssociatedAttributes with the same short description and
            ' version is reused rather than added. One transfer object, and so one target id, then
            ' serves both the direct link and the info-profile links.
            If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                AssociatedAttributes.Add(lAuTransferObject)
            Else
                lAuTransferObject = AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First()
            End If

            ' Each FrIpAu row gets its own tuple even when the attribute was reused, so
            ' TransferFrIpAuAssociations recreates every row.
            AssociatedInfoProfileAttributes.Add(New Tuple(Of TransferObjects.IpTransferObject, TransferObjects.AuTransferObject, RndvFrIpAu)(aIpTransferObject, lAuTransferObject, lFrIpAu))
            lCanBeTransferedAttrAssocIds.Add(lAttribute)

        Next

    End Sub

    ''' <summary>
    ''' Creates one AuTransferObject per source RndvFrAu row of the frame, resolving each row's AU
    ''' and AU_VERSION to the attribute entity.
    ''' </summary>
    Private Sub GetAssociatedAttributes()
        '1. Get Attributes of Frame.
        'Note: Considering an "id" and "version" of a Frame in Source Database there is only one Attribute in "RndvFrAu" for this Frame.
        '(Field "au" and "au version" of the Table "rndv_fr_au" have their refferenced values from the Table "rndv_au").
        For Each lRndvFrAu As RndvFrAu In ObjectFromSourceDB.RndvFrAu

            '2. Get au id and version for the previous Attribute. Get the Attribute from RndvAu by Using those "id" and "version" values.
            '3. If no longer exists, create the Attribute in the target database, as a Transfer Object.
            '4. Add the Attribute to the list of Associated Attributes
            Dim lAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvFrAu.AU, lRndvFrAu.AU_VERSION)

            AssociatedAttributes.Add(New TransferObjects.AuTransferObject(lAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next

    End Sub
#End Region

#Region "TransferAssociations"

    ''' <summary>
    ''' Copies every source FrAu row of this frame whose AU equals the attribute's source AU onto
    ''' the new target frame. AU is mapped to the target attribute's id, and the row's language
    ''' entities are carried over to the copy.
    ''' </summary>
    Private Sub TransferFrAuAssociation(aTransferObject As TransferObjects.AuTransferObject)
        Dim lRndvFrAuList = ObjectFromSourceDB.RndvFrAu.Where(Function(x) x.AU = aTransferObject.ObjectFromSourceDB.AU AndAlso
                                                                          x.FR = ObjectFromSourceDB.FR AndAlso
                                                                          x.FR_VERSION = ObjectFromSourceDB.FR_VERSION AndAlso
                                                                          x.CONTEXT = ObjectFromSourceDB.CONTEXT).ToList

        For Each lRndvFrAu In lRndvFrAuList
            ' AU_VERSION -1 is copied unchanged; any other value becomes the target attribute's
            ' VERSION. Example: source 2 with target version 5 gives 5.
            Dim lRndvFrAuCopy = New RndvFrAu With {
                                       .FR = NewTargetObjectToTransfer.FR,
                                       .FR_VERSION = NewTargetObjectToTransfer.FR_VERSION,
                                       .CONTEXT = lRndvFrAu.CONTEXT,
                                       .AU = aTransferObject.NewTargetObjectToTransfer.AU,
                                       .AU_VERSION = If(lRndvFrAu.AU_VERSION = -1, -1, aTransferObject.NewTargetObjectToTransfer.VERSION),
                                       .AUSEQ = lRndvFrAu.AUSEQ,
                                       .VALUE = lRndvFrAu.VALUE
                                   }

            TargetUnitOfWork.FrameAttributes.Create(lRndvFrAuCopy)
            TransferLanguageEntities(lRndvFrAu, lRndvFrAuCopy)
        Next

    End Sub

    ''' <summary>
    ''' Recreates each source FrIp row for this info profile on the target frame. The match ignores
    ''' IP_VERSION, so rows of every version are copied, each keeping its own SEQ.
    ''' </summary>
    Private Sub TransferFrIpAssociation(ByVal aTransferObject As TransferObjects.IpTransferObject)
        Dim lRndvFrIpList = ObjectFromSourceDB.RndvFrIp.Where(Function(x) x.IP = aTransferObject.ObjectFromSourceDB.IP AndAlso
                                            x.FR = ObjectFromSourceDB.FR AndAlso
                                            x.FR_VERSION = ObjectFromSourceDB.FR_VERSION AndAlso
                                            x.CONTEXT = ObjectFromSourceDB.CONTEXT).ToList


        For Each lRndvFrIp In lRndvFrIpList
            ' The shallow copy leaves FR, FR_VERSION, FR_VALUE, IP and IP_VERSION unset; the lines
            ' below fill them from the target objects.
            Dim lRndvFrIpCopy = GetShallowCopyRndvFrIp(lRndvFrIp)

            lRndvFrIpCopy.FR = NewTargetObjectToTransfer.FR
            lRndvFrIpCopy.FR_VERSION = NewTargetObjectToTransfer.FR_VERSION
            lRndvFrIpCopy.FR_VALUE = NewTargetObjectToTransfer.FR_VALUE
            lRndvFrIpCopy.IP = aTransferObject.NewTargetObjectToTransfer.IP
            lRndvFrIpCopy.IP_VERSION = If(lRndvFrIp.IP_VERSION = -1, -1, aTransferObject.NewTargetObjectToTransfer.VERSION)
            ' This call resets LAST_SCHED, LAST_CNT and LAST_VAL or takes them from an existing
            ' target row, replacing the values copied from the source.
            SetFrIpAssignmentFrequencyProperties(lRndvFrIpCopy, aTransferObject.ObjectFromTargetDB)

            TargetUnitOfWork.FrameInfoProfiles.Create(lRndvFrIpCopy)
        Next

    End Sub

    ''' <summary>
    ''' Copies the presentation, frequency and scheduling columns of an FrIp row; the caller sets
    ''' the key columns.
    ''' </summary>
    Private Function GetShallowCopyRndvFrIp(aRndvFrIp As RndvFrIp) As RndvFrIp
        Return New RndvFrIp() With {
            .CONTEXT = aRndvFrIp.CONTEXT,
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
            .SEQ = aRndvFrIp.SEQ
        }
    End Function

    ''' <summary>
    ''' If frequencies of <paramref name="aNewTargetFrIp"/> and it's corresponding <paramref name="aIpObjectFromTargetDB"/> are the same, then the values of
    ''' LAST_SCHED, LAST_CNT and LAST_VAL must set to corresponding values of the <paramref name="aIpObjectFromTargetDB"/> values, otherwise frequency will not be calculated properly.
    ''' </summary>
    ''' <param name="aNewTargetFrIp"></param>
    ''' <param name="aIpObjectFromTargetDB"></param>
    Private Sub SetFrIpAssignmentFrequencyProperties(ByRef aNewTargetFrIp As RndvFrIp, aIpObjectFromTargetDB As RndvIp)
        ' The cleared state stays when there is no matching target row or when the frequency
        ' settings differ.
        aNewTargetFrIp.LAST_SCHED = Nothing
        aNewTargetFrIp.LAST_CNT = 0
        aNewTargetFrIp.LAST_VAL = Nothing

        ' Both the current target frame and the target info profile must exist before a previous
        ' schedule can be looked up.
        If ObjectFromTargetDB IsNot Nothing AndAlso aIpObjectFromTargetDB IsNot Nothing Then
            Dim lSeq = aNewTargetFrIp.SEQ
            ' Matches the existing target assignment by frame key, target IP, target IP version or
            ' -1, and the same SEQ.
            Dim lTargetRndvFrIp As RndvFrIp = ObjectFromTargetDB.RndvFrIp.FirstOrDefault(Function(x) x.FR = ObjectFromTargetDB.FR AndAlso
                                                                                              x.FR_VERSION = ObjectFromTargetDB.FR_VERSION AndAlso
                                                                                              x.CONTEXT = ObjectFromTargetDB.CONTEXT AndAlso
                                                                                              x.IP = aIpObjectFromTargetDB.IP AndAlso
                                                                                              (x.IP_VERSION = aIpObjectFromTargetDB.VERSION OrElse x.IP_VERSION = -1) AndAlso
                                                                                              x.SEQ = lSeq)

            ' Example: if the existing row has LAST_CNT 7 and the same FREQ_TP, FREQ_UNIT,
            ' INVERT_FREQ and FREQ_VAL, the new row keeps 7 and that row's LAST_SCHED. If FREQ_VAL
            ' changed from 3 to 4, LAST_CNT stays 0.
            If lTargetRndvFrIp IsNot Nothing AndAlso aNewTargetFrIp.FREQ_TP = lTargetRndvFrIp.FREQ_TP AndAlso aNewTargetFrIp.FREQ_UNIT = lTargetRndvFrIp.FREQ_UNIT _
                AndAlso aNewTargetFrIp.INVERT_FREQ = lTargetRndvFrIp.INVERT_FREQ AndAlso aNewTargetFrIp.FREQ_VAL = lTargetRndvFrIp.FREQ_VAL Then

                aNewTargetFrIp.LAST_SCHED = lTargetRndvFrIp.LAST_SCHED
                aNewTargetFrIp.LAST_CNT = lTargetRndvFrIp.LAST_CNT
                aNewTargetFrIp.LAST_VAL = lTargetRndvFrIp.LAST_VAL
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one target FrIpAu row from a tuple. Frame ids come from the new target frame, IP and
    ''' AU from the target entities of the tuple's transfer objects, and the other columns from the
    ''' source row. Versions of -1 stay -1, and language entities follow the copy.
    ''' </summary>
    Private Sub TransferFrIpAuAssociations(aIpAuTransferObject As Tuple(Of TransferObjects.IpTransferObject, TransferObjects.AuTransferObject, RndvFrIpAu))
        Dim lRndvFrIpAuCopy = New RndvFrIpAu With {
            .FR = NewTargetObjectToTransfer.FR,
            .FR_VERSION = NewTargetObjectToTransfer.FR_VERSION,
            .CONTEXT = aIpAuTransferObject.Item3.CONTEXT,
            .IP = aIpAuTransferObject.Item1.NewTargetObjectToTransfer.IP,
            .IP_VERSION = If(aIpAuTransferObject.Item3.IP_VERSION = -1, -1, aIpAuTransferObject.Item1.NewTargetObjectToTransfer.VERSION),
            .SEQ = aIpAuTransferObject.Item3.SEQ,
            .AU = aIpAuTransferObject.Item2.NewTargetObjectToTransfer.AU,
            .AU_VERSION = If(aIpAuTransferObject.Item3.AU_VERSION = -1, -1, aIpAuTransferObject.Item2.NewTargetObjectToTransfer.VERSION),
            .AUSEQ = aIpAuTransferObject.Item3.AUSEQ,
            .VALUE = aIpAuTransferObject.Item3.VALUE
        }
        TargetUnitOfWork.FrameInfoProfileAttributes.Create(lRndvFrIpAuCopy)
        TransferLanguageEntities(aIpAuTransferObject.Item3, lRndvFrIpAuCopy)
    End Sub

#End Region

End Class
