Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
    ''' <summary>
    ''' Transfers one parameter profile version (one context and context keys) together with its
    ''' attributes, its parameter definitions with their attributes, methods and specifications,
    ''' as RtTransferObject does for a request type.
    ''' </summary>
    Public Class PpTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvPp, RndvPpHs)

        ''' <summary>
        ''' Set to True only at the end of GetAssociatedTransferObjects; TransferAssociations throws
        ''' a SynchronizationException while it is False, so associations must be gathered before
        ''' they are transferred.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean
        ''' <summary>
        ''' Holds only AuTransferObject instances: one per distinct attribute of the profile's own
        ''' attribute rows, plus any that GetSharedAttribute adds for attributes that appear only on
        ''' parameter rows. TransferAssociations casts every entry to AuTransferObject.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedParameterDefinitions As New List(Of ITransferObject)
        ''' <summary>
        ''' Each tuple holds the parameter's transfer object, the attribute's transfer object and
        ''' the source parameter-attribute row. The third loop of TransferAssociations turns each
        ''' tuple into one target row, using the target keys of the first two items.
        ''' </summary>
        Protected Overridable Property AssociatedParameterDefinitionAttributes As New List(Of Tuple(Of PrTransferObject, AuTransferObject, RndvPpPrAu))
        ''' <summary>
        ''' One MtTransferObject per distinct method that a parameter row refers to.
        ''' TransferPpPrAssociation looks its entry up again by short description and version.
        ''' </summary>
        Protected Overridable Property AssociatedMethods As New List(Of ITransferObject)

        ''' <summary>
        ''' History rows of the profile are written through the target unit of work's profile
        ''' history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvPpHs)
            Get
                Return TargetUnitOfWork.ParameterProfileHistoryRepository
            End Get
        End Property

        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvPp)
            Get
                Return TargetUnitOfWork.ParameterProfileRepository
            End Get
        End Property

#Region "Constructors"

        ''' <summary>
        ''' Used when the profile itself is the object named for synchronization; the DTO already
        ''' carries its identity.
        ''' </summary>
        Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' A parameter profile reached through an association is identified by its SHORT_DESC,
        ''' VERSION, context and context keys.
        ''' </summary>
        Sub New(aEntity As RndvPp, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' The DTO is filled from the entity's own columns, so the look-ups below find the same
            ' context and context keys that the association pointed to.
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.ParameterProfile, .Version = aEntity.VERSION,
                                                 .Context = aEntity.CONTEXT, .ContextKey1 = aEntity.CONTEXT_KEY1, .ContextKey2 = aEntity.CONTEXT_KEY2,
                                                 .ContextKey3 = aEntity.CONTEXT_KEY3, .ContextKey4 = aEntity.CONTEXT_KEY4, .ContextKey5 = aEntity.CONTEXT_KEY5},
                       aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        End Sub

        ''' <summary>
        ''' Parameterless form, which leaves every dependency to be set by the base class.
        ''' </summary>
        Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Look-ups"

        ''' <summary>
        ''' One short description and version stands for a profile in each context: the source row is
        ''' the one of the DTO's context and keys.
        ''' </summary>
        Protected Overrides Function GetQueryableSourceObject(aUnitOfWork As IUnitOfWork) As IQueryable(Of RndvPp)
            ' The context is copied into a local so that the query captures a plain value rather
            ' than a property read on the DTO.
            Dim lContext As Decimal = SourceSyncObjectDTO.Context
            ' The result is narrowed by all five context keys and by the source context id. Two
            ' rows with equal keys but different contexts are therefore told apart on the source
            ' side only.
            Return WhereContextKeys(MyBase.GetQueryableSourceObject(aUnitOfWork)).Where(Function(x) x.CONTEXT = lContext)
        End Function

        ''' <summary>
        ''' Context ids differ between databases, so the target row is matched on the context keys.
        ''' </summary>
        Protected Overrides Function GetQueryableTargetObject(aUnitOfWork As IUnitOfWork) As IQueryable(Of RndvPp)
            Return WhereContextKeys(MyBase.GetQueryableTargetObject(aUnitOfWork))
        End Function

        ''' <summary>
        ''' The local target query uses the same key filter as GetQueryableTargetObject and does not
        ''' filter on the context id.
        ''' </summary>
        Protected Overrides Function GetLocalQueryableTargetObject(aUnitOfWork As IUnitOfWork) As IQueryable(Of RndvPp)
            Return WhereContextKeys(MyBase.GetLocalQueryableTargetObject(aUnitOfWork))
        End Function

        ''' <summary>
        ''' Every one of the five context keys must be equal. A profile that differs in any key is
        ''' treated as a different object.
        ''' </summary>
        Private Function WhereContextKeys(aRows As IQueryable(Of RndvPp)) As IQueryable(Of RndvPp)
            Dim lDTO As SyncObjectDTO = SourceSyncObjectDTO
            ' Locals are captured by the lambda below, so the query compares against fixed values.
            Dim lKey1 = lDTO.ContextKey1, lKey2 = lDTO.ContextKey2, lKey3 = lDTO.ContextKey3, lKey4 = lDTO.ContextKey4, lKey5 = lDTO.ContextKey5
            Return aRows.Where(Function(x) x.CONTEXT_KEY1 = lKey1 AndAlso x.CONTEXT_KEY2 = lKey2 AndAlso x.CONTEXT_KEY3 = lKey3 AndAlso
                                           x.CONTEXT_KEY4 = lKey4 AndAlso x.CONTEXT_KEY5 = lKey5)
        End Function

#End Region

#Region "Get associated objects and set associations"

        ''' <summary>
        ''' Walks the profile's attribute rows and parameter rows once. It builds transfer objects
        ''' for distinct attributes, parameter definitions and methods, records the
        ''' parameter-attribute tuples, and then publishes the combined list.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            ' The comparer collapses attribute rows that resolve to the same attribute. For
            ' example, two RndvPpAu rows for one attribute with different AUSEQ yield a single
            ' AuTransferObject.
            Dim lAttributes As New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
            For Each lRndvPpAu As RndvPpAu In ObjectFromSourceDB.RndvPpAu
                ' The association stores an id and a version, which SyncCommon resolves to the
                ' concrete attribute row of the source database.
                lAttributes.Add(SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvPpAu.AU, lRndvPpAu.AU_VERSION))
            Next
            For Each lRndvAu As RndvAu In lAttributes
                AssociatedAttributes.Add(New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next

            ' Plain lists checked with a comparer; they only serve to skip parameters and methods
            ' already seen.
            Dim lParameterDefinitions As New List(Of RndvPr)
            Dim lMethods As New List(Of RndvMt)
            For Each lRndvPpPr As RndvPpPr In ObjectFromSourceDB.RndvPpPr
                Dim lRndvPr As RndvPr = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, lRndvPpPr.PR, lRndvPpPr.PR_VERSION)
                ' Only the first row of a given parameter creates its transfer object and collects
                ' its attribute rows. The attribute query does not filter on SEQ, so running it
                ' again for a second row of the same parameter would add every tuple twice.
                If Not lParameterDefinitions.Contains(lRndvPr, New ParameterDefinitionComparer) Then
                    Dim lPrTransferObject As New PrTransferObject(lRndvPr, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                    AssociatedParameterDefinitions.Add(lPrTransferObject)
                    lParameterDefinitions.Add(lRndvPr)

                    ' The loop variable is copied into a local so the query below captures this
                    ' row's keys.
                    Dim lPpPr As RndvPpPr = lRndvPpPr
                    For Each lRndvPpPrAu As RndvPpPrAu In SourceUnitOfWork.ParameterProfileParameterAttributes.Read().Where(Function(x) x.PP = lPpPr.PP AndAlso x.VERSION = lPpPr.VERSION AndAlso
                                                                                                                                 x.CONTEXT = lPpPr.CONTEXT AndAlso x.PR = lPpPr.PR).ToList()
                        ' Routing through GetSharedAttribute makes the tuple use the same
                        ' AuTransferObject that sits in AssociatedAttributes. Its target entity is
                        ' then the one actually transferred.
                        AssociatedParameterDefinitionAttributes.Add(Tuple.Create(lPrTransferObject, GetSharedAttribute(lRndvPpPrAu.AU, lRndvPpPrAu.AU_VERSION), lRndvPpPrAu))
                    Next
                End If
                ' Methods are optional on a parameter row; rows without MT add nothing here.
                If lRndvPpPr.MT.HasValue Then
                    Dim lRndvMt As RndvMt = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, lRndvPpPr.MT.Value, lRndvPpPr.MT_VERSION)
                    If Not lMethods.Contains(lRndvMt, New MethodDefinitionComparer) Then
                        AssociatedMethods.Add(New MtTransferObject(lRndvMt, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        lMethods.Add(lRndvMt)
                    End If
                End If
            Next

            ' Attributes are appended after the loop, so this also includes those that
            ' GetSharedAttribute added while the parameter rows were read.
            AssociatedTransferObjects.AddRange(AssociatedAttributes)
            AssociatedTransferObjects.AddRange(AssociatedParameterDefinitions)
            AssociatedTransferObjects.AddRange(AssociatedMethods)
            ' Marks the gathering as done, which unlocks TransferAssociations.
            GetAssociationsInvoked = True
            Return AssociatedTransferObjects
        End Function

        ''' <summary>
        ''' The attribute's transfer object already gathered under the same SHORT_DESC and VERSION,
        ''' else a new one added to AssociatedAttributes.
        ''' </summary>
        Private Function GetSharedAttribute(aAu As Decimal, aAuVersion As Decimal) As AuTransferObject
            ' The attribute row is resolved the same way as in GetAssociatedTransferObjects, so
            ' its short description and version match the DTO of an existing entry.
            Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, aAu, aAuVersion)
            Dim lShared = AssociatedAttributes.FirstOrDefault(Function(x) x.SourceSyncObjectDTO.ShortDescription = lRndvAu.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lRndvAu.VERSION)
            If lShared Is Nothing Then
                lShared = New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
                AssociatedAttributes.Add(lShared)
            End If
            ' The cast holds because every entry of AssociatedAttributes is created as an
            ' AuTransferObject.
            Return DirectCast(lShared, AuTransferObject)
        End Function

        ''' <summary>
        ''' Association rows carry the target profile's id, version and context; an associated
        ''' version of -1 (the active version) stays -1, any other becomes the version of the
        ''' associated object as written to the target.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()
            ' This guard enforces that TransferAssociations runs only after
            ' GetAssociatedTransferObjects.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            For Each lAuTransferObject As AuTransferObject In AssociatedAttributes
                ' A row matches when its AU id equals the attribute's id and its stored version
                ' resolves to that attribute's version. An attribute that exists only through
                ' parameter rows matches no row here, so no profile-level row is written for it.
                For Each lPpAu As RndvPpAu In ObjectFromSourceDB.RndvPpAu.Where(Function(x) x.AU = lAuTransferObject.ObjectFromSourceDB.AU AndAlso
                        SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = lAuTransferObject.ObjectFromSourceDB.VERSION).ToList()
                    ' Example: a source row with AU_VERSION -1 keeps -1. A source row with
                    ' AU_VERSION 2, whose attribute was written to the target as version 5, gets
                    ' 5.
                    Dim lNewPpAu As RndvPpAu = WithTargetKeys(New RndvPpAu() With {
                        .PP = NewTargetObjectToTransfer.PP, .VERSION = NewTargetObjectToTransfer.VERSION,
                        .AU = lAuTransferObject.NewTargetObjectToTransfer.AU,
                        .AU_VERSION = If(lPpAu.AU_VERSION = -1, -1, lAuTransferObject.NewTargetObjectToTransfer.VERSION),
                        .AUSEQ = lPpAu.AUSEQ,
                        .VALUE = lPpAu.VALUE})
                    ' The row is created before its language entities, which are copied from the
                    ' source row onto the new one.
                    TargetUnitOfWork.ParameterProfileAttributes.Create(lNewPpAu)
                    TransferLanguageEntities(lPpAu, lNewPpAu)
                Next
            Next

            ' A parameter can appear in several rows, for example with different SEQ values. Each
            ' of those rows is copied, since the filter is on the PR id alone.
            For Each lPrTransferObject As PrTransferObject In AssociatedParameterDefinitions
                For Each lPpPr As RndvPpPr In ObjectFromSourceDB.RndvPpPr.Where(Function(x) x.PR = lPrTransferObject.ObjectFromSourceDB.PR).ToList()
                    TransferPpPrAssociation(lPpPr, lPrTransferObject)
                Next
            Next

            ' One target row per collected tuple, with profile, parameter and attribute ids taken
            ' from their target entities.
            For Each lTuple In AssociatedParameterDefinitionAttributes
                Dim lNewPpPrAu As RndvPpPrAu = WithTargetKeys(New RndvPpPrAu() With {
                    .PP = NewTargetObjectToTransfer.PP, .VERSION = NewTargetObjectToTransfer.VERSION,
                    .PR = lTuple.Item1.NewTargetObjectToTransfer.PR,
                    .PR_VERSION = If(lTuple.Item3.PR_VERSION = -1, -1, lTuple.Item1.NewTargetObjectToTransfer.VERSION),
                    .SEQ = lTuple.Item3.SEQ,
                    .AU = lTuple.Item2.NewTargetObjectToTransfer.AU,
                    .AU_VERSION = If(lTuple.Item3.AU_VERSION = -1, -1, lTuple.Item2.NewTargetObjectToTransfer.VERSION),
                    .AUSEQ = lTuple.Item3.AUSEQ,
                    .VALUE = lTuple.Item3.VALUE})
                ' As with profile attributes, the row is created first and then receives its
                ' language entities.
                TargetUnitOfWork.ParameterProfileParameterAttributes.Create(lNewPpPrAu)
                TransferLanguageEntities(lTuple.Item3, lNewPpPrAu)
            Next
        End Sub

        ''' <summary>
        ''' Copies one parameter row with its method and the specification rows (A, B and C) of the
        ''' same parameter and sequence. The scheduling counters start anew on the target.
        ''' </summary>
        Private Sub TransferPpPrAssociation(aPpPr As RndvPpPr, aPrTransferObject As PrTransferObject)
            ' The parameter's target entity supplies the id and version written into the new row.
            Dim lTargetPr As RndvPr = aPrTransferObject.NewTargetObjectToTransfer
            Dim lNewPpPr As RndvPpPr = WithTargetKeys(New RndvPpPr() With {
                .PP = NewTargetObjectToTransfer.PP, .VERSION = NewTargetObjectToTransfer.VERSION,
                .PR = lTargetPr.PR,
                .PR_VERSION = AssociatedVersion(aPpPr.PR_VERSION, lTargetPr.VERSION),
                .SEQ = aPpPr.SEQ, .NR_MEASUR = aPpPr.NR_MEASUR, .UNIT = aPpPr.UNIT, .FORMAT = aPpPr.FORMAT, .DELAY = aPpPr.DELAY,
                .DELAY_UNIT = aPpPr.DELAY_UNIT, .IS_PP = aPpPr.IS_PP, .FREQ_TP = aPpPr.FREQ_TP, .FREQ_VAL = aPpPr.FREQ_VAL,
                .FREQ_UNIT = aPpPr.FREQ_UNIT, .INVERT_FREQ = aPpPr.INVERT_FREQ, .ST_BASED_FREQ = aPpPr.ST_BASED_FREQ, .LAST_CNT = 0,
                .INHERIT_AU = aPpPr.INHERIT_AU, .MT_NR_MEASUR = aPpPr.MT_NR_MEASUR, .ALLOW_ADD = aPpPr.ALLOW_ADD, .POSITION = aPpPr.POSITION})
            ' The method is resolved with the same call used while gathering, so the First look-up
            ' below finds the entry added then.
            If aPpPr.MT.HasValue Then
                Dim lRndvMt As RndvMt = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, aPpPr.MT.Value, aPpPr.MT_VERSION)
                ' First expects a matching entry, which GetAssociatedTransferObjects adds for
                ' every row that has MT set.
                Dim lMtTransferObject = DirectCast(AssociatedMethods.First(Function(x) x.SourceSyncObjectDTO.ShortDescription = lRndvMt.SHORT_DESC AndAlso x.SourceSyncObjectDTO.Version = lRndvMt.VERSION), MtTransferObject)
                lNewPpPr.MT = lMtTransferObject.NewTargetObjectToTransfer.MT
                lNewPpPr.MT_VERSION = AssociatedVersion(aPpPr.MT_VERSION, lMtTransferObject.NewTargetObjectToTransfer.VERSION)
            End If
            ' The parameter row is created before its specification rows, whose key columns are
            ' taken from it.
            TargetUnitOfWork.ParameterProfileParameters.Create(lNewPpPr)

            ' Spa rows come from the source profile's own collection; Spb and Spc rows are read by
            ' profile, version and context. All three sets are then narrowed to this row's PR and
            ' SEQ inside TransferSpecifications.
            TransferSpecifications(ObjectFromSourceDB.RndvPpSpa, TargetUnitOfWork.ParameterProfileSpa, aPpPr, lNewPpPr)
            TransferSpecifications(SourceUnitOfWork.ParameterProfileSpb.Read().Where(Function(x) x.PP = aPpPr.PP AndAlso x.VERSION = aPpPr.VERSION AndAlso x.CONTEXT = aPpPr.CONTEXT).ToList(),
                                   TargetUnitOfWork.ParameterProfileSpb, aPpPr, lNewPpPr)
            TransferSpecifications(SourceUnitOfWork.ParameterProfileSpc.Read().Where(Function(x) x.PP = aPpPr.PP AndAlso x.VERSION = aPpPr.VERSION AndAlso x.CONTEXT = aPpPr.CONTEXT).ToList(),
                                   TargetUnitOfWork.ParameterProfileSpc, aPpPr, lNewPpPr)
        End Sub

        ''' <summary>
        ''' The specification rows of one parameter row share its keys: the copy takes every limit
        ''' column as it is and the keys of the new parameter row.
        ''' </summary>
        Private Shared Sub TransferSpecifications(Of TSpec As {Class, IEntity, New})(aSourceRows As IEnumerable(Of TSpec), aTargetRepository As IRepository(Of TSpec), aSourcePpPr As RndvPpPr, aNewPpPr As RndvPpPr)
            ' These columns are taken from the new parameter row rather than the source row, so
            ' each specification follows the target ids, context keys and parameter version.
            Dim lKeys As String() = {"PP", "VERSION", "CONTEXT", "CONTEXT_KEY1", "CONTEXT_KEY2", "CONTEXT_KEY3", "CONTEXT_KEY4", "CONTEXT_KEY5", "PR", "PR_VERSION"}
            ' Copies readable and writable value-type or string properties, which skips navigation
            ' properties. Columns starting with WHAT, and TR_SEQ and EV_SEQ, are left at the new
            ' row's defaults.
            Dim lColumns = GetType(TSpec).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso (p.PropertyType.IsValueType OrElse p.PropertyType Is GetType(String)) AndAlso
                                                                   Not p.Name.StartsWith("WHAT") AndAlso p.Name <> "TR_SEQ" AndAlso p.Name <> "EV_SEQ").ToList()
            For Each lSourceRow As TSpec In aSourceRows
                ' PR and SEQ are read by name through reflection. A row of another parameter or
                ' another sequence is skipped.
                If CDec(GetType(TSpec).GetProperty("PR").GetValue(lSourceRow)) <> aSourcePpPr.PR OrElse CDec(GetType(TSpec).GetProperty("SEQ").GetValue(lSourceRow)) <> aSourcePpPr.SEQ Then Continue For
                ' The New constraint on TSpec allows an empty row to be created and then filled
                ' column by column.
                Dim lNewRow As New TSpec()
                For Each lColumn In lColumns
                    ' Key columns are read from RndvPpPr under the same property name, so every
                    ' name in lKeys must exist on RndvPpPr.
                    Dim lFrom As Object = If(lKeys.Contains(lColumn.Name), GetType(RndvPpPr).GetProperty(lColumn.Name).GetValue(aNewPpPr), lColumn.GetValue(lSourceRow))
                    ' Nothing and values already of the column's type are set as they are.
                    ' Anything else is converted to the column's type, or to its underlying type
                    ' when the column is Nullable; for example, an Integer 3 becomes the Decimal 3
                    ' for a Decimal column.
                    lColumn.SetValue(lNewRow, If(lFrom Is Nothing OrElse lColumn.PropertyType.IsInstanceOfType(lFrom), lFrom, Convert.ChangeType(lFrom, If(Nullable.GetUnderlyingType(lColumn.PropertyType), lColumn.PropertyType))))
                Next
                aTargetRepository.Create(lNewRow)
            Next
        End Sub

        ''' <summary>
        ''' Gives an association row the target profile's context and context keys.
        ''' </summary>
        Private Function WithTargetKeys(Of TRow As IConfigurationalEntityWithContext)(aRow As TRow) As TRow
            ' Reads NewTargetObjectToTransfer, so it is only meaningful once the target profile
            ' entity has been set.
            aRow.CONTEXT = NewTargetObjectToTransfer.CONTEXT
            aRow.CONTEXT_KEY1 = NewTargetObjectToTransfer.CONTEXT_KEY1
            aRow.CONTEXT_KEY2 = NewTargetObjectToTransfer.CONTEXT_KEY2
            aRow.CONTEXT_KEY3 = NewTargetObjectToTransfer.CONTEXT_KEY3
            aRow.CONTEXT_KEY4 = NewTargetObjectToTransfer.CONTEXT_KEY4
            aRow.CONTEXT_KEY5 = NewTargetObjectToTransfer.CONTEXT_KEY5
            Return aRow
        End Function

#End Region

#Region "Access rights, life cycles and context"

        ''' <summary>
        ''' Access rights are read for this profile's id, version and context. Without rows,
        ''' EventDetails becomes an empty array.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvPp)
            Dim lSourcePpAc As IQueryable(Of RndvPpAc) = SourceUnitOfWork.ParameterProfileAccessRights.Read().Where(Function(x) x.PP = aSourceEntity.PP AndAlso x.VERSION = aSourceEntity.VERSION AndAlso x.CONTEXT = aSourceEntity.CONTEXT)
            EventDetails = If(lSourcePpAc.Any(), GetAccessRightsFromList(lSourcePpAc), New List(Of CustomKeyValuePair(Of String, Object))).ToArray()
        End Sub

        ''' <summary>
        ''' Takes the target entity from another PpTransferObject; CType fails for any other type of
        ''' object.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = CType(aTransferObject, PpTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' The life cycle of the parameter groups made from this profile (SC_LC) must exist on the target.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            ' The check runs only when SC_LC is set; a profile without it passes.
            If ObjectFromSourceDB.SC_LC.HasValue AndAlso
               Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
                ' The life cycle row is only used for its name in the message; if it is not found,
                ' the name is left empty.
                Dim lRequiredSourceLifeCycle As RndvLc = SourceUnitOfWork.LifeCycleRepository.Read().FirstOrDefault(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value)
                Dim lMessage As String = $"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {lRequiredSourceLifeCycle?.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database."
                Logger.Instance.Error(lMessage)
                Throw New SynchronizationException(lMessage)
            End If
        End Sub

        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvPp)
            ' Profiles without SC_LC keep it empty.
            If Not aObjectFromSourceDB.SC_LC.HasValue Then Return
            ' The source life cycle is resolved to its target row. The entity passed ByRef is
            ' changed in place, so the caller's copy carries target values afterwards.
            Dim lTargetScLc As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
            ' When no target life cycle is found, both SC_LC and SC_LC_VERSION are set to 0.
            aObjectFromSourceDB.SC_LC = If(lTargetScLc IsNot Nothing, lTargetScLc.LC, 0)
            aObjectFromSourceDB.SC_LC_VERSION = If(lTargetScLc IsNot Nothing, lTargetScLc.VERSION, 0)
        End Sub

        ''' <summary>
        ''' The context is resolved before the target look-up, so a context missing on the target
        ''' stops the transfer even when the profile is already there.
        ''' </summary>
        Public Overrides Function CheckIfMustBeTransfered() As Boolean
            ' When no source row was found, context resolution is skipped and the base class
            ' decides.
            If ObjectFromSourceDB IsNot Nothing Then ResolveTargetContext(ObjectFromSourceDB.CONTEXT)
            Return MyBase.CheckIfMustBeTransfered()
        End Function

#End Region

#Region "Entity copies"

        ''' <summary>
        ''' Only scalar columns are copied; association collections such as RndvPpAu, RndvPpPr and
        ''' RndvPpSpa are not, as they are written separately by TransferAssociations. PP still
        ''' holds the source id here until SetSpecificEntityProperties replaces it.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvPp
            Return New RndvPp With {
                .PP = ObjectFromSourceDB.PP, .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC, .VERSION = ObjectFromSourceDB.VERSION,
                .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION, .CONTEXT = ObjectFromSourceDB.CONTEXT,
                .CONTEXT_KEY1 = ObjectFromSourceDB.CONTEXT_KEY1, .CONTEXT_KEY2 = ObjectFromSourceDB.CONTEXT_KEY2, .CONTEXT_KEY3 = ObjectFromSourceDB.CONTEXT_KEY3,
                .CONTEXT_KEY4 = ObjectFromSourceDB.CONTEXT_KEY4, .CONTEXT_KEY5 = ObjectFromSourceDB.CONTEXT_KEY5,
                .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM, .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                .UNIT = ObjectFromSourceDB.UNIT, .FORMAT = ObjectFromSourceDB.FORMAT, .DELAY = ObjectFromSourceDB.DELAY, .DELAY_UNIT = ObjectFromSourceDB.DELAY_UNIT,
                .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE, .SC_LC = ObjectFromSourceDB.SC_LC, .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION,
                .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU, .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT, .PP_CLASS = ObjectFromSourceDB.PP_CLASS,
                .LC = ObjectFromSourceDB.LC, .LC_VERSION = ObjectFromSourceDB.LC_VERSION, .SS = ObjectFromSourceDB.SS,
                .CONFIRM_ASSIGN = ObjectFromSourceDB.CONFIRM_ASSIGN, .ALLOW_ANY_PR = ObjectFromSourceDB.ALLOW_ANY_PR,
                .NEVER_CREATE_METHODS = ObjectFromSourceDB.NEVER_CREATE_METHODS, .LOG_HS = ObjectFromSourceDB.LOG_HS,
                .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY, .ACTIVE = ObjectFromSourceDB.ACTIVE, .AR = ObjectFromSourceDB.AR,
                .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
            }
        End Function

        ''' <summary>
        ''' A newly created profile gets the new id. The context is replaced by the target id only
        ''' when the source context is above 0, so a context of 0 stays 0.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvPp, aID As Decimal)
            aTargetEntity.PP = aID
            If ObjectFromSourceDB.CONTEXT > 0 Then aTargetEntity.CONTEXT = TargetContextId
        End Sub

        ''' <summary>
        ''' Overload for a profile already present: the id is taken from the given entity, with the
        ''' same context rule as above.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvPp, aSourceEntity As RndvPp)
            aTargetEntity.PP = aSourceEntity.PP
            If ObjectFromSourceDB.CONTEXT > 0 Then aTargetEntity.CONTEXT = TargetContextId
        End Sub

        ''' <summary>
        ''' The history row repeats the target profile's id, version, context and keys. WHAT holds
        ''' the description of the ParameterProfileTransferred value.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvPp, aTargetHistoryEntity As RndvPpHs)
            aTargetHistoryEntity.PP = aTargetEntity.PP
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.CONTEXT = aTargetEntity.CONTEXT
            aTargetHistoryEntity.CONTEXT_KEY1 = aTargetEntity.CONTEXT_KEY1
            aTargetHistoryEntity.CONTEXT_KEY2 = aTargetEntity.CONTEXT_KEY2
            aTargetHistoryEntity.CONTEXT_KEY3 = aTargetEntity.CONTEXT_KEY3
            aTargetHistoryEntity.CONTEXT_KEY4 = aTargetEntity.CONTEXT_KEY4
            aTargetHistoryEntity.CONTEXT_KEY5 = aTargetEntity.CONTEXT_KEY5
            aTargetHistoryEntity.WHAT = What.ParameterProfileTransferred.GetDescription()
        End Sub

#End Region
    End Class
End Namespace
