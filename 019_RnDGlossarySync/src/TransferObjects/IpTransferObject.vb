' Copies an info profile (RndvIp) and everything it references from a source unit of work into a
' target one, building on the versioned generic transfer base. GetAssociatedTransferObjects must
' run first. It walks the source profile's attribute, info-field, parameter and
' parameter-attribute rows, wraps each referenced definition in its own transfer object, and
' stores the source rows beside them in the Associated* lists. TransferAssociations then reads
' those lists and uses each associated object's NewTargetObjectToTransfer to write new association
' rows under the target profile's IP and VERSION. This includes spreadsheet definitions and cells
' for spreadsheet info fields. Many version columns keep a source value of -1 and otherwise take
' the target definition's version.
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
    ''' Transfer object for one info profile; the generic base is parameterised with the profile
    ''' entity and its history entity, and this class supplies the profile-specific copying,
    ''' repositories and association handling.
    ''' </summary>
    Public Class IpTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvIp, RndvIpHs)

        ''' <summary>
        ''' Assigned only by the two parameterised constructors and used when an info field's
        ''' display type is SpreadSheet, to copy the spreadsheet itself and obtain its id in the
        ''' target.
        ''' </summary>
        Private ReadOnly Property mSpreadSheetTransferer As ISpreadSheetTransferer

        ''' <summary>
        ''' Set at the end of GetAssociatedTransferObjects; TransferAssociations refuses to run
        ''' while it is False because the Associated* lists would still be empty.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Holds AuTransferObject instances (cast back in TransferAssociations). It is filled first
        ''' from profile-level attributes and then extended by GetAssociatedInfoFieldAttributes with
        ''' attributes found only on info-field rows.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)

        Protected Overridable Property AssociatedInfoFields As New List(Of ITransferObject)

        ''' <summary>
        ''' Each entry pairs the info field's transfer object and the attribute's transfer object
        ''' with the source RndvIpIeAu row, so TransferIpIeAuAssociations can rebuild the row from
        ''' target ids and source values.
        ''' </summary>
        Protected Overridable Property AssociatedInfoFieldAttributes As New List(Of Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu))

        ''' <summary>
        ''' Pairs each source RndvIpIePs row with a transfer object for its parameter definition;
        ''' GetAssociatedPrFromTarget finds an entry by matching the source row's key columns
        ''' against Item1.
        ''' </summary>
        Protected Overridable Property AssociatedParameterDefinitions As New List(Of Tuple(Of RndvIpIePs, PrTransferObject))

        ''' <summary>
        ''' Pairs each source RndvIpIePsAu row with a transfer object for its attribute;
        ''' GetAssociatedPrAuFromTarget matches on all key columns of Item1.
        ''' </summary>
        Protected Overridable Property AssociatedParameterDefinitionAttributes As New List(Of Tuple(Of RndvIpIePsAu, AuTransferObject))

        ''' <summary>
        ''' History rows for the profile are written through the target unit of work's info profile
        ''' history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvIpHs)
            Get
                Return Me.TargetUnitOfWork.InfoProfileHistoryRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvIp)
            Get
                Return Me.TargetUnitOfWork.InfoProfileRepository
            End Get
        End Property

#Region "Constructors" 
        ''' <summary>
        ''' Builds the object from a sync DTO that already identifies the profile, and creates a
        ''' spreadsheet transferer over the same source and target units of work.
        ''' </summary>
        Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)

            Me.mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
        End Sub

        ''' <summary>
        ''' Builds the object straight from a source entity: the DTO is made from its SHORT_DESC and
        ''' VERSION with type InfoProfile. The associated-object collectors in this class use the
        ''' constructors of the other transfer types the same way.
        ''' </summary>
        Sub New(aEntity As RndvIp, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)

            MyBase.New(New SyncObjectDTO With {
                                    .ShortDescription = aEntity.SHORT_DESC,
                                    .Type = ObjectType.InfoProfile,
                                    .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)

            Me.mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
        End Sub

        ''' <summary>
        ''' Parameterless constructor; it creates no spreadsheet transferer and sets none of the
        ''' units of work.
        ''' </summary>
        Sub New()

        End Sub

#End Region

        ''' <summary>
        ''' Returns a new, detached RndvIp with the scalar columns of the source profile.
        ''' Association collections such as RndvIpAu are not copied, so the copy carries no child
        ''' rows into the target.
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
        ''' Overload that gives the target profile the supplied id as its IP.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIp, aID As Decimal)
            aTargetEntity.IP = aID
        End Sub

        ''' <summary>
        ''' Overload that keeps the source profile's IP on the target entity.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIp, aSourceEntity As RndvIp)
            aTargetEntity.IP = aSourceEntity.IP
        End Sub

        ''' <summary>
        ''' The history row is keyed by the target profile's IP and VERSION, and WHAT holds the
        ''' description of What.IpTransferred.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvIp, aTargetHistoryEntity As RndvIpHs)
            aTargetHistoryEntity.IP = aTargetEntity.IP
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.IpTransferred.GetDescription
        End Sub

        ''' <summary>
        ''' Order matters. Attributes are collected before info fields because
        ''' GetAssociatedInfoFieldAttributes reuses an AuTransferObject already in
        ''' AssociatedAttributes. AssociatedAttributes is added to the result only after the info
        ''' fields are collected, so attributes found through info fields are included too.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)

            Me.GetAssociatedAttributes()
            Me.GetAssociatedInfoFields()
            Me.GetAssociatedParameterDefinitions()
            Me.GetAssociatedParameterDefinitionAttributes()

            ' The parameter and parameter-attribute transfer objects are taken from Item2 of their
            ' tuples, so each tuple contributes one associated transfer object.
            Me.AssociatedTransferObjects.AddRange(Me.AssociatedAttributes)
            Me.AssociatedTransferObjects.AddRange(Me.AssociatedInfoFields)
            For Each aPs In Me.AssociatedParameterDefinitions
                Me.AssociatedTransferObjects.Add(aPs.Item2)
            Next

            For Each aPsAu In Me.AssociatedParameterDefinitionAttributes
                Me.AssociatedTransferObjects.Add(aPsAu.Item2)
            Next

            ' Marks the lists as filled; TransferAssociations checks this flag.
            Me.GetAssociationsInvoked = True

            Return Me.AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' Writes every association row for the new target profile. It reads each associated
        ''' transfer object's NewTargetObjectToTransfer, which this class never sets on those
        ''' objects. The base flow must therefore have transferred them before this runs.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            If Not Me.GetAssociationsInvoked Then
                Logger.Instance.Error($"Association transfer can not execute without getting associations.")
                Throw New SynchronizationException($"Association transfer can not execute without getting associations.")
            End If

            ' Profile-level attribute rows come first; a single AuTransferObject can produce
            ' several rows when the profile references that attribute more than once.
            For Each aAttribute As AuTransferObject In Me.AssociatedAttributes
                Me.TransferIpAuAssociation(aAttribute)
            Next

            ' For each distinct info field, the IP_IE row (and any spreadsheet) is written before
            ' the formula, parameter, parameter-attribute and dynamic-attribute rows that hang off
            ' the same info field.
            For Each aInfoField As IeTransferObject In Me.AssociatedInfoFields
                Me.TransferIpIeAssociation(aInfoField)
                Me.TransferIpIeFormulaAssociation(aInfoField)
                Me.TransferIpIePsAssociation(aInfoField)
                Me.TransferIpIePsAuAssociation(aInfoField)
                Me.TransferIpIePsDaAssociation(aInfoField)
            Next

            ' Info-field attribute rows are written last, one per tuple collected by
            ' GetAssociatedInfoFieldAttributes.
            For Each aInfoFieldAttributeTuple As Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu) In Me.AssociatedInfoFieldAttributes
                Me.TransferIpIeAuAssociations(aInfoFieldAttributeTuple)
            Next
        End Sub

        Protected Overrides Sub TransferRelatedData()
            ' do nothing
        End Sub

        ''' <summary>
        ''' Collects the source access-right rows for the same IP and VERSION and stores them in
        ''' EventDetails. When there are none, EventDetails becomes an empty array rather than
        ''' staying as before.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvIp)

            Dim aAccessRightsList As New List(Of CustomKeyValuePair(Of String, Object))
            Dim aReadAccessRights As IQueryable(Of RndvIpAc) = Me.SourceUnitOfWork.InfoProfileAccessRights.Read()
            Dim aSourceAccessRights As IQueryable(Of RndvIpAc) = aReadAccessRights.Where(Function(x) x.IP = aSourceEntity.IP AndAlso x.VERSION = aSourceEntity.VERSION)

            ' Count forces the query to run; only a non-empty result is converted through
            ' GetAccessRightsFromList.
            If aSourceAccessRights IsNot Nothing AndAlso aSourceAccessRights.Count > 0 Then
                aAccessRightsList = Me.GetAccessRightsFromList(aSourceAccessRights)
            End If

            Me.EventDetails = aAccessRightsList.ToArray()
        End Sub

        ''' <summary>
        ''' Takes the new target profile from another IpTransferObject; DirectCast throws
        ''' InvalidCastException for any other type.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            Me.NewTargetObjectToTransfer = DirectCast(aTransferObject, IpTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' Checks that the profile's SC_LC / SC_LC_VERSION life cycle exists in the target. If it
        ''' does not, the source life cycle is read only so that its NAME can appear in the logged
        ''' and thrown message.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If (Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, Me.ObjectFromSourceDB.SC_LC, Me.ObjectFromSourceDB.SC_LC_VERSION)) Then
                Dim aLifeCycle As RndvLc = Me.SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = Me.ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = Me.ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
                Logger.Instance.ErrorFormat($"{Me.SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {aLifeCycle.NAME} and version = {Me.ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
                Throw New SynchronizationException($"{Me.SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {aLifeCycle.NAME} and version = {Me.ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            End If
        End Sub

        ''' <summary>
        ''' Rewrites the source profile's life-cycle reference in place (ByRef) to the ids of the
        ''' matching target life cycle. For example, source SC_LC 12 version 2 that resolves to
        ''' target LC 40 version 1 becomes 40 and 1. With no target match, both become 0.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvIp)
            Dim aTargetRndvLc As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
            aObjectFromSourceDB.SC_LC = If(aTargetRndvLc IsNot Nothing, aTargetRndvLc.LC, Decimal.Zero)
            aObjectFromSourceDB.SC_LC_VERSION = If(aTargetRndvLc IsNot Nothing, aTargetRndvLc.VERSION, Decimal.Zero)
        End Sub

#Region "Get Associations"

        ''' <summary>
        ''' Wraps each distinct attribute referenced at profile level in a new AuTransferObject.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim AssociatedUniqueRndvAus As HashSet(Of RndvAu) = Me.GetSetOfAssociatedRndvAu
            For Each aAss As RndvAu In AssociatedUniqueRndvAus
                Me.AssociatedAttributes.Add(New AuTransferObject(aAss, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.StatusModifierApi, Me.LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Resolves the parameter definition of every source RndvIpIePs row through SyncCommon and
        ''' stores the row together with a new PrTransferObject. Lookups in
        ''' GetAssociatedPrFromTarget therefore start from the row, not from the definition.
        ''' </summary>
        Private Sub GetAssociatedParameterDefinitions()
            Dim aUniqueParameters As New HashSet(Of RndvPr)(New ParameterDefinitionComparer)

            For Each aIpIePs As RndvIpIePs In ObjectFromSourceDB.RndvIpIePs
                Dim aPs As RndvPr = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, aIpIePs.PR, aIpIePs.PR_VERSION)
                aUniqueParameters.Add(aPs)
                If aUniqueParameters.Contains(aPs) Then
                    Me.AssociatedParameterDefinitions.Add(New Tuple(Of RndvIpIePs, PrTransferObject)(aIpIePs, New PrTransferObject(aPs, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.StatusModifierApi, Me.LanguageEntityTransferer)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same pattern as GetAssociatedParameterDefinitions, for RndvIpIePsAu rows and their
        ''' attributes; each stored tuple keeps the source row for matching in
        ''' GetAssociatedPrAuFromTarget.
        ''' </summary>
        Private Sub GetAssociatedParameterDefinitionAttributes()
            Dim aUniqueAttributes As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)

            For Each aIpIePsAu As RndvIpIePsAu In ObjectFromSourceDB.RndvIpIePsAu
                Dim aAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, aIpIePsAu.AU, aIpIePsAu.AU_VERSION)
                aUniqueAttributes.Add(aAu)
                If aUniqueAttributes.Contains(aAu) Then
                    Me.AssociatedParameterDefinitionAttributes.Add(New Tuple(Of RndvIpIePsAu, AuTransferObject)(aIpIePsAu, New AuTransferObject(aAu, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.StatusModifierApi, Me.LanguageEntityTransferer)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' The set uses AttributeDefinitionComparer, so two RndvIpAu rows that resolve to the same
        ''' attribute definition yield one entry and one transfer object.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim aUniqueAttributes As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)

            For Each aIpAu As RndvIpAu In ObjectFromSourceDB.RndvIpAu
                Dim aAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, aIpAu.AU, aIpAu.AU_VERSION)
                aUniqueAttributes.Add(aAu)
            Next

            Return aUniqueAttributes
        End Function

        ''' <summary>
        ''' Reads the info-field attribute rows for one IP_IE row, matched on IP, VERSION, IE and
        ''' IE_VERSION, directly from the source repository. Each row is stored with the info
        ''' field's transfer object.
        ''' </summary>
        Private Sub GetAssociatedInfoFieldAttributes(aRndvIpIe As RndvIpIe, aIeTransferObject As IeTransferObject)
            Dim aIpIeAttributes As RndvIpIeAu() = SourceUnitOfWork.InfoProfileInfoFieldAttributesRepository.Read().Where(Function(x) x.IP = aRndvIpIe.IP AndAlso x.VERSION = aRndvIpIe.VERSION AndAlso x.IE = aRndvIpIe.IE AndAlso x.IE_VERSION = aRndvIpIe.IE_VERSION.Value).ToArray()
            Dim aProcessedAttributes As New List(Of RndvAu)
            For Each aIpIeAu As RndvIpIeAu In aIpIeAttributes
                Dim aSourceAttribute As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, aIpIeAu.AU, aIpIeAu.AU_VERSION)

                Dim aAttributeTransferObject As New AuTransferObject(aSourceAttribute, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.StatusModifierApi, Me.LanguageEntityTransferer)
                ' An attribute already present with the same SHORT_DESC and VERSION is reused
                ' instead of the new object. The tuple then points at the instance that is in the
                ' associated list and whose target object gets set. The newly built object is
                ' simply dropped.
                If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = aAttributeTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = aAttributeTransferObject.ObjectFromSourceDB.VERSION) Then
                    Me.AssociatedAttributes.Add(aAttributeTransferObject)
                Else
                    aAttributeTransferObject = AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = aAttributeTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = aAttributeTransferObject.ObjectFromSourceDB.VERSION).First
                End If
                AssociatedInfoFieldAttributes.Add(New Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu)(aIeTransferObject, aAttributeTransferObject, aIpIeAu))
                aProcessedAttributes.Add(aSourceAttribute)
            Next
        End Sub

        ''' <summary>
        ''' Uses InfoFieldDefinitionComparer to handle each info field definition once, even when
        ''' the profile places it several times. TransferIpIeAssociation later still writes every
        ''' placement, because it filters source rows by IE only.
        ''' </summary>
        Private Sub GetAssociatedInfoFields()
            Dim aUniqueInfoFields As New List(Of RndvIe)
            For Each aInfoField As RndvIpIe In Me.ObjectFromSourceDB.RndvIpIe
                Dim aIe As RndvIe = Me.SyncCommon.GetInfoFieldByAssocIdAndVersion(Me.SourceUnitOfWork, aInfoField.IE, aInfoField.IE_VERSION)
                If Not aUniqueInfoFields.Contains(aIe, New InfoFieldDefinitionComparer) Then
                    Dim aTransferObject As New IeTransferObject(aIe, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, Me.StatusModifierApi, Me.LanguageEntityTransferer)
                    Me.AssociatedInfoFields.Add(aTransferObject)
                    ' Attributes are collected only for the first IP_IE row of each distinct info
                    ' field, since this call sits inside the uniqueness check.
                    Me.GetAssociatedInfoFieldAttributes(aInfoField, aTransferObject)
                    aUniqueInfoFields.Add(aIe)
                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Selects the profile's RndvIpAu rows for this attribute's AU id. It compares the VERSION
        ''' of the attribute that SyncCommon resolves for each row, rather than the raw AU_VERSION
        ''' column, with the transfer object's source version.
        ''' </summary>
        Private Sub TransferIpAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
            Dim aIpAttributes As List(Of RndvIpAu) = Me.ObjectFromSourceDB.RndvIpAu.Where(Function(x) x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                                                                                                      x.IP = Me.ObjectFromSourceDB.IP AndAlso
                                                                                                      x.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso
                                                                                                      SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAssociatedAuTransferObject.ObjectFromSourceDB.VERSION).ToList
            If aIpAttributes IsNot Nothing AndAlso aIpAttributes.Count > 0 Then
                For Each aIpAu As RndvIpAu In aIpAttributes
                    ' IIf returns Object, hence the conversion. Example: a source AU_VERSION of -1
                    ' stays -1; a source AU_VERSION of 3 with a target attribute at version 1
                    ' gives 1.
                    Dim aAuVersion As Decimal = Convert.ToDecimal(IIf(aIpAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim aNewAuAssoc As New RndvIpAu() With {
                                                    .IP = Me.NewTargetObjectToTransfer.IP,
                                                    .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                                                    .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                                                    .AU_VERSION = aAuVersion,
                                                    .AUSEQ = aIpAu.AUSEQ,
                                                    .VALUE = aIpAu.VALUE
                                                    }
                    Me.TargetUnitOfWork.InfoProfileAttributesRepository.Create(aNewAuAssoc)
                    ' Language-dependent data of the source row is copied onto the newly created
                    ' target row.
                    Me.TransferLanguageEntities(aIpAu, aNewAuAssoc)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates a target IP_IE row for every source placement of this info field. The copy keeps
        ''' SEQ, position and display settings and gets the target profile and info field ids.
        ''' </summary>
        Private Sub TransferIpIeAssociation(aAssociatedIeTranferObject As IeTransferObject)
            Dim aIpIes As List(Of RndvIpIe) = Me.ObjectFromSourceDB.RndvIpIe.Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE AndAlso
                                                                                              x.IP = Me.ObjectFromSourceDB.IP AndAlso
                                                                                              x.VERSION = Me.ObjectFromSourceDB.VERSION).ToList
            If aIpIes IsNot Nothing AndAlso aIpIes.Count > 0 Then
                For Each aRndvIpIe As RndvIpIe In aIpIes
                    ' IE_VERSION is nullable here and read with .Value; -1 is kept and any other
                    ' value becomes the target info field's version.
                    Dim aIeVersion As Decimal = Convert.ToDecimal(IIf(aRndvIpIe.IE_VERSION.Value = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                    Dim aNewIeAssoc As RndvIpIe = GetShallowCopyRndvIpIe(aRndvIpIe)
                    aNewIeAssoc.IP = Me.NewTargetObjectToTransfer.IP
                    aNewIeAssoc.VERSION = Me.NewTargetObjectToTransfer.VERSION
                    aNewIeAssoc.IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE
                    aNewIeAssoc.IE_VERSION = aIeVersion

                    Me.TargetUnitOfWork.InfoProfileInfoFieldsRepository.Create(aNewIeAssoc)

                    TransferLanguageEntities(aRndvIpIe, aNewIeAssoc)

                    ' Only spreadsheet info fields carry a spreadsheet. It is located by the
                    ' source row's IP, VERSION, IE and SEQ, so each placement has its own sheet.
                    If aAssociatedIeTranferObject.ObjectFromSourceDB.DSP_TP = DisplayType.SpreadSheet Then
                        'Transfer and create spreadsheet definition
                        Dim aIeSpreadsheetFromSource As RndvIpIeSpreadSheet = SourceUnitOfWork.InfoProfileInfoFieldsSpreadsheetRepository.Read().
                            FirstOrDefault(Function(x) x.IP = aRndvIpIe.IP AndAlso x.VERSION = aRndvIpIe.VERSION AndAlso x.IE = aRndvIpIe.IE AndAlso x.SEQ = aRndvIpIe.SEQ)
                        If aIeSpreadsheetFromSource Is Nothing Then
                            Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.RndvIpIeTable.ToString(), aRndvIpIe.IE.ToString(), aRndvIpIe.IE_VERSION.ToString())
                        End If

                        ' The spreadsheet itself is copied first so that its target id can be used
                        ' for the link row and for the cells.
                        Dim aSpreadSheetIdInTarget As Decimal = mSpreadSheetTransferer.TransferSpreadSheet(aIeSpreadsheetFromSource.ID)

                        Dim aIeSpreadSheetCreated As RndvIpIeSpreadSheet = Me.TransferIpIeSpreadSheetAssociatedData(aIeSpreadsheetFromSource, aNewIeAssoc, aSpreadSheetIdInTarget)
                        Me.TransferIpIeSpreadSheetCells(aIeSpreadsheetFromSource.ID, aIeSpreadSheetCreated)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates the link row between the target IP_IE placement and the copied spreadsheet. Keys
        ''' come from the already-created target IP_IE row, SEQ from the source link, and ID is the
        ''' spreadsheet id returned by the spreadsheet transferer.
        ''' </summary>
        Private Function TransferIpIeSpreadSheetAssociatedData(aIpIeSpreadsheetFromSource As RndvIpIeSpreadSheet, aIpIeTarget As RndvIpIe, aSpreadSheetIdInTarget As Decimal) As RndvIpIeSpreadSheet
            'Create Spreadsheet
            Dim aRndvIpIeSpreadSheet As New RndvIpIeSpreadSheet() With {
                                                                        .IP = aIpIeTarget.IP,
                                                                        .VERSION = aIpIeTarget.VERSION,
                                                                        .IE = aIpIeTarget.IE,
                                                                        .SEQ = aIpIeSpreadsheetFromSource.SEQ,
                                                                        .ID = aSpreadSheetIdInTarget
                                                                        }
            TargetUnitOfWork.InfoProfileInfoFieldsSpreadsheetRepository.Create(aRndvIpIeSpreadSheet)
            Return aRndvIpIeSpreadSheet
        End Function

        ''' <summary>
        ''' Copies every cell of the source spreadsheet. Only IP, VERSION and SS_ID are switched to
        ''' target values; WS_ID, ROW_ID and the cell ID are kept as in the source.
        ''' </summary>
        Private Sub TransferIpIeSpreadSheetCells(aSpreadSheetIdFromSource As Decimal, aTargetSs As RndvIpIeSpreadSheet)
            Dim aSourceSsCells As List(Of RndvIpIeSpreadSheetCell) = SourceUnitOfWork.InfoProfileInfoFieldSpreadSheetCellRepository.Read(). _
                Where(Function(x) x.SS_ID = aSpreadSheetIdFromSource).ToList()
            For Each cell As RndvIpIeSpreadSheetCell In aSourceSsCells
                'Create Spreadsheet Cell
                Dim aRndvIpIeSpreadSheet As RndvIpIeSpreadSheetCell = GetShallowCopyRndvIpIeSpreadSheetCell(cell)
                aRndvIpIeSpreadSheet.IP = aTargetSs.IP
                aRndvIpIeSpreadSheet.VERSION = aTargetSs.VERSION
                aRndvIpIeSpreadSheet.SS_ID = aTargetSs.ID

                TargetUnitOfWork.InfoProfileInfoFieldSpreadSheetCellRepository.Create(aRndvIpIeSpreadSheet)
            Next
        End Sub

        ''' <summary>
        ''' Formula rows are selected by IE alone. Each gets a fresh ID from the target unit of
        ''' work's sequence, and IE_SEQ, formula text and identifier are copied unchanged.
        ''' </summary>
        Private Sub TransferIpIeFormulaAssociation(aAssociatedIeTranferObject As IeTransferObject)
            Dim aIpIeFormula As List(Of RndvIpIeFormula) = Me.ObjectFromSourceDB.RndvIpIeFormula.Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).ToList
            If aIpIeFormula IsNot Nothing AndAlso aIpIeFormula.Count > 0 Then
                For Each aRndvIpIeFormula As RndvIpIeFormula In aIpIeFormula
                    Dim aNewIpIeFormula As New RndvIpIeFormula() With {
                        .ID = TargetUnitOfWork.GetSequence(Of RndvIpIeFormula)(),
                        .IP = Me.NewTargetObjectToTransfer.IP,
                        .IP_VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                        .IE_SEQ = aRndvIpIeFormula.IE_SEQ,
                        .CALC_FORMULA = aRndvIpIeFormula.CALC_FORMULA,
                        .IDENTIFIER = aRndvIpIeFormula.IDENTIFIER
                    }

                    TargetUnitOfWork.InfoProfileInfoFieldsFormulasRepository.Create(aNewIpIeFormula)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes parameter-attribute rows for this info field. The target attribute comes from the
        ''' tuple that matches the source row exactly. Unlike IE_VERSION, AU_VERSION always takes
        ''' the target attribute's version, even when the source holds -1.
        ''' </summary>
        Private Sub TransferIpIePsAuAssociation(aAssociatedIeTranferObject As IeTransferObject)
            Dim aIpIePsAus As List(Of RndvIpIePsAu) = Me.ObjectFromSourceDB.RndvIpIePsAu.Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).ToList
            If aIpIePsAus IsNot Nothing AndAlso aIpIePsAus.Count > 0 Then

                For Each aIpIePsAu In aIpIePsAus

                    ' Throws SynchronizationException when no collected tuple matches this source
                    ' row.
                    Dim aAssociatedPrAu As AuTransferObject = Me.GetAssociatedPrAuFromTarget(aIpIePsAu)

                    Dim aNewIpIePsAu As New RndvIpIePsAu() With {
                                                    .IP = Me.NewTargetObjectToTransfer.IP,
                                                    .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                                                    .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                                                    .IE_VERSION = If(aIpIePsAu.IE_VERSION = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION),
                                                    .IE_SEQ = aIpIePsAu.IE_SEQ,
                                                    .PR_SEQ = aIpIePsAu.PR_SEQ,
                                                    .AU = aAssociatedPrAu.NewTargetObjectToTransfer.AU,
                                                    .AU_VERSION = aAssociatedPrAu.NewTargetObjectToTransfer.VERSION,
                                                    .AUSEQ = aIpIePsAu.AUSEQ,
                                                    .VALUE = aIpIePsAu.VALUE
                                                    }

                    Me.TargetUnitOfWork.InfoProfileInfoFieldParameterAttributesRepository.Create(aNewIpIePsAu)
                    Me.TransferLanguageEntities(aIpIePsAu, aNewIpIePsAu)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Writes parameter rows for this info field. PR and PR_VERSION come from the matching
        ''' PrTransferObject's target definition, and limits, specs, deviations, target and other
        ''' columns are copied from the source row.
        ''' </summary>
        Private Sub TransferIpIePsAssociation(aAssociatedIeTranferObject As IeTransferObject)
            Dim aIpIePss As List(Of RndvIpIePs) = Me.ObjectFromSourceDB.RndvIpIePs.Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).ToList
            If aIpIePss IsNot Nothing AndAlso aIpIePss.Count > 0 Then
                For Each aIpIePs In aIpIePss

                    ' Search the IP_IE_PS in the target database.
                    Dim aAssociatedPsTransferObject As PrTransferObject = Me.GetAssociatedPrFromTarget(aIpIePs)
                    Dim aNewIpIePs As New RndvIpIePs() With {
                                                    .IP = Me.NewTargetObjectToTransfer.IP,
                                                    .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                                                    .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                                                    .IE_VERSION = If(aIpIePs.IE_VERSION = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION),
                                                    .IE_SEQ = aIpIePs.IE_SEQ,
                                                    .PR = aAssociatedPsTransferObject.NewTargetObjectToTransfer.PR,
                                                    .PR_VERSION = aAssociatedPsTransferObject.NewTargetObjectToTransfer.VERSION,
                                                    .PR_SEQ = aIpIePs.PR_SEQ,
                                                    .SHORT_DESC = aIpIePs.SHORT_DESC,
                                                    .UNIT = aIpIePs.UNIT,
                                                    .LOW_LIMIT = aIpIePs.LOW_LIMIT,
                                                    .HIGH_LIMIT = aIpIePs.HIGH_LIMIT,
                                                    .LOW_SPEC = aIpIePs.LOW_SPEC,
                                                    .HIGH_SPEC = aIpIePs.HIGH_SPEC,
                                                    .LOW_DEV = aIpIePs.LOW_DEV,
                                                    .REL_LOW_DEV = aIpIePs.REL_LOW_DEV,
                                                    .TARGET = aIpIePs.TARGET,
                                                    .HIGH_DEV = aIpIePs.HIGH_DEV,
                                                    .REL_HIGH_DEV = aIpIePs.REL_HIGH_DEV,
                                                    .ORDER_NUMBER = aIpIePs.ORDER_NUMBER,
                                                    .VALUE_S = aIpIePs.VALUE_S,
                                                    .FREQ_TP = aIpIePs.FREQ_TP
                                                    }

                    Me.TargetUnitOfWork.InfoProfileInfoFieldsPsRepository.Create(aNewIpIePs)
                    Me.TransferLanguageEntities(aIpIePs, aNewIpIePs)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes dynamic-attribute rows for this info field. The layout is fetched once per info
        ''' field, the parameter comes from the collected tuples, and the attribute is matched in
        ''' the target by SHORT_DESC. LY_VERSION keeps -1 like IE_VERSION.
        ''' </summary>
        Private Sub TransferIpIePsDaAssociation(aAssociatedIeTranferObject As IeTransferObject)
            Dim aIpIePsDas As List(Of RndvIpIePsDa) = Me.ObjectFromSourceDB.RndvIpIePsDa.Where(Function(x) x.IE = aAssociatedIeTranferObject.ObjectFromSourceDB.IE).ToList
            If aIpIePsDas IsNot Nothing AndAlso aIpIePsDas.Count > 0 Then
                Dim aAssociatedLayout As LyTransferObject = aAssociatedIeTranferObject.GetNewTargetLayoutWhenIeIsPpsg
                For Each aIpIePsDa In aIpIePsDas
                    Dim aAssociatedPs As PrTransferObject = Me.GetAssociatedPrFromTarget(aIpIePsDa)
                    Dim aAssociatedAttribute As RndvAu = Me.GetAssociatedAttributeFromTarget(aIpIePsDa)
                    ' A missing target attribute is logged and turned into a
                    ' SynchronizationException before any row is created for this source row.
                    If aAssociatedAttribute Is Nothing Then
                        Logger.Instance.Error($"Association of type ""{ObjectType.Attribute.ToString()}"" with id ""{aIpIePsDa.AU.ToString()}"" not found")
                        Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" not found", ObjectType.Attribute.ToString(), aIpIePsDa.AU.ToString())
                    End If

                    Dim aNewIpIePsDa As New RndvIpIePsDa() With {
                        .IP = Me.NewTargetObjectToTransfer.IP,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .IE = aAssociatedIeTranferObject.NewTargetObjectToTransfer.IE,
                        .IE_VERSION = If(aIpIePsDa.IE_VERSION = -1, -1, aAssociatedIeTranferObject.NewTargetObjectToTransfer.VERSION),
                        .IE_SEQ = aIpIePsDa.IE_SEQ,
                        .PR = aAssociatedPs.NewTargetObjectToTransfer.PR,
                        .PR_VERSION = aAssociatedPs.NewTargetObjectToTransfer.VERSION,
                        .PR_SEQ = aIpIePsDa.PR_SEQ,
                        .LY = aAssociatedLayout.NewTargetObjectToTransfer.LY,
                        .LY_VERSION = If(aIpIePsDa.LY_VERSION = -1, -1, aAssociatedLayout.NewTargetObjectToTransfer.VERSION),
                        .SEQ = aIpIePsDa.SEQ,
                        .AU = aAssociatedAttribute.AU
                    }
                    Me.TargetUnitOfWork.InfoProfileInfoFieldParameterDynamicAttributesRepository.Create(aNewIpIePsDa)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Finds the source attribute by AU id, then the target attribute with the same SHORT_DESC.
        ''' ReadLocal is tried first and Read only when that gives nothing. Returns Nothing when
        ''' neither finds a match.
        ''' </summary>
        Private Function GetAssociatedAttributeFromTarget(aIpIePsDaSource As RndvIpIePsDa) As RndvAu
            Dim aAttributeFromSource As RndvAu = Me.SourceUnitOfWork.AttributeDefinitionRepository.Read.FirstOrDefault(Function(x) x.AU = aIpIePsDaSource.AU)
            Dim aAttributeFromTarget As RndvAu = Me.TargetUnitOfWork.AttributeDefinitionRepository.ReadLocal.FirstOrDefault(Function(x) x.SHORT_DESC = aAttributeFromSource.SHORT_DESC)
            If aAttributeFromTarget Is Nothing Then
                aAttributeFromTarget = Me.TargetUnitOfWork.AttributeDefinitionRepository.Read.FirstOrDefault(Function(x) x.SHORT_DESC = aAttributeFromSource.SHORT_DESC)
            End If

            Return aAttributeFromTarget
        End Function

        ''' <summary>
        ''' Matches on IP, VERSION, IE, IE_SEQ and PR_SEQ of the source row, not on PR. Logs and
        ''' throws SynchronizationException when no tuple matches.
        ''' </summary>
        Private Function GetAssociatedPrFromTarget(aIpIePsSource As RndvIpIePs) As PrTransferObject
            Dim aIpIePsTuple As Tuple(Of RndvIpIePs, PrTransferObject) = AssociatedParameterDefinitions.FirstOrDefault(Function(x) x.Item1.IP = aIpIePsSource.IP AndAlso
                                                                                                                                x.Item1.VERSION = aIpIePsSource.VERSION AndAlso
                                                                                                                                x.Item1.IE = aIpIePsSource.IE AndAlso
                                                                                                                                x.Item1.IE_SEQ = aIpIePsSource.IE_SEQ AndAlso
                                                                                                                                x.Item1.PR_SEQ = aIpIePsSource.PR_SEQ)
            If aIpIePsTuple Is Nothing Then
                Logger.Instance.Error($"Association of type ""{ObjectType.ParameterDefinition.ToString()}"" with id ""{aIpIePsSource.PR.ToString()}"" and version ""{aIpIePsSource.PR_VERSION.ToString(".")}"" not found")
                Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.ParameterDefinition.ToString(), aIpIePsSource.PR.ToString(), aIpIePsSource.PR_VERSION.ToString("."))
            End If
            Return aIpIePsTuple.Item2
        End Function

        ''' <summary>
        ''' Overload for dynamic-attribute rows; besides the placement keys it also requires PR and
        ''' PR_VERSION to match the stored source parameter row.
        ''' </summary>
        Private Function GetAssociatedPrFromTarget(aIpIePsDaSource As RndvIpIePsDa) As PrTransferObject
            Dim aIpIePsTuple As Tuple(Of RndvIpIePs, PrTransferObject) = AssociatedParameterDefinitions.FirstOrDefault(Function(x) x.Item1.IP = aIpIePsDaSource.IP AndAlso
                                                                                                                                x.Item1.VERSION = aIpIePsDaSource.VERSION AndAlso
                                                                                                                                x.Item1.IE = aIpIePsDaSource.IE AndAlso
                                                                                                                                x.Item1.IE_SEQ = aIpIePsDaSource.IE_SEQ AndAlso
                                                                                                                                x.Item1.PR = aIpIePsDaSource.PR AndAlso
                                                                                                                                x.Item1.PR_VERSION = aIpIePsDaSource.PR_VERSION AndAlso
                                                                                                                                x.Item1.PR_SEQ = aIpIePsDaSource.PR_SEQ)
            If aIpIePsTuple Is Nothing Then
                Logger.Instance.Error($"Association of type ""{ObjectType.ParameterDefinition.ToString()}"" with id ""{aIpIePsDaSource.PR.ToString()}"" and version ""{aIpIePsDaSource.PR_VERSION.ToString(".")}"" not found")
                Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.ParameterDefinition.ToString(), aIpIePsDaSource.PR.ToString(), aIpIePsDaSource.PR_VERSION.ToString("."))
            End If
            Return aIpIePsTuple.Item2
        End Function

        ''' <summary>
        ''' Requires every key column of the stored source row to match, including AU, AU_VERSION
        ''' and AUSEQ. Logs and throws when none does.
        ''' </summary>
        Private Function GetAssociatedPrAuFromTarget(aIpIePsAuSource As RndvIpIePsAu) As AuTransferObject
            Dim aIpIePsAu As Tuple(Of RndvIpIePsAu, AuTransferObject) = AssociatedParameterDefinitionAttributes.FirstOrDefault(Function(x) x.Item1.IP = aIpIePsAuSource.IP AndAlso
                                                                                                                                x.Item1.VERSION = aIpIePsAuSource.VERSION AndAlso
                                                                                                                                x.Item1.IE = aIpIePsAuSource.IE AndAlso
                                                                                                                                x.Item1.IE_VERSION = aIpIePsAuSource.IE_VERSION AndAlso
                                                                                                                                x.Item1.IE_SEQ = aIpIePsAuSource.IE_SEQ AndAlso
                                                                                                                                x.Item1.PR_SEQ = aIpIePsAuSource.PR_SEQ AndAlso
                                                                                                                                x.Item1.AU = aIpIePsAuSource.AU AndAlso
                                                                                                                                x.Item1.AU_VERSION = aIpIePsAuSource.AU_VERSION AndAlso
                                                                                                                                x.Item1.AUSEQ = aIpIePsAuSource.AUSEQ)
            If aIpIePsAu Is Nothing Then
                Logger.Instance.Error($"Association of type ""{ObjectType.Attribute.ToString()}"" with id ""{aIpIePsAuSource.AU.ToString()}"" and version ""{aIpIePsAuSource.AU_VERSION.ToString(".")}"" not found")
                Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.Attribute.ToString(), aIpIePsAuSource.AU.ToString(), aIpIePsAuSource.AU_VERSION.ToString("."))
            End If

            Return aIpIePsAu.Item2
        End Function

        ''' <summary>
        ''' Builds the target info-field attribute row from the three tuple parts: ids from the two
        ''' transfer objects' target entities, and SEQ, AUSEQ and VALUE from the source row. Both
        ''' versions keep -1.
        ''' </summary>
        Private Sub TransferIpIeAuAssociations(aTuple As Tuple(Of IeTransferObject, AuTransferObject, RndvIpIeAu))
            Dim aNewIpIeAttribute As New RndvIpIeAu() With {
                        .IP = Me.NewTargetObjectToTransfer.IP,
                        .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                        .IE = aTuple.Item1.NewTargetObjectToTransfer.IE,
                        .IE_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.IE_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                        .SEQ = aTuple.Item3.SEQ,
                        .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                        .AUSEQ = aTuple.Item3.AUSEQ,
                        .VALUE = aTuple.Item3.VALUE
                    }

            Me.TargetUnitOfWork.InfoProfileInfoFieldAttributesRepository.Create(aNewIpIeAttribute)
            Me.TransferLanguageEntities(aTuple.Item3, aNewIpIeAttribute)
        End Sub

        ''' <summary>
        ''' Copies the IP_IE columns into a new entity; TransferIpIeAssociation then overwrites IP,
        ''' VERSION, IE and IE_VERSION with target values.
        ''' </summary>
        Private Function GetShallowCopyRndvIpIe(aRndvIpIe As RndvIpIe) As RndvIpIe
            Return New RndvIpIe() With {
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
        ''' Copies all cell columns into a new entity; TransferIpIeSpreadSheetCells then overwrites
        ''' IP, VERSION and SS_ID.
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
