' Copies one version of a parameter definition (RndvPr) from a source unit of work to a target
' one, on top of a versioned generic transfer base that handles the main row and its RndvPrHs
' history row. GetAssociatedTransferObjects turns the linked attribute, method and chart-type
' definitions into transfer objects of their own. TransferAssociations then recreates the link
' rows (RndvPrAu, RndvPrMt, RndvPrMtAu, RndvPrCy) against the NewTargetObjectToTransfer of this
' object and of each associated object, so those must already hold their target rows. A flag makes
' TransferAssociations fail unless the associations were gathered first. A link version of -1 is
' always written as -1; any other version is replaced by the target version of the linked object.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

''' <summary>
''' Transfer object for parameter definitions; the base class is typed with the main entity RndvPr
''' and its history entity RndvPrHs.
''' </summary>
Public Class PrTransferObject
    Inherits TransferObjects.GenericTransferObjectWithversioning(Of RndvPr, RndvPrHs)

#Region " Constructors "

    ''' <summary>
    ''' Builds the transfer from an existing sync descriptor and hands every dependency unchanged to
    ''' the base class.
    ''' </summary>
    Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO,
                   ByVal aSourceUoW As IUnitOfWork,
                   ByVal aTargetUoW As IUnitOfWork,
                   ByVal aSyncCommon As ISyncCommon,
                   ByVal aStatusModifierApi As IStatusModifierApi,
                   ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Builds the sync descriptor from a loaded entity, using its SHORT_DESC and VERSION with type
    ''' ParameterDefinition. This is the same form in which attribute, method and chart-type
    ''' transfer objects are created from their entities below.
    ''' </summary>
    Public Sub New(ByVal aEntity As RndvPr,
                   ByVal aSourceUoW As IUnitOfWork,
                   ByVal aTargetUoW As IUnitOfWork,
                   ByVal aSyncCommon As ISyncCommon,
                   ByVal aStatusModifierApi As IStatusModifierApi,
                   ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.ParameterDefinition, .Version = aEntity.VERSION},
                   aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Parameterless form that only runs the base parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region ' Constructors

#Region " Properties "

    ''' <summary>
    ''' Set to True by GetAssociatedTransferObjects; TransferAssociations throws a
    ''' SynchronizationException while it is False.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean

    ''' <summary>
    ''' Holds the directly linked attributes and also the attributes reached through method links,
    ''' with at most one entry per short description and version added from the method path.
    ''' </summary>
    Protected Property AssociatedAttributes As New List(Of ITransferObject)
    Protected Property AssociatedMethods As New List(Of TransferObjects.MtTransferObject)
    ''' <summary>
    ''' One entry per source RndvPrMtAu row: the owning method transfer object, the attribute
    ''' transfer object (possibly shared with AssociatedAttributes) and the source row whose SEQ,
    ''' AUSEQ, VALUE and versions are copied.
    ''' </summary>
    Protected Property AssociatedMethodAttributes As New List(Of Tuple(Of TransferObjects.MtTransferObject, TransferObjects.AuTransferObject, RndvPrMtAu))
    Protected Property AssociatedChartTypes As New List(Of TransferObjects.CyTransferObject)

    ''' <summary>
    ''' History rows for this object type are written through the parameter definition history
    ''' repository of the target unit of work.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvPrHs)
        Get
            Return Me.TargetUnitOfWork.ParameterDefinitionHistoryRepository
        End Get
    End Property
    ''' <summary>
    ''' Main rows are read and written through the parameter definition repository of the target
    ''' unit of work.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvPr)
        Get
            Return Me.TargetUnitOfWork.ParameterDefinitionRepository
        End Get
    End Property

#End Region ' Properties

#Region " Overrides "

    ''' <summary>
    ''' Copies only the listed columns of the source row. Association collections such as RndvPrAu
    ''' and RndvPrMt are not set on the copy; their rows are recreated separately in
    ''' TransferAssociations with target keys.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvPr
        Return New RndvPr With {.PR = Me.ObjectFromSourceDB.PR,
                                .SHORT_DESC = Me.ObjectFromSourceDB.SHORT_DESC,
                                .VERSION = Me.ObjectFromSourceDB.VERSION,
                                .EFFECTIVE_FROM = Me.ObjectFromSourceDB.EFFECTIVE_FROM,
                                .EFFECTIVE_TILL = Me.ObjectFromSourceDB.EFFECTIVE_TILL,
                                .DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION,
                                .UNIT = Me.ObjectFromSourceDB.UNIT,
                                .FORMAT = Me.ObjectFromSourceDB.FORMAT,
                                .TD_INFO = Me.ObjectFromSourceDB.TD_INFO,
                                .TD_INFO_UNIT = Me.ObjectFromSourceDB.TD_INFO_UNIT,
                                .CONFIRM_UID = Me.ObjectFromSourceDB.CONFIRM_UID,
                                .DEF_VAL_TP = Me.ObjectFromSourceDB.DEF_VAL_TP,
                                .DEF_AU_LEVEL = Me.ObjectFromSourceDB.DEF_AU_LEVEL,
                                .DEF_VAL = Me.ObjectFromSourceDB.DEF_VAL,
                                .ALLOW_ANY_MT = Me.ObjectFromSourceDB.ALLOW_ANY_MT,
                                .DELAY = Me.ObjectFromSourceDB.DELAY,
                                .DELAY_UNIT = Me.ObjectFromSourceDB.DELAY_UNIT,
                                .MIN_NR_RESULTS = Me.ObjectFromSourceDB.MIN_NR_RESULTS,
                                .CALC_METHOD = Me.ObjectFromSourceDB.CALC_METHOD,
                                .CALC_CF = Me.ObjectFromSourceDB.CALC_CF,
                                .ALARM_ORDER = Me.ObjectFromSourceDB.ALARM_ORDER,
                                .SETA_SPECS = Me.ObjectFromSourceDB.SETA_SPECS,
                                .SETA_LIMITS = Me.ObjectFromSourceDB.SETA_LIMITS,
                                .SETA_TARGET = Me.ObjectFromSourceDB.SETA_TARGET,
                                .SETB_SPECS = Me.ObjectFromSourceDB.SETB_SPECS,
                                .SETB_LIMITS = Me.ObjectFromSourceDB.SETB_LIMITS,
                                .SETB_TARGET = Me.ObjectFromSourceDB.SETB_TARGET,
                                .SETC_SPECS = Me.ObjectFromSourceDB.SETC_SPECS,
                                .SETC_LIMITS = Me.ObjectFromSourceDB.SETC_LIMITS,
                                .SETC_TARGET = Me.ObjectFromSourceDB.SETC_TARGET,
                                .IS_TEMPLATE = Me.ObjectFromSourceDB.IS_TEMPLATE,
                                .LOG_EXCEPTIONS = Me.ObjectFromSourceDB.LOG_EXCEPTIONS,
                                .SC_LC = Me.ObjectFromSourceDB.SC_LC,
                                .SC_LC_VERSION = Me.ObjectFromSourceDB.SC_LC_VERSION,
                                .INHERIT_AU = Me.ObjectFromSourceDB.INHERIT_AU,
                                .LAST_COMMENT = Me.ObjectFromSourceDB.LAST_COMMENT,
                                .PR_CLASS = Me.ObjectFromSourceDB.PR_CLASS,
                                .LOG_HS = Me.ObjectFromSourceDB.LOG_HS,
                                .ALLOW_MODIFY = Me.ObjectFromSourceDB.ALLOW_MODIFY,
                                .ACTIVE = Me.ObjectFromSourceDB.ACTIVE,
                                .LC = Me.ObjectFromSourceDB.LC,
                                .LC_VERSION = Me.ObjectFromSourceDB.LC_VERSION,
                                .SS = Me.ObjectFromSourceDB.SS,
                                .TRANSFERRED = Me.ObjectFromSourceDB.TRANSFERRED}
    End Function

    ''' <summary>
    ''' Puts the given id into PR, used when the target row gets an id of its own.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvPr, ByVal aID As Decimal)
        aTargetEntity.PR = aID
    End Sub

    ''' <summary>
    ''' Keeps the source PR as the target key, used when the id is carried over from the source row.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvPr, ByVal aSourceEntity As RndvPr)
        aTargetEntity.PR = aSourceEntity.PR
    End Sub

    ''' <summary>
    ''' The history row follows the target row's PR and VERSION and records the
    ''' parameter-definition-transferred event text in WHAT.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvPr, ByVal aTargetHistoryEntity As RndvPrHs)
        aTargetHistoryEntity.PR = aTargetEntity.PR
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.ParameterDefinitionTransferred.GetDescription()
    End Sub

    ''' <summary>
    ''' Attributes are gathered first because GetAssociatedMethods reuses attribute transfer objects
    ''' already in AssociatedAttributes. All three lists are appended only after every gather step,
    ''' so the attributes added while gathering methods are returned as well.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        GetAssociatedAttributes()
        GetAssociatedMethods()
        GetAssociatedChartTypes()

        Me.AssociatedTransferObjects.AddRange(Me.AssociatedAttributes)
        Me.AssociatedTransferObjects.AddRange(Me.AssociatedMethods)
        Me.AssociatedTransferObjects.AddRange(Me.AssociatedChartTypes)
        Me.GetAssociationsInvoked = True
        Return Me.AssociatedTransferObjects
    End Function

    ''' <summary>
    ''' Writes link rows in the order attributes, methods, method attributes, chart types. Each step
    ''' reads NewTargetObjectToTransfer of the associated transfer objects for the target ids and
    ''' versions.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        If Not Me.GetAssociationsInvoked Then
            Logger.Instance.Error($"Association transfer can not execute without getting associations.")
            Throw New SynchronizationException($"Association transfer can not execute without getting associations.")
        End If

        ' Transferring Attribute Definitions associations.
        For Each lAAttr As AuTransferObject In Me.AssociatedAttributes
            TransferPrAuAssociation(lAAttr)
        Next

        ' Transferring Method Definitions associations.
        For Each lMt As MtTransferObject In Me.AssociatedMethods
            TransferPrMtAssociation(lMt)
        Next

        ' Transferring Method Definition methods with their associated attributes.
        For Each lTupleMtAu As Tuple(Of MtTransferObject, AuTransferObject, RndvPrMtAu) In Me.AssociatedMethodAttributes
            ' Each tuple produces one RndvPrMtAu row, so a source method attribute row is copied
            ' once even when its attribute transfer object is shared.
            TransferPrMtAuAssociation(lTupleMtAu)
        Next

        ' Transferring Chart Types associations.
        For Each lChtT As CyTransferObject In Me.AssociatedChartTypes
            TransferPrCyAssociation(lChtT)
        Next
    End Sub

    ''' <summary>
    ''' Parameter definitions have no related data beyond their associations.
    ''' </summary>
    Protected Overrides Sub TransferRelatedData()
        ' No action required.
    End Sub

    ''' <summary>
    ''' Collects access rights of the exact source PR and VERSION. With no matching rows
    ''' EventDetails becomes an empty array rather than keeping an earlier value.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvPr)
        Dim lEventDetailsTemp As New List(Of CustomKeyValuePair(Of String, Object))
        Dim lSourceEnumerable = Me.SourceUnitOfWork.ParameterDefinitionAccessRights.Read().
                    Where(Function(x) x.PR = aSourceEntity.PR AndAlso x.VERSION = aSourceEntity.VERSION)
        If lSourceEnumerable IsNot Nothing AndAlso lSourceEnumerable.Count > 0 Then
            lEventDetailsTemp = GetAccessRightsFromList(lSourceEnumerable)
        End If

        EventDetails = lEventDetailsTemp.ToArray()
    End Sub

    ''' <summary>
    ''' Takes the target entity from another transfer object, which must be a PrTransferObject or
    ''' the cast throws.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
        NewTargetObjectToTransfer = CType(aTransferObject, PrTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' Fails the transfer when the operational lifecycle named by SC_LC and SC_LC_VERSION has no
    ''' counterpart on the target. The lifecycle name for the message is looked up in the source
    ''' unit of work.
    ''' </summary>
    Protected Overrides Sub OperationalLifecycleExists()
        If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
            Dim lTargetLifeCycle As RndvLc = SourceUnitOfWork.LifeCycleRepository.Read().
                  Where(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso
                                     x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
            Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lTargetLifeCycle.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lTargetLifeCycle.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the lifecycle reference in place to the target lifecycle's LC and VERSION. When
    ''' none is resolved both become 0.
    ''' </summary>
    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvPr)
        Dim lTargetLifeCycle As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
        aObjectFromSourceDB.SC_LC = If(lTargetLifeCycle Is Nothing, 0, lTargetLifeCycle.LC)
        aObjectFromSourceDB.SC_LC_VERSION = If(lTargetLifeCycle Is Nothing, 0, lTargetLifeCycle.VERSION)
    End Sub

#End Region ' Overrides

#Region " Private Methods "

    ''' <summary>
    ''' One attribute transfer object is created per distinct attribute, not per link row.
    ''' </summary>
    Private Sub GetAssociatedAttributes()
        Dim lSetOfAuDef As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()
        For Each lAuDef As RndvAu In lSetOfAuDef
            Me.AssociatedAttributes.Add(New TransferObjects.AuTransferObject(lAuDef, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' The comparer decides which resolved attributes count as equal. Two RndvPrAu rows with
    ''' different AUSEQ that resolve to the same attribute thus give a single entry.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
        Dim lSetOfAuDef As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
        For Each lAssociatedRndvPrAu As RndvPrAu In Me.ObjectFromSourceDB.RndvPrAu
            ' AU_VERSION is passed as stored, including -1, and SyncCommon resolves it to a
            ' concrete attribute row.
            Dim lAuDef As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedRndvPrAu.AU, lAssociatedRndvPrAu.AU_VERSION)
            lSetOfAuDef.Add(lAuDef)
        Next
        Return lSetOfAuDef
    End Function

    Private Sub GetAssociatedMethods()
        ' Contains here relies on RndvMt's own equality, since no comparer is supplied.
        Dim lSetOfMtDef As New List(Of RndvMt)
        For Each lAssociatedPrMt As RndvPrMt In ObjectFromSourceDB.RndvPrMt
            ' Adding Method definition.
            Dim lMtDef As RndvMt = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, lAssociatedPrMt.MT, lAssociatedPrMt.MT_VERSION)
            ' Only the first RndvPrMt row for a given method creates a transfer object and
            ' collects per-method attributes. Later rows with an equal RndvMt are skipped here;
            ' TransferPrMtAssociation copies every row that resolves to this method version.
            If Not lSetOfMtDef.Contains(lMtDef) Then
                Dim lMtTransferObject As New TransferObjects.MtTransferObject(lMtDef, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer)
                AssociatedMethods.Add(lMtTransferObject)
                ' Adding Method Definition methods with attributes.
                GetAssociatedMethodAttributes(lAssociatedPrMt, lMtTransferObject)
                lSetOfMtDef.Add(lMtDef)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the source RndvPrMtAu rows for this parameter version and method, with MT_VERSION
    ''' matched exactly, so the link's MT_VERSION must have a value. Every row yields a tuple, while
    ''' attribute transfer objects are shared with AssociatedAttributes whenever one with equal
    ''' short description and version already exists.
    ''' </summary>
    Private Sub GetAssociatedMethodAttributes(ByVal aRndvPrMt As RndvPrMt, ByVal aMtTransferObject As TransferObjects.MtTransferObject)
        Dim lRndvPrMtAuSource As RndvPrMtAu() = Me.SourceUnitOfWork.ParameterDefinitionMethodAttributes.Read().
            Where(Function(x) x.PR = aRndvPrMt.PR AndAlso x.VERSION = aRndvPrMt.VERSION AndAlso
                               x.MT = aRndvPrMt.MT AndAlso x.MT_VERSION = aRndvPrMt.MT_VERSION.Value).ToArray()
        Dim lSetOfAuDef As New List(Of RndvAu)
        For Each lRndvPrMtAu As RndvPrMtAu In lRndvPrMtAuSource
            Dim lAuDef As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvPrMtAu.AU, lRndvPrMtAu.AU_VERSION)
            Dim lAuTransferObject As AuTransferObject = New TransferObjects.AuTransferObject(lAuDef, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer)
            ' Example: if attribute X version 2 is linked directly and also under a method, the
            ' direct link added it during GetAssociatedAttributes. This check finds it, and no
            ' second transfer object is made.
            If Not Me.AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                Me.AssociatedAttributes.Add(lAuTransferObject)
            Else
                ' The freshly built transfer object is discarded in favour of the existing one, so
                ' the tuple points at the object whose NewTargetObjectToTransfer is filled for the
                ' directly linked attribute.
                lAuTransferObject = CType(Me.AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First(), AuTransferObject)
            End If
            Me.AssociatedMethodAttributes.Add(New Tuple(Of TransferObjects.MtTransferObject, AuTransferObject, RndvPrMtAu)(aMtTransferObject, lAuTransferObject, lRndvPrMtAu))

            lSetOfAuDef.Add(lAuDef)
        Next
    End Sub

    Private Sub TransferPrAuAssociation(ByVal aAssociatedAuTransferObject As AuTransferObject)
        ' Rows are selected by attribute id and by the attribute version their AU_VERSION
        ' resolves to, so each row is recreated under its own target attribute only.
        Dim aListPrAuOfPrTransferObject As List(Of RndvPrAu) = Me.ObjectFromSourceDB.RndvPrAu.Where(Function(x) x.PR = ObjectFromSourceDB.PR AndAlso
                                                                                  x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                  x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                                                                                  SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAssociatedAuTransferObject.ObjectFromSourceDB.VERSION).ToList()
        If aListPrAuOfPrTransferObject IsNot Nothing AndAlso aListPrAuOfPrTransferObject.Count > 0 Then
            For Each lPrAuOfPrTransferObject As RndvPrAu In aListPrAuOfPrTransferObject
                ' Example: a source AU_VERSION of -1 stays -1, while AU_VERSION 3 whose attribute
                ' arrived on the target as version 5 is written as 5.
                Dim lAuVersion As Decimal = Convert.ToDecimal(IIf(lPrAuOfPrTransferObject.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                ' Keys come from the target parameter and target attribute; AUSEQ and VALUE are
                ' copied from the source row.
                Dim lNewRndvPrAu As RndvPrAu = New RndvPrAu With {.PR = NewTargetObjectToTransfer.PR,
                                                                  .VERSION = NewTargetObjectToTransfer.VERSION,
                                                                  .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                                                                  .AU_VERSION = lAuVersion,
                                                                  .AUSEQ = lPrAuOfPrTransferObject.AUSEQ,
                                                                  .VALUE = lPrAuOfPrTransferObject.VALUE}
                ' The link row is created before its language entities are copied, and those are
                ' keyed on the new row.
                TargetUnitOfWork.ParameterDefinitionAttributes.Create(lNewRndvPrAu)
                ' Transferring Language Entities for the association
                TransferLanguageEntities(lPrAuOfPrTransferObject, lNewRndvPrAu)
            Next
        End If
    End Sub

    Private Sub TransferPrMtAssociation(ByVal aAssociatedMtTranferObject As MtTransferObject)
        ' Rows are selected by method id and by the method version their MT_VERSION resolves to.
        ' Each row keeps its SEQ and other settings through the shallow copy; only the key
        ' columns and FREQ_VAL are replaced.
        Dim aListPrMtOfPrTransferObject As List(Of RndvPrMt) = Me.ObjectFromSourceDB.RndvPrMt.Where(Function(x) x.PR = ObjectFromSourceDB.PR AndAlso
                                                                                  x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                  x.MT = aAssociatedMtTranferObject.ObjectFromSourceDB.MT AndAlso
                                                                                  SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, x.MT, x.MT_VERSION).VERSION = aAssociatedMtTranferObject.ObjectFromSourceDB.VERSION).ToList()
        If aListPrMtOfPrTransferObject IsNot Nothing AndAlso aListPrMtOfPrTransferObject.Count > 0 Then
            For Each lPrMtOfPrTransferObject As RndvPrMt In aListPrMtOfPrTransferObject

                ' Same -1 rule as for attributes, using the target version of the method transfer
                ' object.
                Dim lMtVersion As Decimal = Convert.ToDecimal(IIf(lPrMtOfPrTransferObject.MT_VERSION.Value = -1, -1, aAssociatedMtTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)

                Dim lNewRndvPrMt As RndvPrMt = GetShallowCopyRndvPrMt(lPrMtOfPrTransferObject)
                lNewRndvPrMt.PR = NewTargetObjectToTransfer.PR
                lNewRndvPrMt.VERSION = NewTargetObjectToTransfer.VERSION
                lNewRndvPrMt.MT = aAssociatedMtTranferObject.NewTargetObjectToTransfer.MT
                lNewRndvPrMt.MT_VERSION = lMtVersion
                ' Calculate FREQ_VAL.
                SetAssignmentFrequency(lNewRndvPrMt, aAssociatedMtTranferObject.ObjectFromTargetDB)
                TargetUnitOfWork.ParameterDefinitionMethods.Create(lNewRndvPrMt)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Starts from FREQ_VAL 0 and keeps the existing target value only when a matching target link
    ''' exists and its frequency settings are unchanged. A target link matches on the target PR and
    ''' VERSION, the target method id, a method version equal to the target method's or -1, and the
    ''' same SEQ.
    ''' </summary>
    Private Sub SetAssignmentFrequency(ByRef aNewTargetPrMt As RndvPrMt, ByVal aMtObjectFromTargetDB As RndvMt)
        aNewTargetPrMt.FREQ_VAL = 0D
        ' With no existing target parameter or no target method there is no earlier value to keep,
        ' so FREQ_VAL stays 0.
        If ObjectFromTargetDB Is Nothing OrElse aMtObjectFromTargetDB Is Nothing Then Return

        Dim lSeq As Decimal = aNewTargetPrMt.SEQ
        Dim lRndvPrMtC As IEnumerable(Of RndvPrMt) = ObjectFromTargetDB.RndvPrMt.Where(Function(x) x.PR = ObjectFromTargetDB.PR AndAlso
                                                                                                    x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                                                                                    x.MT = aMtObjectFromTargetDB.MT AndAlso
                                                                                                    (x.MT_VERSION.Value = aMtObjectFromTargetDB.VERSION OrElse
                                                                                                     x.MT_VERSION.Value = -1) AndAlso x.SEQ = lSeq)
        If lRndvPrMtC IsNot Nothing AndAlso lRndvPrMtC.Count > 0 Then
            ' If several target links match, only the first one is used.
            Dim lRndvPrMt As RndvPrMt = lRndvPrMtC.First()
            ' Update the FREQ_VAL property only in the case it has not been changed.
            If aNewTargetPrMt.FREQ_TP = lRndvPrMt.FREQ_TP AndAlso
               aNewTargetPrMt.FREQ_UNIT = lRndvPrMt.FREQ_UNIT AndAlso
               aNewTargetPrMt.INVERT_FREQ = lRndvPrMt.INVERT_FREQ Then
                aNewTargetPrMt.FREQ_VAL = lRndvPrMt.FREQ_VAL
            End If
        End If
    End Sub

    ''' <summary>
    ''' Item1 gives the target method, Item2 the target attribute and Item3 the source row. The
    ''' method and attribute versions each keep -1 or take the matching target version
    ''' independently.
    ''' </summary>
    Private Sub TransferPrMtAuAssociation(ByVal aTuple As Tuple(Of TransferObjects.MtTransferObject, TransferObjects.AuTransferObject, RndvPrMtAu))
        ' Transfer PrMtAu association.
        Dim lNewRndvPrMtAu As New RndvPrMtAu With {.PR = NewTargetObjectToTransfer.PR, .VERSION = NewTargetObjectToTransfer.VERSION,
                                                   .MT = aTuple.Item1.NewTargetObjectToTransfer.MT,
                                                   .MT_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.MT_VERSION = -1, -1, aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                                                   .SEQ = aTuple.Item3.SEQ, .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                                                   .AU_VERSION = Convert.ToDecimal(IIf(aTuple.Item3.AU_VERSION = -1, -1, aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                                                   .AUSEQ = aTuple.Item3.AUSEQ, .VALUE = aTuple.Item3.VALUE}
        TargetUnitOfWork.ParameterDefinitionMethodAttributes.Create(lNewRndvPrMtAu)
        ' Transfer language entities.
        TransferLanguageEntities(aTuple.Item3, lNewRndvPrMtAu)
    End Sub

    ''' <summary>
    ''' Like the attributes, one chart type transfer object is created per distinct chart type from
    ''' the comparer-based set.
    ''' </summary>
    Private Sub GetAssociatedChartTypes()
        Dim lSetOfCyDef As HashSet(Of RndvCy) = GetSetOfAssociatedRndvCy()
        For Each lCyDef As RndvCy In lSetOfCyDef
            Me.AssociatedChartTypes.Add(New TransferObjects.CyTransferObject(lCyDef, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' CY_VERSION is passed as stored, and ChartTypeComparer decides which resolved chart types are
    ''' merged.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvCy() As HashSet(Of RndvCy)
        Dim lSetOfCyDef As New HashSet(Of RndvCy)(New ChartTypeComparer())
        For Each lAssociatedRndvPrCy As RndvPrCy In Me.ObjectFromSourceDB.RndvPrCy
            Dim lCyDef As RndvCy = SyncCommon.GetChartTypeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedRndvPrCy.CY, lAssociatedRndvPrCy.CY_VERSION)
            lSetOfCyDef.Add(lCyDef)
        Next
        Return lSetOfCyDef
    End Function

    ''' <summary>
    ''' Unlike the attribute and method links, rows are selected by parameter and chart type id
    ''' only, without checking which chart type version CY_VERSION resolves to.
    ''' </summary>
    Private Sub TransferPrCyAssociation(ByVal aAssociatedChartType As TransferObjects.CyTransferObject)
        Dim lListPrCyOfPrTransferObject As List(Of RndvPrCy) = Me.ObjectFromSourceDB.RndvPrCy.Where(Function(x) x.PR = ObjectFromSourceDB.PR AndAlso
                                                                                                                x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                                                x.CY = aAssociatedChartType.ObjectFromSourceDB.CY).ToList()
        If lListPrCyOfPrTransferObject IsNot Nothing AndAlso lListPrCyOfPrTransferObject.Count > 0 Then
            For Each lPrCyOfPrTransferObject As RndvPrCy In lListPrCyOfPrTransferObject
                ' If evaluates only the chosen branch, and -1D keeps both branches Decimal.
                Dim lCyVersion As Decimal = Convert.ToDecimal(If(lPrCyOfPrTransferObject.CY_VERSION = -1, -1D, aAssociatedChartType.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                ' The copy keeps CONTEXT and the five context keys; the four key columns are then
                ' overwritten with target values.
                Dim lNewRndvPrCy As RndvPrCy = GetShallowCopyRndvPrCy(lPrCyOfPrTransferObject)
                lNewRndvPrCy.PR = NewTargetObjectToTransfer.PR
                lNewRndvPrCy.VERSION = NewTargetObjectToTransfer.VERSION
                lNewRndvPrCy.CY = aAssociatedChartType.NewTargetObjectToTransfer.CY
                lNewRndvPrCy.CY_VERSION = lCyVersion
                TargetUnitOfWork.ParameterDefinitionChartTypes.Create(lNewRndvPrCy)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the key and context columns so that the caller can replace only the key columns.
    ''' </summary>
    Private Function GetShallowCopyRndvPrCy(ByVal aPrCySource As RndvPrCy) As RndvPrCy
        Return New RndvPrCy With {.PR = aPrCySource.PR,
                                  .VERSION = aPrCySource.VERSION,
                                  .CY = aPrCySource.CY,
                                  .CY_VERSION = aPrCySource.CY_VERSION,
                                  .CONTEXT = aPrCySource.CONTEXT,
                                  .CONTEXT_KEY1 = aPrCySource.CONTEXT_KEY1,
                                  .CONTEXT_KEY2 = aPrCySource.CONTEXT_KEY2,
                                  .CONTEXT_KEY3 = aPrCySource.CONTEXT_KEY3,
                                  .CONTEXT_KEY4 = aPrCySource.CONTEXT_KEY4,
                                  .CONTEXT_KEY5 = aPrCySource.CONTEXT_KEY5}
    End Function

    ''' <summary>
    ''' FREQ_VAL is copied here too, but TransferPrMtAssociation always overwrites it through
    ''' SetAssignmentFrequency; the other scheduling columns such as LAST_SCHED and LAST_CNT are
    ''' kept as in the source.
    ''' </summary>
    Private Function GetShallowCopyRndvPrMt(ByVal aRndvPrMt As RndvPrMt) As RndvPrMt
        Return New RndvPrMt With {.PR = aRndvPrMt.PR,
                               .VERSION = aRndvPrMt.VERSION,
                               .MT = aRndvPrMt.MT,
                               .MT_VERSION = aRndvPrMt.MT_VERSION,
                               .SEQ = aRndvPrMt.SEQ,
                               .NR_MEASUR = aRndvPrMt.NR_MEASUR,
                               .UNIT = aRndvPrMt.UNIT,
                               .FORMAT = aRndvPrMt.FORMAT,
                               .ALLOW_ADD = aRndvPrMt.ALLOW_ADD,
                               .IGNORE_OTHER = aRndvPrMt.IGNORE_OTHER,
                               .ACCURACY = aRndvPrMt.ACCURACY,
                               .FREQ_TP = aRndvPrMt.FREQ_TP,
                               .FREQ_VAL = aRndvPrMt.FREQ_VAL,
                               .FREQ_UNIT = aRndvPrMt.FREQ_UNIT,
                               .INVERT_FREQ = aRndvPrMt.INVERT_FREQ,
                               .ST_BASED_FREQ = aRndvPrMt.ST_BASED_FREQ,
                               .LAST_SCHED = aRndvPrMt.LAST_SCHED,
                               .LAST_CNT = aRndvPrMt.LAST_CNT,
                               .LAST_VAL = aRndvPrMt.LAST_VAL,
                               .INHERIT_AU = aRndvPrMt.INHERIT_AU,
                               .POSITION = aRndvPrMt.POSITION}
    End Function

#End Region ' Private Methods

End Class
