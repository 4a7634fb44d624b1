' Copies an information profile (RndvIp) and everything linked to it from a source unit of work to
' a target one. GetAssociatedTransferObjects reads the source profile's association collections,
' builds attribute, information field and parameter definition transfer objects for them, returns
' them as one list and sets GetAssociationsInvoked. TransferAssociations refuses to run before
' that step. It then rebuilds each link row in the target, taking keys from the new target profile
' and from each linked object's NewTargetObjectToTransfer, and copies spreadsheets and their cells
' for spreadsheet-type fields. Throughout, a source link version of -1 stays -1, and any other
' version is replaced by the linked object's new target version.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums.EnumExtensions
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF

Namespace TransferObjects
    ''' <summary>
    ''' Transfer object for one information profile, keyed by IP and VERSION, with RndvIpHs as its
    ''' history entity. The Associated* lists are filled in the gathering step and read back in the
    ''' transfer step, so both steps must run on the same instance.
    ''' </summary>
    Public Class IpTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvIp, RndvIpHs)

        ''' <summary>
        ''' Created in both constructors that take units of work. The parameterless constructor
        ''' leaves it Nothing, so spreadsheet transfer needs one of the other constructors.
        ''' </summary>
        Private WithEvents mSpreadSheetTransferer As ISpreadSheetTransferer

        ''' <summary>
        ''' Only GetAssociatedTransferObjects sets this to True. TransferAssociations checks it
        ''' first and throws a SynchronizationException while it is still False.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ' Collections holding this information will be filled in GetAssociatedTransferObjects() method.
        Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)
        ''' <summary>
        ''' Holds one IeTransferObject per distinct information field. GetAssociatedInfoFields uses
        ''' InfoFieldDefinitionComparer to skip fields that have already been added.
        ''' </summary>
        Protected Overridable Property AssociatedInfoFields As List(Of ITransferObject) = New List(Of ITransferObject)

        ' This Tuple relates an Information Field with a Attribute Definition through the Information Fields Attributes (RNDV_IP_IE_AU)
        Protected Overridable Property AssociatedInfoFieldAttributes As List(Of Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu)) = New List(Of Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu))
        ''' <summary>
        ''' Each tuple pairs a source RndvIpIePs row with the PrTransferObject for its parameter.
        ''' The GetAssociatedPrFromTarget overloads later match on the source row's key columns to
        ''' recover the target parameter.
        ''' </summary>
        Protected Overridable Property AssociatedParameterDefinitions As List(Of Tuple(Of RndvIpIePs, PrTransferObject)) = New List(Of Tuple(Of RndvIpIePs, PrTransferObject))

        ''' <summary>
        ''' Works like AssociatedParameterDefinitions but for RndvIpIePsAu rows.
        ''' GetAssociatedPrAuFromTarget matches on all nine key columns of the stored source row.
        ''' </summary>
        Protected Overridable Property AssociatedParameterDefinitionAttributes As List(Of Tuple(Of RndvIpIePsAu, AuTransferObject)) = New List(Of Tuple(Of RndvIpIePsAu, AuTransferObject))

        ''' <summary>
        ''' Gives the base class the target history repository in which the RndvIpHs rows for this
        ''' profile are created.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As Model.Repo.Interfaces.IRepository(Of RndvIpHs)
            Get
                Return TargetUnitOfWork.InfoProfileHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Gives the base class the target repository that receives the new RndvIp rows.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As Model.Repo.Interfaces.IRepository(Of RndvIp)
            Get
                Return TargetUnitOfWork.InfoProfileRepository
            End Get
        End Property

        ''' <summary>
        ''' Used when a sync request arrives as a DTO. It passes everything to the base class and
        ''' creates its own SpreadSheetTransferer over the same two units of work.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
        End Sub

        ''' <summary>
        ''' Used when an RndvIp entity is already at hand. It builds the identifying DTO from the
        ''' entity's SHORT_DESC and VERSION, with Type set to IP.
        ''' </summary>
        Public Sub New(aEntity As RndvIp, aSourceUoW As Model.Repo.Interfaces.IUnitOfWork, aTargetUoW As Model.Repo.Interfaces.IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = Enums.ObjectType.IP, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
        End Sub

        ''' <summary>
        ''' Sets up no units of work and no spreadsheet transferer, so the transfer methods can't
        ''' run on an instance built this way.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies only the scalar columns listed below into a new entity, leaving the association
        ''' collections (RndvIpAu, RndvIpIe and so on) empty. Those associations are rebuilt
        ''' separately from ObjectFromSourceDB in TransferAssociations.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvIp
            Return New RndvIp() With {
              .IP = ObjectFromSourceDB.IP,
              .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
              .VERSION = ObjectFromSourceDB.VERSION,
              .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
              .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
              .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
              .WINSIZE_X = ObjectFromSourceDB.WINSIZE_X,
              .WINSIZE_Y = ObjectFromSourceDB.WINSIZE_Y,
              .IS_PROTECTED = ObjectFromSourceDB.IS_PROTECTED,
              .HIDDEN = ObjectFromSourceDB.HIDDEN,
              .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
              .SC_LC = ObjectFromSourceDB.SC_LC,
              .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION,
              .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
              .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
              .IP_CLASS = ObjectFromSourceDB.IP_CLASS,
              .LOG_HS = ObjectFromSourceDB.LOG_HS,
              .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
              .ACTIVE = ObjectFromSourceDB.ACTIVE,
              .LC = ObjectFromSourceDB.LC,
              .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
              .SS = ObjectFromSourceDB.SS,
              .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED,
              .IMG_LINK = ObjectFromSourceDB.IMG_LINK,
              .DSP_TITLE = ObjectFromSourceDB.DSP_TITLE
            }
        End Function

        ''' <summary>
        ''' Puts the key value supplied by the caller into the target profile's IP column.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIp, aID As Decimal)
            aTargetEntity.IP = aID
        End Sub

        ''' <summary>
        ''' Keeps the source profile's IP value as the target key instead of assigning a new one.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIp, aSourceEntity As RndvIp)
            aTargetEntity.IP = aSourceEntity.IP
        End Sub

        ''' <summary>
        ''' Links the history row to the target profile's IP and VERSION and records the fixed
        ''' description of the IP__Added_to_synchronization_app enum value in WHAT.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvIp, aTargetHistoryEntity As RndvIpHs)
            aTargetHistoryEntity.IP = aTargetEntity.IP
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = Enums.What.IP__Added_to_synchronization_app.GetDescription
        End Sub

        ''' <summary>
        ''' Order matters here. Attributes are gathered before information fields because
        ''' GetAssociatedInfoFieldAttributes looks in AssociatedAttributes and reuses any matching
        ''' transfer object. The information field attribute tuples therefore point at the same
        ''' AuTransferObject instances that are returned below.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            GetAssociatedInfoFields()
            GetAssociatedParameterDefinitions()
            GetAssociatedParameterDefinitionAttributes()

            ' The returned list holds profile attributes and information fields, then one
            ' PrTransferObject per parameter row and one AuTransferObject per parameter attribute
            ' row. Parameter attribute objects are separate instances from those in
            ' AssociatedAttributes even when they describe the same attribute.
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedInfoFields)

            For Each x As Tuple(Of RndvIpIePs, PrTransferObject) In AssociatedParameterDefinitions
                AssociatedTransferObjects.Add(x.Item2)
            Next

            For Each x As Tuple(Of RndvIpIePsAu, AuTransferObject) In AssociatedParameterDefinitionAttributes
                AssociatedTransferObjects.Add(x.Item2)
            Next

            ' Set only after all four lists are filled, so the guard in TransferAssociations also
            ' fails if one of the gathering calls above threw.
            GetAssociationsInvoked = True

            ' AssociatedTransferObjects is appended to and never cleared here, so calling this
            ' method twice on one instance would add every entry a second time.
            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Every Create below reads NewTargetObjectToTransfer from the associated transfer objects,
        ''' so those objects must already have their target entities when this runs. The per-field
        ''' order is: the field link row first, then formulas, parameter rows, parameter attribute
        ''' rows and parameter dynamic attribute rows.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            ' The guard is logged before it throws, so the failure shows in the log even if the
            ' caller swallows the exception.
            If Not GetAssociationsInvoked Then
                Common.Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' Associate RndvIpAu with new TO[Ip].
            For Each x As AuTransferObject In AssociatedAttributes
                ' Each attribute object produces one target RndvIpAu row per matching source link
                ' row, copying its AUSEQ and VALUE.
                TransferIpAuAssociation(x)
            Next

            ' All five link kinds are handled per information field, so every row is keyed by that
            ' field's new target IE.
            For Each x As IeTransferObject In AssociatedInfoFields
                TransferIpIeAssociation(x)
                TransferIpIeFormulaAssociation(x)
                TransferIpIePsAssociation(x)
                TransferIpIePsAuAssociation(x)
                TransferIpIePsDaAssociation(x)
            Next

            ' Associate RndvIpIeAu with the new TOs of RndvIpIe and RndvAu.
            For Each x As Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu) In AssociatedInfoFieldAttributes
                ' Runs after the field loop, so every information field listed in a tuple already
                ' has its RndvIpIe link row in the target.
                TransferIpIeAuAssociations(x)
            Next

        End Sub

        ''' <summary>
        ''' An information profile has no related data beyond its associations, so this step does
        ''' nothing.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
        End Sub

        ''' <summary>
        ''' Reads the source access rights with the same IP and VERSION as the profile. When there
        ''' are none, EventDetails becomes an empty array rather than Nothing.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvIp)
            Dim lAddedAccessRights = New List(Of CustomKeyValuePair(Of String, Object))
            Dim lAccessRights = SourceUnitOfWork.InfoProfileAccessRights.Read.Where(Function(x) (x.IP = aSourceEntity.IP AndAlso x.VERSION = aSourceEntity.VERSION))

            If (Not lAccessRights Is Nothing) AndAlso (lAccessRights.Count > 0) Then
                lAddedAccessRights = GetAccessRightsFromList(lAccessRights)
            End If

            EventDetails = lAddedAccessRights.ToArray
        End Sub

        ''' <summary>
        ''' Copies the target entity from another IpTransferObject for the same profile. Passing any
        ''' other type fails at the CType cast.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = CType(aTransferObject, IpTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' Checked before transfer: if the source profile's SC_LC and SC_LC_VERSION can't be
        ''' resolved in the target, the lifecycle's NAME is read from the source for the message,
        ''' then it is logged and thrown.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
                Dim lLifeCycle = SourceUnitOfWork.LifeCycleRepository.Read.Where(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
                Common.Logger.Instance.ErrorFormat(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", SourceSyncObjectDTO.GetIdentityInformation, lLifeCycle.NAME, ObjectFromSourceDB.SC_LC_VERSION))
                Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lLifeCycle.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            End If
        End Sub

        ''' <summary>
        ''' The entity is passed ByRef and changed in place, so the caller's source object ends up
        ''' holding target lifecycle keys.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvIp)
            Dim lTargetLifeCycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)

            ' NOTE: If workflow association has been set for current object from source db,
            '   then new (necessary) workflow status associations are created by the application logic.

            aObjectFromSourceDB.SC_LC = If(lTargetLifeCycle?.LC, 0)
            ' When no target lifecycle is found, both SC_LC and SC_LC_VERSION become 0 instead of
            ' keeping the source values.
            aObjectFromSourceDB.SC_LC_VERSION = If(lTargetLifeCycle?.VERSION, 0)
        End Sub

        ''' <summary>
        ''' Wraps each distinct attribute linked directly to the profile in an AuTransferObject. The
        ''' uniqueness comes from the HashSet built by GetSetOfAssociatedRndvAu.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim lAttributes = GetSetOfAssociatedRndvAu()
            For Each lAttribute As RndvAu In lAttributes
                AssociatedAttributes.Add(New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Looks up the RndvPr for each RndvIpIePs row by PR and PR_VERSION. Contains is checked
        ''' after Add, so it is always true and each row gets its own tuple and PrTransferObject.
        ''' For example, two rows with the same PR but different PR_SEQ give two entries, which
        ''' GetAssociatedPrFromTarget then tells apart by PR_SEQ.
        ''' </summary>
        Private Sub GetAssociatedParameterDefinitions()
            Dim lParameters = New HashSet(Of RndvPr)(New ParameterDefinitionComparer)
            For Each lRndvIpIePs In ObjectFromSourceDB.RndvIpIePs
                Dim lParameter = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, lRndvIpIePs.PR, lRndvIpIePs.PR_VERSION)
                lParameters.Add(lParameter)
                If lParameters.Contains(lParameter) Then
                    AssociatedParameterDefinitions.Add(New Tuple(Of RndvIpIePs, PrTransferObject)(lRndvIpIePs, New PrTransferObject(lParameter, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Follows the same pattern for RndvIpIePsAu rows. Each row gets one tuple with a fresh
        ''' AuTransferObject for its attribute, looked up by AU and AU_VERSION.
        ''' </summary>
        Private Sub GetAssociatedParameterDefinitionAttributes()
            Dim lAttributes = New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
            For Each lRndvIpIePsAu In ObjectFromSourceDB.RndvIpIePsAu
                Dim lParameterDefinitionAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvIpIePsAu.AU, lRndvIpIePsAu.AU_VERSION)
                lAttributes.Add(lParameterDefinitionAttribute)
                If lAttributes.Contains(lParameterDefinitionAttribute) Then
                    AssociatedParameterDefinitionAttributes.Add(New Tuple(Of RndvIpIePsAu, AuTransferObject)(lRndvIpIePsAu, New AuTransferObject(lParameterDefinitionAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' AttributeDefinitionComparer decides equality. If the profile links the same attribute
        ''' twice, for example with different AUSEQ, only one RndvAu is kept and only one transfer
        ''' object is created for it.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim lAttributes = New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
            For Each lRndvIpAu In ObjectFromSourceDB.RndvIpAu
                Dim lAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvIpAu.AU, lRndvIpAu.AU_VERSION)
                lAttributes.Add(lAttribute)
            Next
            Return lAttributes
        End Function

        ''' <summary>
        ''' Finds the source RndvIpIeAu rows for this profile version and this field (IP, VERSION,
        ''' IE, IE_VERSION). IE_VERSION.Value throws when the field link has no IE_VERSION.
        ''' </summary>
        Private Sub GetAssociatedInfoFieldAttributes(aRndvIpIe As RndvIpIe, aIeTransferObject As IeTransferObject)
            Dim lAttributeRndvIpIeAuDtos = SourceUnitOfWork.InfoProfileInfoFieldAttributesRepository.Read.Where(Function(x) x.IP = aRndvIpIe.IP AndAlso x.VERSION = aRndvIpIe.VERSION AndAlso x.IE = aRndvIpIe.IE AndAlso x.IE_VERSION = aRndvIpIe.IE_VERSION.Value).ToArray()
            Dim lAttributesTo = New List(Of RndvAu)

            For Each lAttributeRndvIpIeAuDto In lAttributeRndvIpIeAuDtos
                Dim lAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lAttributeRndvIpIeAuDto.AU, lAttributeRndvIpIeAuDto.AU_VERSION)
                ' A new transfer object is built first so that its SHORT_DESC and VERSION can be
                ' compared with the objects already gathered.
                Dim lIeAuTransferObject = New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

                ' If a profile attribute with the same ShortDescription and Version was already
                ' gathered, that existing object is used instead. This way the tuple's AU target
                ' key comes from the object that is actually transferred, and no second transfer
                ' object is created for the same attribute.
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lIeAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lIeAuTransferObject.ObjectFromSourceDB.VERSION) Then
                    AssociatedAttributes.Add(lIeAuTransferObject)
                Else
                    lIeAuTransferObject = CType(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lIeAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lIeAuTransferObject.ObjectFromSourceDB.VERSION).First(), AuTransferObject)
                End If

                ' The tuple stores the field object, the attribute object and the source link row.
                ' TransferIpIeAuAssociations later builds the target row from these three.
                AssociatedInfoFieldAttributes.Add(New Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu)(aIeTransferObject, lIeAuTransferObject, lAttributeRndvIpIeAuDto))
                lAttributesTo.Add(lAttribute)
            Next
        End Sub

        ''' <summary>
        ''' Resolves each RndvIpIe link to its RndvIe by IE and IE_VERSION. Only the first link to a
        ''' given field, as judged by InfoFieldDefinitionComparer, creates a transfer object and
        ''' collects that field's attribute links.
        ''' </summary>
        Private Sub GetAssociatedInfoFields()
            Dim lInfoFields = New List(Of RndvIe)

            For Each lRndvIpIe In ObjectFromSourceDB.RndvIpIe
                Dim lInfoField = SyncCommon.GetInfoFieldByAssocIdAndVersion(SourceUnitOfWork, lRndvIpIe.IE, lRndvIpIe.IE_VERSION)
                If Not lInfoFields.Contains(lInfoField, New InfoFieldDefinitionComparer) Then
                    Dim lIeTransferObject = New IeTransferObject(lInfoField, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedInfoFields.Add(lIeTransferObject)
                    ' Gets the attribute links only for the first RndvIpIe row of each field.
                    ' Attribute links stored under a second row of the same field are not
                    ' gathered.
                    GetAssociatedInfoFieldAttributes(lRndvIpIe, lIeTransferObject)
                    lInfoFields.Add(lInfoField)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Matches source RndvIpAu rows by the attribute's source AU and this profile's IP and
        ''' VERSION. It then writes copies keyed by the target profile and the target attribute,
        ''' carrying their language entities along.
        ''' </summary>
        Private Sub TransferIpAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
            ' Find all Ip.RndvIpAu associations which corresponds to current aAssociatedAuTransferObject.
            Dim lIpAus = ObjectFromSourceDB.RndvIpAu.
                Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                      x.IP = ObjectFromSourceDB.IP AndAlso
                      x.VERSION = ObjectFromSourceDB.VERSION
                ).ToList()

            If (Not lIpAus Is Nothing) AndAlso (lIpAus.Count > 0) Then
                For Each lIpAu In lIpAus
                    ' IIf evaluates both branches, so the attribute's NewTargetObjectToTransfer
                    ' must be set even when AU_VERSION is -1. For example, source AU_VERSION 3
                    ' with target attribute version 1 gives 1, and source -1 gives -1.
                    Dim lAuVersion = Convert.ToDecimal(IIf(lIpAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture) ' Either -1 or the new version.
                    Dim NewRndvIpAu As RndvIpAu = New RndvIpAu With {
                        .IP = NewTargetObjectToTransfer.IP,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lAuVersion,
                        .AUSEQ = lIpAu.AUSEQ,
                        .VALUE = lIpAu.VALUE
                    }
                    ' The row is created in the target unit of work before
                    ' TransferLanguageEntities pairs it with its source row.
                    TargetUnitOfWork.InfoProfileAttributesRepository.Create(NewRndvIpAu)
                    TransferLanguageEntities(lIpAu, NewRndvIpAu)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Each matching source RndvIpIe row is cloned, given new IP, VERSION, IE and IE_VERSION
        ''' values, and created in the target. Spreadsheet-type fields also get their spreadsheet
        ''' link and cells copied.
        ''' </summary>
        Private Sub TransferIpIeAssociation(aAssociatedIeTranferObject As IeTransferObject)
            ' Find all Ip.RndvIpIe associations which corresponds to current aAssociatedIeTransferObject.
            Dim lIpIes = ObjectFromSourceDB.RndvIpIe.
                Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE AndAlso
                      x.IP = ObjectFromSourceDB.IP AndAlso
                      x.VERSION = ObjectFromSourceDB.VERSION
                ).ToList()
            If (Not lIpIes Is Nothing) AndAlso (lIpIes.Count > 0) Then
                For Each lIpIe In lIpIes
                    ' IE_VERSION.Value throws if the source row has no IE_VERSION. For example, -1
                    ' stays -1, and any other value, such as 2, becomes the target field's
                    ' VERSION.
                    Dim lIeVersion = Convert.ToDecimal(IIf(lIpIe.IE_VERSION.Value = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture) ' Either -1 or the new version.

                    ' Transfer RndvIpIe (and related).
                    Dim NewRndvIpIe As RndvIpIe = GetShallowCopyRndvIpIe(lIpIe)
                    NewRndvIpIe.IP = NewTargetObjectToTransfer.IP
                    NewRndvIpIe.VERSION = NewTargetObjectToTransfer.VERSION
                    NewRndvIpIe.IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE
                    NewRndvIpIe.IE_VERSION = lIeVersion
                    TargetUnitOfWork.InfoProfileInfoFieldsRepository.Create(NewRndvIpIe)
                    TransferLanguageEntities(lIpIe, NewRndvIpIe)

                    ' Transfer RndvIpIeSs data when the information field being transferred is of Ss display type.
                    If (aAssociatedIeTranferObject.ObjectFromSourceDB.DSP_TP = Enums.DisplayType.Ss) Then
                        ' The spreadsheet link row is found by the source row's IP, VERSION, IE
                        ' and SEQ. A profile can therefore place the same field several times,
                        ' each placement with its own spreadsheet.
                        Dim lDbSpreadSheet As RndvIpIeSpreadSheet = SourceUnitOfWork.InfoProfileInfoFieldsSpreadsheetRepository.Read.FirstOrDefault(Function(x) x.IP = lIpIe.IP AndAlso x.VERSION = lIpIe.VERSION AndAlso x.IE = lIpIe.IE AndAlso x.SEQ = lIpIe.SEQ)

                        If lDbSpreadSheet Is Nothing Then
                            ' A spreadsheet-type field with no spreadsheet row stops the whole
                            ' association transfer with a SynchronizationException.
                            Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", Enums.ObjectType.SS.ToString, lIpIe.IE.ToString, lIpIe.IE_VERSION.ToString)
                        End If

                        ' Get Spreadsheet ID in the target database.
                        Dim lSpreadSheetInTarget = mSpreadSheetTransferer.TransferSpreadSheet(lDbSpreadSheet.ID)

                        ' Transfer RndvIpIeSs and related.
                        Dim lRndvIpIeSpreadsheetRecord = TransferIpIeSpreadSheetAssociatedData(lDbSpreadSheet, NewRndvIpIe, lSpreadSheetInTarget)

                        ' Transfer RndvIpIeSsce
                        TransferIpIeSpreadSheetCells(lDbSpreadSheet.ID, lRndvIpIeSpreadsheetRecord)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates the target link between the new field row and the target spreadsheet. It keeps
        ''' the source SEQ and returns the new row, whose IP, VERSION and ID the cell copy needs.
        ''' </summary>
        Private Function TransferIpIeSpreadSheetAssociatedData(aIpIeSpreadsheetFromSource As RndvIpIeSpreadSheet, aIpIeTarget As RndvIpIe, aSpreadSheetIdInTarget As Decimal) As RndvIpIeSpreadSheet
            Dim lTargetSs As RndvIpIeSpreadSheet = New RndvIpIeSpreadSheet With {
                .IP = aIpIeTarget.IP,
                .VERSION = aIpIeTarget.VERSION,
                .IE = aIpIeTarget.IE,
                .SEQ = aIpIeSpreadsheetFromSource.SEQ,
                .ID = aSpreadSheetIdInTarget
            }

            TargetUnitOfWork.InfoProfileInfoFieldsSpreadsheetRepository.Create(lTargetSs)

            Return lTargetSs
        End Function

        ''' <summary>
        ''' Reads all source cells by the source spreadsheet ID. Each copy keeps WS_ID, ROW_ID, ID
        ''' and all formatting, and only IP, VERSION and SS_ID are changed to the target values.
        ''' </summary>
        Private Sub TransferIpIeSpreadSheetCells(aSpreadSheetIdFromSource As Decimal, aTargetSs As RndvIpIeSpreadSheet)
            Dim lIpIeSpreadSheetRecords As List(Of RndvIpIeSpreadSheetCell) = SourceUnitOfWork.InfoProfileInfoFieldSpreadSheetCellRepository.Read.Where(Function(x) x.SS_ID = aSpreadSheetIdFromSource).ToList()

            For Each lIpIeSpreadSheetCell In lIpIeSpreadSheetRecords
                Dim lSsce As RndvIpIeSpreadSheetCell = GetShallowCopyRndvIpIeSpreadSheetCell(lIpIeSpreadSheetCell)
                lSsce.IP = aTargetSs.IP
                lSsce.VERSION = aTargetSs.VERSION
                lSsce.SS_ID = aTargetSs.ID
                TargetUnitOfWork.InfoProfileInfoFieldSpreadSheetCellRepository.Create(lSsce)
            Next
        End Sub

        ''' <summary>
        ''' Formula rows are matched only by IE within this profile's collection. Each one gets a
        ''' fresh ID from the target sequence for RndvIpIeFormula, and IE_SEQ, CALC_FORMULA and
        ''' IDENTIFIER are copied unchanged.
        ''' </summary>
        Private Sub TransferIpIeFormulaAssociation(aAssociatedIeTranferObject As IeTransferObject)
            ' Find all Ip.RndvIpIeFormula associations which corresponds to current aAssociatedIeTranferObject.
            Dim lIpIeFormulas = ObjectFromSourceDB.RndvIpIeFormula.
                Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).
                ToList()
            If (Not lIpIeFormulas Is Nothing) AndAlso (lIpIeFormulas.Count > 0) Then
                For Each lIpIeFormula In lIpIeFormulas
                    Dim NewRndvIpIeFormula As RndvIpIeFormula = New RndvIpIeFormula With {
                        .ID = TargetUnitOfWork.GetSequence(Of RndvIpIeFormula),
                        .IP = NewTargetObjectToTransfer.IP,
                        .IP_VERSION = NewTargetObjectToTransfer.VERSION,
                        .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                        .IE_SEQ = lIpIeFormula.IE_SEQ,
                        .CALC_FORMULA = lIpIeFormula.CALC_FORMULA,
                        .IDENTIFIER = lIpIeFormula.IDENTIFIER
                    }
                    TargetUnitOfWork.InfoProfileInfoFieldsFormulasRepository.Create(NewRndvIpIeFormula)
                Next
            End If
        End Sub

        ''' <summary>
        ''' For each source parameter attribute row of this field, the target attribute comes from
        ''' the tuple gathered for that exact row. AU_VERSION is always the attribute's new target
        ''' version, even where the source row had -1.
        ''' </summary>
        Private Sub TransferIpIePsAuAssociation(aAssociatedIeTranferObject As IeTransferObject)
            ' Find all Ip.RndvIpIePsAu associations which corresponds to current aAssociatedIeTranferObject.
            Dim lIpIePsAuS = ObjectFromSourceDB.RndvIpIePsAu.
                Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).
                ToList()

            If (Not lIpIePsAuS Is Nothing) AndAlso (lIpIePsAuS.Count > 0) Then
                For Each lIpIePsAu In lIpIePsAuS
                    ' Throws a SynchronizationException if no gathered tuple matches all nine key
                    ' columns of this row.
                    Dim lAssociatedPrAuTransferObject = GetAssociatedPrAuFromTarget(lIpIePsAu)

                    Dim lTargetRndvIpIePsAu As RndvIpIePsAu = New RndvIpIePsAu With {
                        .IP = NewTargetObjectToTransfer.IP,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                        .IE_VERSION = If(lIpIePsAu.IE_VERSION = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION), ' Either -1 or the new version.
                        .IE_SEQ = lIpIePsAu.IE_SEQ,
                        .PR_SEQ = lIpIePsAu.PR_SEQ,
                        .AU = lAssociatedPrAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = lAssociatedPrAuTransferObject.NewTargetObjectToTransfer.VERSION,
                        .AUSEQ = lIpIePsAu.AUSEQ,
                        .VALUE = lIpIePsAu.VALUE
                    }

                    TargetUnitOfWork.InfoProfileInfoFieldParameterAttributesRepository.Create(lTargetRndvIpIePsAu)
                    TransferLanguageEntities(lIpIePsAu, lTargetRndvIpIePsAu)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds one target RndvIpIePs row per source row of this field. It keeps IE_SEQ, PR_SEQ,
        ''' limits, specs, deviations and values, and swaps in the target profile, field and
        ''' parameter keys.
        ''' </summary>
        Private Sub TransferIpIePsAssociation(aAssociatedIeTranferObject As IeTransferObject)
            ' Find all Ip.RndvIpIePs associations which corresponds to current aAssociatedIeTranferObject.
            Dim lIpIePs = ObjectFromSourceDB.RndvIpIePs.
                Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).
                ToList()

            If (Not lIpIePs Is Nothing) AndAlso (lIpIePs.Count > 0) Then
                For Each lIpIePsS In lIpIePs
                    ' Matched by IP, VERSION, IE, IE_SEQ and PR_SEQ of the source row, so the
                    ' parameter picked is the one gathered for that row.
                    Dim lAssociatedPrTransferObject = GetAssociatedPrFromTarget(lIpIePsS)

                    Dim lTargetRndvIpIePs As RndvIpIePs = New RndvIpIePs With {
                        .IP = NewTargetObjectToTransfer.IP,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                        .IE_VERSION = If(lIpIePsS.IE_VERSION = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION), ' Either -1 or the new version.
                        .IE_SEQ = lIpIePsS.IE_SEQ,
                        .PR = lAssociatedPrTransferObject.NewTargetObjectToTransfer.PR,
                        .PR_VERSION = lAssociatedPrTransferObject.NewTargetObjectToTransfer.VERSION,
                        .PR_SEQ = lIpIePsS.PR_SEQ,
                        .SHORT_DESC = lIpIePsS.SHORT_DESC,
                        .UNIT = lIpIePsS.UNIT,
                        .LOW_LIMIT = lIpIePsS.LOW_LIMIT,
                        .HIGH_LIMIT = lIpIePsS.HIGH_LIMIT,
                        .LOW_SPEC = lIpIePsS.LOW_SPEC,
                        .HIGH_SPEC = lIpIePsS.HIGH_SPEC,
                        .LOW_DEV = lIpIePsS.LOW_DEV,
                        .REL_LOW_DEV = lIpIePsS.REL_LOW_DEV,
                        .TARGET = lIpIePsS.TARGET,
                        .HIGH_DEV = lIpIePsS.HIGH_DEV,
                        .REL_HIGH_DEV = lIpIePsS.REL_HIGH_DEV,
                        .ORDER_NUMBER = lIpIePsS.ORDER_NUMBER,
                        .VALUE_S = lIpIePsS.VALUE_S,
                        .FREQ_TP = lIpIePsS.FREQ_TP
                    }

                    TargetUnitOfWork.InfoProfileInfoFieldsPsRepository.Create(lTargetRndvIpIePs)
                    TransferLanguageEntities(lIpIePsS, lTargetRndvIpIePs)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The field's layout is resolved once, and only when the field has dynamic attribute rows.
        ''' Every row below then uses that layout's target LY and, unless its source LY_VERSION is
        ''' -1, the layout's target VERSION.
        ''' </summary>
        Private Sub TransferIpIePsDaAssociation(aAssociatedIeTranferObject As IeTransferObject)
            Dim lRndvIpIePsDaS = ObjectFromSourceDB.RndvIpIePsDa.Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).ToList()

            If (Not lRndvIpIePsDaS Is Nothing) AndAlso (lRndvIpIePsDaS.Count > 0) Then
                Dim lNewTargetLayout = aAssociatedIeTranferObject.GetNewTargetLayoutWhenIeIsPpsg()

                For Each lIpIePsDa In lRndvIpIePsDaS
                    ' This overload also matches PR and PR_VERSION. A dynamic attribute row must
                    ' therefore point at the same parameter version as a gathered RndvIpIePs row
                    ' with the same IE_SEQ and PR_SEQ.
                    Dim lPrTo = GetAssociatedPrFromTarget(lIpIePsDa)
                    ' The target attribute is found by SHORT_DESC, so only its AU key is copied
                    ' into the row.
                    Dim lAuDs = GetAssociatedAttributeFromTarget(lIpIePsDa)

                    Dim lTargetRndvIpIePsDa As RndvIpIePsDa = New RndvIpIePsDa With {
                        .IP = NewTargetObjectToTransfer.IP,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                        .IE_VERSION = If(lIpIePsDa.IE_VERSION = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION), ' Either -1 or the new version.
                        .IE_SEQ = lIpIePsDa.IE_SEQ,
                        .PR = lPrTo.NewTargetObjectToTransfer.PR,
                        .PR_VERSION = lPrTo.NewTargetObjectToTransfer.VERSION,
                        .PR_SEQ = lIpIePsDa.PR_SEQ,
                        .LY = lNewTargetLayout.NewTargetObjectToTransfer.LY,
                        .LY_VERSION = If(lIpIePsDa.LY_VERSION = -1, -1, lNewTargetLayout.NewTargetObjectToTransfer.VERSION), ' Either -1 or the new version.
                        .SEQ = lIpIePsDa.SEQ,
                        .AU = lAuDs.AU
                    }

                    TargetUnitOfWork.InfoProfileInfoFieldParameterDynamicAttributesRepository.Create(lTargetRndvIpIePsDa)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Maps a source AU id to the target attribute with the same SHORT_DESC. Pending local
        ''' entities in the target context are searched before the database, so an attribute created
        ''' earlier in this run but not yet saved is still found.
        ''' </summary>
        Private Function GetAssociatedAttributeFromTarget(aIpIePsDaSource As RndvIpIePsDa) As RndvAu
            ' Get equivalent Attribute of the Source db from Target db.
            Dim AuDs = SourceUnitOfWork.AttributeDefinitionRepository.Read.
            FirstOrDefault(Function(x) x.AU = aIpIePsDaSource.AU)

            ' If not found get it from the Target EF().Local (WIP collection) or else from db.
            Dim AuD = TargetUnitOfWork.AttributeDefinitionRepository.ReadLocal.
            FirstOrDefault(Function(x) x.SHORT_DESC = AuDs.SHORT_DESC)

            If AuD Is Nothing Then
                AuD = TargetUnitOfWork.AttributeDefinitionRepository.Read.
                FirstOrDefault(Function(x) x.SHORT_DESC = AuDs.SHORT_DESC)
            End If

            ' Returns Nothing when neither the pending local entities nor the target database has
            ' an attribute with that SHORT_DESC.
            Return AuD
        End Function

        ''' <summary>
        ''' Searches AssociatedParameterDefinitions, not the target database. This works because
        ''' each gathered tuple holds the source row and a PrTransferObject whose
        ''' NewTargetObjectToTransfer carries the target PR and VERSION.
        ''' </summary>
        Private Function GetAssociatedPrFromTarget(aIpIePsSource As RndvIpIePs) As PrTransferObject
            ' Find equivalent Parameter Definition of the Source db from Target db.
            Dim lAssociatedPrTo = AssociatedParameterDefinitions.
                FirstOrDefault(Function(x) x.Item1.IP = aIpIePsSource.IP AndAlso
                                           x.Item1.VERSION = aIpIePsSource.VERSION AndAlso
                                           x.Item1.IE = aIpIePsSource.IE AndAlso
                                           x.Item1.IE_SEQ = aIpIePsSource.IE_SEQ AndAlso
                                           x.Item1.PR_SEQ = aIpIePsSource.PR_SEQ
                )

            If lAssociatedPrTo Is Nothing Then
                Common.Logger.Instance.Error($"Association of type ""{Enums.ObjectType.PR.ToString}"" with id ""{aIpIePsSource.PR.ToString}"" and version ""{aIpIePsSource.PR_VERSION.ToString(".")}"" not found")
                Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", Enums.ObjectType.PR.ToString, aIpIePsSource.PR.ToString, aIpIePsSource.PR_VERSION.ToString("."))
            End If

            ' Item2 is the PrTransferObject, and callers read its target PR and VERSION.
            Return lAssociatedPrTo.Item2
        End Function

        ''' <summary>
        ''' Overload for dynamic attribute rows. Besides the position columns, it requires PR and
        ''' PR_VERSION to match the gathered parameter row.
        ''' </summary>
        Private Function GetAssociatedPrFromTarget(aIpIePsDaSource As RndvIpIePsDa) As PrTransferObject
            ' Find equivalent Parameter Definition of the Source db from Target db.
            Dim lAssociatedPrTo = AssociatedParameterDefinitions.
                FirstOrDefault(Function(x) x.Item1.IP = aIpIePsDaSource.IP AndAlso
                                           x.Item1.VERSION = aIpIePsDaSource.VERSION AndAlso
                                           x.Item1.IE = aIpIePsDaSource.IE AndAlso
                                           x.Item1.IE_SEQ = aIpIePsDaSource.IE_SEQ AndAlso
                                           x.Item1.PR = aIpIePsDaSource.PR AndAlso
                                           x.Item1.PR_VERSION = aIpIePsDaSource.PR_VERSION AndAlso
                                           x.Item1.PR_SEQ = aIpIePsDaSource.PR_SEQ
                )

            If lAssociatedPrTo Is Nothing Then
                Common.Logger.Instance.Error($"Association of type ""{Enums.ObjectType.PR.ToString}"" with id ""{aIpIePsDaSource.PR.ToString}"" and version ""{aIpIePsDaSource.PR_VERSION.ToString(".")}"" not found")
                Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", Enums.ObjectType.PR.ToString, aIpIePsDaSource.PR.ToString, aIpIePsDaSource.PR_VERSION.ToString("."))

            End If

            ' The matching row's PrTransferObject is returned. Both overloads log and throw in the
            ' same way when no tuple matches.
            Return lAssociatedPrTo.Item2
        End Function

        ''' <summary>
        ''' Matches on every key column of the source RndvIpIePsAu row. The caller passes rows from
        ''' the same collection used in GetAssociatedParameterDefinitionAttributes, so each one has
        ''' its own tuple.
        ''' </summary>
        Private Function GetAssociatedPrAuFromTarget(aIpIePsAuSource As RndvIpIePsAu) As AuTransferObject
            Dim lAssociatedPrToAu = AssociatedParameterDefinitionAttributes.
                FirstOrDefault(Function(x) x.Item1.IP = aIpIePsAuSource.IP AndAlso
                                           x.Item1.VERSION = aIpIePsAuSource.VERSION AndAlso
                                           x.Item1.IE = aIpIePsAuSource.IE AndAlso
                                           x.Item1.IE_VERSION = aIpIePsAuSource.IE_VERSION AndAlso
                                           x.Item1.IE_SEQ = aIpIePsAuSource.IE_SEQ AndAlso
                                           x.Item1.PR_SEQ = aIpIePsAuSource.PR_SEQ AndAlso
                                           x.Item1.AU = aIpIePsAuSource.AU AndAlso
                                           x.Item1.AU_VERSION = aIpIePsAuSource.AU_VERSION AndAlso
                                           x.Item1.AUSEQ = aIpIePsAuSource.AUSEQ
                )

            If lAssociatedPrToAu Is Nothing Then
                Common.Logger.Instance.Error($"Association of type ""{Enums.ObjectType.AU.ToString}"" with id ""{aIpIePsAuSource.AU.ToString}"" and version ""{aIpIePsAuSource.AU_VERSION.ToString(".")}"" not found")
                Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", Enums.ObjectType.AU.ToString, aIpIePsAuSource.AU.ToString, aIpIePsAuSource.AU_VERSION.ToString("."))
            End If

            ' Item2 is the AuTransferObject whose target AU and VERSION go into the new parameter
            ' attribute row.
            Return lAssociatedPrToAu.Item2
        End Function

        ''' <summary>
        ''' Builds the target RndvIpIeAu from a gathered tuple. Item1 gives the target field, Item2
        ''' gives the target attribute, and Item3, the source row, supplies SEQ, AUSEQ, VALUE and
        ''' the two -1 version markers.
        ''' </summary>
        Private Sub TransferIpIeAuAssociations(aTuple As Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu))
            ' Information fields need to have already been transfered when this happens.
            ' Get attributes from source database and attach them to the information field. 
            Dim lTargetRndvIeAsAu As RndvIpIeAu = New RndvIpIeAu() With {
              .IP = NewTargetObjectToTransfer.IP,
              .VERSION = NewTargetObjectToTransfer.VERSION,
              .IE = aTuple.Item1.NewTargetObjectToTransfer.IE,
              .IE_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.IE_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture), ' Either -1 or the new version.
              .SEQ = aTuple.Item3.SEQ,
              .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
              .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture), ' Either -1 or the new version.
              .AUSEQ = aTuple.Item3.AUSEQ,
              .VALUE = aTuple.Item3.VALUE
            }

            ' The row is created before its language entities are copied with the source row from
            ' Item3.
            TargetUnitOfWork.InfoProfileInfoFieldAttributesRepository.Create(lTargetRndvIeAsAu)
            TransferLanguageEntities(aTuple.Item3, lTargetRndvIeAsAu)
        End Sub

        ''' <summary>
        ''' Copies every listed column, source keys included. The caller must overwrite IP, VERSION,
        ''' IE and IE_VERSION before Create.
        ''' </summary>
        Private Function GetShallowCopyRndvIpIe(aRndvIpIe As RndvIpIe) As RndvIpIe
            Return New RndvIpIe With {
                .IP = aRndvIpIe.IP,
                .VERSION = aRndvIpIe.VERSION,
                .IE = aRndvIpIe.IE,
                .IE_VERSION = aRndvIpIe.IE_VERSION,
                .SEQ = aRndvIpIe.SEQ,
                .POS_X = aRndvIpIe.POS_X,
                .POS_Y = aRndvIpIe.POS_Y,
                .IS_PROTECTED = aRndvIpIe.IS_PROTECTED,
                .MANDATORY = aRndvIpIe.MANDATORY,
                .HIDDEN = aRndvIpIe.HIDDEN,
                .DEF_VAL_TP = aRndvIpIe.DEF_VAL_TP,
                .DEF_AU_LEVEL = aRndvIpIe.DEF_AU_LEVEL,
                .IEVALUE = aRndvIpIe.IEVALUE,
                .DSP_TITLE = aRndvIpIe.DSP_TITLE,
                .DSP_LEN = aRndvIpIe.DSP_LEN,
                .DSP_TP = aRndvIpIe.DSP_TP,
                .DSP_ROWS = aRndvIpIe.DSP_ROWS,
                .DSP_TITLE_USE_IE = aRndvIpIe.DSP_TITLE_USE_IE,
                .CALC_FORMULA = aRndvIpIe.CALC_FORMULA,
                .IDENTIFIER = aRndvIpIe.IDENTIFIER,
                .RADIO_BUTTON_GROUP = aRndvIpIe.RADIO_BUTTON_GROUP,
                .POSITION = aRndvIpIe.POSITION
            }
        End Function

        ''' <summary>
        ''' Copies every listed cell column, source keys included. TransferIpIeSpreadSheetCells
        ''' replaces IP, VERSION and SS_ID and keeps the rest.
        ''' </summary>
        Private Function GetShallowCopyRndvIpIeSpreadSheetCell(aRndvIpIeSpreadSheetCell As RndvIpIeSpreadSheetCell) As RndvIpIeSpreadSheetCell
            Return New RndvIpIeSpreadSheetCell() With {
                .IP = aRndvIpIeSpreadSheetCell.IP,
                .VERSION = aRndvIpIeSpreadSheetCell.VERSION,
                .SS_ID = aRndvIpIeSpreadSheetCell.SS_ID,
                .WS_ID = aRndvIpIeSpreadSheetCell.WS_ID,
                .ROW_ID = aRndvIpIeSpreadSheetCell.ROW_ID,
                .ID = aRndvIpIeSpreadSheetCell.ID,
                .BACKGROUND = aRndvIpIeSpreadSheetCell.BACKGROUND,
                .BOLD = aRndvIpIeSpreadSheetCell.BOLD,
                .BORDER_BOTTOM_SIZE = aRndvIpIeSpreadSheetCell.BORDER_BOTTOM_SIZE,
                .BORDER_BOTTOM_COLOR = aRndvIpIeSpreadSheetCell.BORDER_BOTTOM_COLOR,
                .BORDER_LEFT_SIZE = aRndvIpIeSpreadSheetCell.BORDER_LEFT_SIZE,
                .BORDER_LEFT_COLOR = aRndvIpIeSpreadSheetCell.BORDER_LEFT_COLOR,
                .BORDER_TOP_SIZE = aRndvIpIeSpreadSheetCell.BORDER_TOP_SIZE,
                .BORDER_TOP_COLOR = aRndvIpIeSpreadSheetCell.BORDER_TOP_COLOR,
                .BORDER_RIGHT_SIZE = aRndvIpIeSpreadSheetCell.BORDER_RIGHT_SIZE,
                .BORDER_RIGHT_COLOR = aRndvIpIeSpreadSheetCell.BORDER_RIGHT_COLOR,
                .COLOR = aRndvIpIeSpreadSheetCell.COLOR,
                .EDITOR = aRndvIpIeSpreadSheetCell.EDITOR,
                .ENABLE = aRndvIpIeSpreadSheetCell.ENABLE,
                .FONT = aRndvIpIeSpreadSheetCell.FONT,
                .FONT_SIZE = aRndvIpIeSpreadSheetCell.FONT_SIZE,
                .FORMAT = aRndvIpIeSpreadSheetCell.FORMAT,
                .FORMULA = aRndvIpIeSpreadSheetCell.FORMULA,
                .ITALIC = aRndvIpIeSpreadSheetCell.ITALIC,
                .LINK = aRndvIpIeSpreadSheetCell.LINK,
                .TEXT_ALIGN = aRndvIpIeSpreadSheetCell.TEXT_ALIGN,
                .UNDERLINE = aRndvIpIeSpreadSheetCell.UNDERLINE,
                .VALUE = aRndvIpIeSpreadSheetCell.VALUE,
                .VERTICAL_ALIGN = aRndvIpIeSpreadSheetCell.VERTICAL_ALIGN,
                .WRAP = aRndvIpIeSpreadSheetCell.WRAP
            }
        End Function

    End Class
End Namespace
