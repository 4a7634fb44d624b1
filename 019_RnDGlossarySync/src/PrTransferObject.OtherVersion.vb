' Synchronizes one parameter definition (RndvPr) from a source unit of work to a target one,
' filling in the parameter-specific repositories, copy rules and history fields for the generic
' versioned transfer base. GetAssociatedTransferObjects collects transfer objects for the
' attributes, methods, method attributes and chart types that the source record links to, and
' keeps them in the Associated* lists. TransferAssociations later reads those lists to write link
' rows into the target, so it throws unless the collection step has already run on the same
' instance. Each link row is rebuilt with target ids and versions taken from the related transfer
' object's NewTargetObjectToTransfer, except that a stored version of -1 stays -1. Access rights,
' the life-cycle existence check and life-cycle remapping for the parameter definition are also
' supplied here.
Imports System.Globalization
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

''' <summary>
''' The type arguments pair the parameter definition entity with its history entity, so the base
''' class works with RndvPr rows and RndvPrHs history rows.
''' </summary>
Public Class PrTransferObject
       Inherits GenericTransferObjectWithversioning(Of RndvPr, RndvPrHs)

#Region "Class members"

 		''' <summary>
 		''' Passes every argument unchanged to the base constructor; the DTO identifies the source
 		''' parameter definition to synchronize.
 		''' </summary>
 		Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
		MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
	End Sub

       ''' <summary>
       ''' Lets a caller that already holds an RndvPr entity create a transfer object without
       ''' building a DTO first. The identity comes from SHORT_DESC and VERSION, and the type is
       ''' fixed to ObjectType.ParameterDefinition.
       ''' </summary>
       Sub New(ByVal aEntity As RndvPr, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
           MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.ParameterDefinition, .Version = aEntity.VERSION},
                      aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
       End Sub

       ''' <summary>
       ''' Creates an instance without passing a DTO, units of work or helper services to the base
       ''' constructor.
       ''' </summary>
       Sub New()

       End Sub

#End Region

#Region "GenericTransferObject overridden properties"

       ''' <summary>
       ''' Set by GetAssociatedTransferObjects and checked by TransferAssociations, so that link
       ''' rows are never written before the Associated* lists have been filled.
       ''' </summary>
       Protected Overrides Property GetAssociationsInvoked As Boolean

       ''' <summary>
       ''' History rows for synchronized parameter definitions go to the target unit of work's
       ''' parameter definition history repository.
       ''' </summary>
       Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvPrHs)
           Get
               Return TargetUnitOfWork.ParameterDefinitionHistoryRepository
           End Get
       End Property

       ''' <summary>
       ''' The target repository that holds RndvPr rows.
       ''' </summary>
       Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvPr)
           Get
               Return TargetUnitOfWork.ParameterDefinitionRepository
           End Get
       End Property

#End Region

#Region "GenericTransferObject overridden methods"

       ''' <summary>
       ''' Builds a detached RndvPr that holds the scalar columns of the source entity. The
       ''' navigation collections RndvPrAu, RndvPrMt and RndvPrCy are not assigned, so the copy
       ''' carries none of the source's link rows; those rows are written separately by
       ''' TransferAssociations.
       ''' </summary>
       Protected Overrides Function GetSourceObjectShallowCopy() As RndvPr
           Return New RndvPr() With {
               .PR = ObjectFromSourceDB.PR,
               .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
               .VERSION = ObjectFromSourceDB.VERSION,
               .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
               .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
               .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
               .UNIT = ObjectFromSourceDB.UNIT,
               .FORMAT = ObjectFromSourceDB.FORMAT,
               .TD_INFO = ObjectFromSourceDB.TD_INFO,
               .TD_INFO_UNIT = ObjectFromSourceDB.TD_INFO_UNIT,
               .CONFIRM_UID = ObjectFromSourceDB.CONFIRM_UID,
               .DEF_VAL_TP = ObjectFromSourceDB.DEF_VAL_TP,
               .DEF_AU_LEVEL = ObjectFromSourceDB.DEF_AU_LEVEL,
               .DEF_VAL = ObjectFromSourceDB.DEF_VAL,
               .ALLOW_ANY_MT = ObjectFromSourceDB.ALLOW_ANY_MT,
               .DELAY = ObjectFromSourceDB.DELAY,
               .DELAY_UNIT = ObjectFromSourceDB.DELAY_UNIT,
               .MIN_NR_RESULTS = ObjectFromSourceDB.MIN_NR_RESULTS,
               .CALC_METHOD = ObjectFromSourceDB.CALC_METHOD,
               .CALC_CF = ObjectFromSourceDB.CALC_CF,
               .ALARM_ORDER = ObjectFromSourceDB.ALARM_ORDER,
               .SETA_SPECS = ObjectFromSourceDB.SETA_SPECS,
               .SETA_LIMITS = ObjectFromSourceDB.SETA_LIMITS,
               .SETA_TARGET = ObjectFromSourceDB.SETA_TARGET,
               .SETB_SPECS = ObjectFromSourceDB.SETB_SPECS,
               .SETB_LIMITS = ObjectFromSourceDB.SETB_LIMITS,
               .SETB_TARGET = ObjectFromSourceDB.SETB_TARGET,
               .SETC_SPECS = ObjectFromSourceDB.SETC_SPECS,
               .SETC_LIMITS = ObjectFromSourceDB.SETC_LIMITS,
               .SETC_TARGET = ObjectFromSourceDB.SETC_TARGET,
               .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
               .LOG_EXCEPTIONS = ObjectFromSourceDB.LOG_EXCEPTIONS,
               .SC_LC = ObjectFromSourceDB.SC_LC,
               .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION,
               .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
               .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
               .PR_CLASS = ObjectFromSourceDB.PR_CLASS,
               .LOG_HS = ObjectFromSourceDB.LOG_HS,
               .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
               .ACTIVE = ObjectFromSourceDB.ACTIVE,
               .LC = ObjectFromSourceDB.LC,
               .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
               .SS = ObjectFromSourceDB.SS,
               .TRANSFERRED = ObjectFromSourceDB.TRANSFERRED
           }
       End Function

       ''' <summary>
       ''' Overload that gives the target entity the supplied id as its PR key.
       ''' </summary>
       Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvPr, ByVal aID As Decimal)
           aTargetEntity.PR = aID
       End Sub

       ''' <summary>
       ''' Overload that keeps the source entity's PR key on the target entity.
       ''' </summary>
       Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvPr, ByVal aSourceEntity As RndvPr)
           aTargetEntity.PR = aSourceEntity.PR
       End Sub

       ''' <summary>
       ''' The history row refers to the target entity's PR and VERSION. Its WHAT text is the
       ''' description of What.Synchronization, which marks the entry as written by synchronization.
       ''' </summary>
       Protected Overrides Sub SetSpecificHistoryEntityProperties(ByVal aTargetEntity As RndvPr, ByVal aTargetHistoryEntity As RndvPrHs)
           aTargetHistoryEntity.PR = aTargetEntity.PR
           aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
           aTargetHistoryEntity.WHAT = What.Synchronization.GetDescription
       End Sub

       ''' <summary>
       ''' The order matters: GetAssociatedMethods also fills AssociatedMethodAttributes and can add
       ''' more attribute objects to AssociatedAttributes. Because the AddRange calls come after all
       ''' three collection steps, attributes reached only through a method are included as well.
       ''' The tuples themselves are not added, because their method and attribute objects are
       ''' already in the other lists.
       ''' </summary>
       Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
           GetAssociatedAttributes()
           GetAssociatedMethods()
           GetAssociatedChartTypes()

           AssociatedTransferObjects.AddRange(AssociatedAttributes)
           AssociatedTransferObjects.AddRange(AssociatedMethods)
           AssociatedTransferObjects.AddRange(AssociatedChartTypes)

           GetAssociationsInvoked = True
           Return AssociatedTransferObjects
       End Function
	
       Protected Overrides Sub TransferAssociations()
           If Not GetAssociationsInvoked Then
               Logger.Instance.Error("Association transfer can not execute without getting associations.")
               Throw New SynchronizationException("Association transfer can not execute without getting associations.")
           End If

           ' The loop variable is typed AuTransferObject because AssociatedAttributes is declared
           ' as ITransferObject. Every entry that this class adds to it is an AuTransferObject.
           For Each lAssociatedAttributeTransferObject As AuTransferObject In AssociatedAttributes
               TransferPrAuAssociation(lAssociatedAttributeTransferObject)
           Next

           For Each lAssociatedMtTransferObject In AssociatedMethods
               TransferPrMtAssociation(lAssociatedMtTransferObject)
           Next

           ' Method-attribute rows are written after the method links. Each tuple already carries
           ' the method object, the attribute object and the source row it needs.
           For Each lAssociatedMethodAttributeTransferObject In AssociatedMethodAttributes
               TransferPrMtAuAssociation(lAssociatedMethodAttributeTransferObject)
           Next

           For Each lAssociatedChartTypeTransferObject In AssociatedChartTypes
               TransferPrCyAssociation(lAssociatedChartTypeTransferObject)
           Next
       End Sub

       ''' <summary>
       ''' Parameter definitions have no related data to transfer beyond the entity and its
       ''' association rows.
       ''' </summary>
       Protected Overrides Sub TransferRelatedData()
           ' Nothing to do.
       End Sub

       ''' <summary>
       ''' Keeps the access-right rows whose PR and VERSION match the source entity and stores them
       ''' as key/value pairs in EventDetails. When no row matches, EventDetails becomes an empty
       ''' array rather than Nothing.
       ''' </summary>
       Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvPr)
           Dim lAccessRights As New List(Of CustomKeyValuePair(Of String, Object))
           Dim lParameterDefinitionAccessRightsFromDB = SourceUnitOfWork.ParameterDefinitionAccessRights.Read()

           Dim lParameterDefinitionAccessRightsFromDBForParameterDefinition = lParameterDefinitionAccessRightsFromDB.
            Where(Function(x) x.PR = aSourceEntity.PR AndAlso x.VERSION = aSourceEntity.VERSION)

           If lParameterDefinitionAccessRightsFromDBForParameterDefinition IsNot Nothing AndAlso lParameterDefinitionAccessRightsFromDBForParameterDefinition.Count > 0 Then
               lAccessRights = GetAccessRightsFromList(lParameterDefinitionAccessRightsFromDBForParameterDefinition)
           End If

           EventDetails = lAccessRights.ToArray()
       End Sub

       ''' <summary>
       ''' Takes over the target entity already produced by another parameter definition transfer
       ''' object. Passing any other type makes CType throw an InvalidCastException.
       ''' </summary>
       Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
           NewTargetObjectToTransfer = CType(aTransferObject, PrTransferObject).NewTargetObjectToTransfer
       End Sub

       ''' <summary>
       ''' Throws a SynchronizationException when the source's SC_LC and SC_LC_VERSION life cycle
       ''' has no counterpart in the target database. The source life cycle is read only to put its
       ''' NAME into the message, which is both logged and thrown with the same text.
       ''' </summary>
       Protected Overrides Sub OperationalLifecycleExists()
           If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
               Dim lSourceOpLifeCycle = SourceUnitOfWork.LifeCycleRepository.Read.
                   Where(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
               Logger.Instance.ErrorFormat(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.",
                   SourceSyncObjectDTO.GetIdentityInformation, lSourceOpLifeCycle.NAME, ObjectFromSourceDB.SC_LC_VERSION))
               Throw New SynchronizationException(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.",
                   SourceSyncObjectDTO.GetIdentityInformation, lSourceOpLifeCycle.NAME, ObjectFromSourceDB.SC_LC_VERSION))
           End If
       End Sub

       ''' <summary>
       ''' Rewrites the entity's life-cycle reference in place to the target's LC and VERSION. For
       ''' example, a source life cycle that resolves to target LC 40, version 3 is stored as 40 and
       ''' 3. When nothing resolves, both fields become 0.
       ''' </summary>
       Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvPr)
           Dim lTargetLifeCycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
           aObjectFromSourceDB.SC_LC = If(lTargetLifeCycle IsNot Nothing, lTargetLifeCycle.LC, 0)
           aObjectFromSourceDB.SC_LC_VERSION = If(lTargetLifeCycle IsNot Nothing, lTargetLifeCycle.VERSION, 0)
       End Sub

#End Region

#Region "Associated attributes"

       ''' <summary>
       ''' Attribute transfer objects gathered from two sources: the direct PR-AU links and the
       ''' method-attribute rows that GetAssociatedMethodAttributes adds.
       ''' </summary>
       Protected Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)

       ''' <summary>
       ''' Creates one AuTransferObject for each distinct attribute definition linked directly to
       ''' the source parameter definition.
       ''' </summary>
       Private Sub GetAssociatedAttributes()
           Dim lAssociatedAttributesDefinitionSet As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

           For Each lAssociatedAttributeDefinition In lAssociatedAttributesDefinitionSet
               AssociatedAttributes.Add(New AuTransferObject(lAssociatedAttributeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
           Next
       End Sub

       ''' <summary>
       ''' Resolves each RndvPrAu link to its attribute definition. The HashSet uses
       ''' AttributeDefinitionComparer, so two links that resolve to definitions the comparer treats
       ''' as equal produce a single entry.
       ''' </summary>
       Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
           Dim lAssociatedAttributesSet As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)

           For Each lAssociatedAttribute In ObjectFromSourceDB.RndvPrAu
               Dim lAssociatedAttributeDefinition As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedAttribute.AU, lAssociatedAttribute.AU_VERSION)
               lAssociatedAttributesSet.Add(lAssociatedAttributeDefinition)
           Next

           Return lAssociatedAttributesSet
       End Function

#End Region

#Region "Associated methods"

       ''' <summary>
       ''' Method transfer objects, with one entry for each method definition that is first reached
       ''' through an RndvPrMt link.
       ''' </summary>
       Protected Property AssociatedMethods As List(Of MtTransferObject) = New List(Of MtTransferObject)

       ''' <summary>
       ''' Duplicates are filtered through a List and Contains, so RndvMt's own equality decides
       ''' what counts as the same method. Method attributes are gathered only for the first
       ''' RndvPrMt row that resolves to a given method; later rows for that method add nothing.
       ''' </summary>
       Private Sub GetAssociatedMethods()
           Dim lAssociatedMethodDefinitionPreviouslyLoaded As New List(Of RndvMt)

           For Each lAssociatedMethod In ObjectFromSourceDB.RndvPrMt
               Dim lAssociatedMethodDefinition As RndvMt = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, lAssociatedMethod.MT, lAssociatedMethod.MT_VERSION)

               If Not lAssociatedMethodDefinitionPreviouslyLoaded.Contains(lAssociatedMethodDefinition) Then
                   Dim lMtTransferObject = New MtTransferObject(lAssociatedMethodDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

                   AssociatedMethods.Add(lMtTransferObject)
                   ' Called right after the method object is created, so each tuple for this link
                   ' can refer to that same MtTransferObject.
                   GetAssociatedMethodAttributes(lAssociatedMethod, lMtTransferObject)

                   lAssociatedMethodDefinitionPreviouslyLoaded.Add(lAssociatedMethodDefinition)
               End If
           Next
       End Sub

#End Region

#Region "Associated methods' attributes"

       ''' <summary>
       ''' Each tuple holds the method transfer object, the attribute transfer object and the source
       ''' RndvPrMtAu row. The row supplies the SEQ, AUSEQ, VALUE and the -1 version markers when
       ''' the target row is built.
       ''' </summary>
       Protected Property AssociatedMethodAttributes As List(Of Tuple(Of MtTransferObject, AuTransferObject, RndvPrMtAu)) = New List(Of Tuple(Of MtTransferObject, AuTransferObject, RndvPrMtAu))

       ''' <summary>
       ''' Selects the RndvPrMtAu rows whose PR, VERSION, MT and MT_VERSION match the given link
       ''' row, and pairs each of them with the method object and an attribute object.
       ''' </summary>
       Private Sub GetAssociatedMethodAttributes(ByVal aRndvPrMt As RndvPrMt, ByVal aMtTransferObject As MtTransferObject)
           Dim lAssociatedMethodAttributeDefinitionPreviouslyLoaded As New List(Of RndvAu)
           Dim lParameterDefinitionMethodAttributesFromDB = SourceUnitOfWork.ParameterDefinitionMethodAttributes.Read()

           ' ToArray runs the query once before the loop, which adds to AssociatedAttributes.
           Dim lMtAuForPrMtToTransfer = lParameterDefinitionMethodAttributesFromDB.
            Where(Function(x) x.PR = aRndvPrMt.PR AndAlso x.VERSION = aRndvPrMt.VERSION AndAlso x.MT = aRndvPrMt.MT AndAlso x.MT_VERSION = aRndvPrMt.MT_VERSION.Value).
            ToArray()

           For Each lMtAuRecord In lMtAuForPrMtToTransfer
               Dim lAssociatedAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lMtAuRecord.AU, lMtAuRecord.AU_VERSION)

               Dim lAuTransferObject As New AuTransferObject(lAssociatedAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)

               ' Attributes are matched by the short description and version in each existing
               ' object's source DTO. If an object already exists, from a direct link or an
               ' earlier method, it is reused. For example, attribute X version 2, linked both
               ' directly and through a method, is transferred once, and every tuple points at the
               ' same new target attribute.
               If Not AssociatedAttributes.Any(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso
                                               x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION) Then
                   AssociatedAttributes.Add(lAuTransferObject)
               Else
                   ' Replaces the freshly built object with the existing entry, so the tuple
                   ' refers to the instance that TransferAssociations will process.
                   lAuTransferObject = CType(AssociatedAttributes.Where(Function(x) x.SourceSyncObjectDTO.ShortDescription = lAuTransferObject.ObjectFromSourceDB.SHORT_DESC AndAlso
                                               x.SourceSyncObjectDTO.Version = lAuTransferObject.ObjectFromSourceDB.VERSION).First(), AuTransferObject)
               End If

               AssociatedMethodAttributes.Add(New Tuple(Of MtTransferObject, AuTransferObject, RndvPrMtAu)(aMtTransferObject, lAuTransferObject, lMtAuRecord))

               lAssociatedMethodAttributeDefinitionPreviouslyLoaded.Add(lAssociatedAttribute)
           Next
       End Sub

#End Region

#Region "Associated chart types"

       ''' <summary>
       ''' Chart type transfer objects, one for each distinct chart type definition linked to the
       ''' source parameter definition.
       ''' </summary>
       Protected Property AssociatedChartTypes As List(Of CyTransferObject) = New List(Of CyTransferObject)

       Private Sub GetAssociatedChartTypes()
           Dim lAssociatedChartTypesSet As HashSet(Of RndvCy) = GetSetOfAssociatedRndvCy()

           For Each lAssociatedChartTypeDefinition In lAssociatedChartTypesSet
               AssociatedChartTypes.Add(New CyTransferObject(lAssociatedChartTypeDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
           Next
       End Sub

       ''' <summary>
       ''' Resolves each RndvPrCy link to its chart type definition and removes duplicates with
       ''' ChartTypeComparer, in the same way as the attribute set.
       ''' </summary>
       Private Function GetSetOfAssociatedRndvCy() As HashSet(Of RndvCy)
           Dim lAssociatedChartTypesSet As New HashSet(Of RndvCy)(New ChartTypeComparer)

           For Each lAssociatedChartType In ObjectFromSourceDB.RndvPrCy
               Dim lAssociatedChartTypeDefinition As RndvCy = SyncCommon.GetChartTypeByAssocIdAndVersion(SourceUnitOfWork, lAssociatedChartType.CY, lAssociatedChartType.CY_VERSION)
               lAssociatedChartTypesSet.Add(lAssociatedChartTypeDefinition)
           Next

           Return lAssociatedChartTypesSet
       End Function

#End Region

#Region "Transfer associations"

       ''' <summary>
       ''' Each selected row becomes a target RndvPrAu with the new PR, VERSION and AU, a remapped
       ''' AU_VERSION, and the source AUSEQ and VALUE. The source row's language entities are then
       ''' copied onto it.
       ''' </summary>
       Private Sub TransferPrAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
           ' Rows are selected by attribute id and by the attribute version they resolve to. The
           ' version is remapped per row below.
           Dim lPrAuToTransfer As List(Of RndvPrAu) = ObjectFromSourceDB.RndvPrAu.Where(Function(x) x.PR = ObjectFromSourceDB.PR AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU AndAlso
                                                                                             SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, x.AU, x.AU_VERSION).VERSION = aAssociatedAuTransferObject.ObjectFromSourceDB.VERSION).ToList()

           If lPrAuToTransfer IsNot Nothing AndAlso lPrAuToTransfer.Count > 0 Then
               For Each lPrAuFromDB In lPrAuToTransfer
                   ' A source AU_VERSION of -1 stays -1; any other value is replaced by the target
                   ' attribute's version. For example, AU_VERSION 3 with the attribute created in
                   ' the target as version 5 gives 5. IIf evaluates both branches and returns
                   ' Object, so NewTargetObjectToTransfer must be set even for -1 rows, and
                   ' Convert.ToDecimal is needed.
                   Dim lSourceAuVersionNew As Decimal = Convert.ToDecimal(IIf(
                        lPrAuFromDB.AU_VERSION = -1,
                        -1,
                        aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)

                   Dim lPrAuToCreate As New RndvPrAu With {
                                                           .PR = NewTargetObjectToTransfer.PR,
                                                           .VERSION = NewTargetObjectToTransfer.VERSION,
                                                           .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                                                           .AU_VERSION = lSourceAuVersionNew,
                                                           .AUSEQ = lPrAuFromDB.AUSEQ,
                                                           .VALUE = lPrAuFromDB.VALUE
                                                           }
                   TargetUnitOfWork.ParameterDefinitionAttributes.Create(lPrAuToCreate)
                   ' Copies the language-specific entries of the source link row onto the newly
                   ' created target row.
                   TransferLanguageEntities(lPrAuFromDB, lPrAuToCreate)
               Next
           End If
       End Sub

       ''' <summary>
       ''' Uses the same selection as the attribute links: rows of this PR and VERSION whose MT
       ''' matches and whose resolved method version equals the method object's source version. All
       ''' other columns come from the source row through GetShallowCopyRndvPrMt.
       ''' </summary>
       Private Sub TransferPrMtAssociation(aAssociatedMtTranferObject As MtTransferObject)
           Dim lPrMtToTransfer As List(Of RndvPrMt) = ObjectFromSourceDB.RndvPrMt.Where(Function(x) x.PR = ObjectFromSourceDB.PR AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.MT = aAssociatedMtTranferObject.ObjectFromSourceDB.MT AndAlso
                                                                                             SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, x.MT, x.MT_VERSION).VERSION = aAssociatedMtTranferObject.ObjectFromSourceDB.VERSION).ToList()

           If lPrMtToTransfer IsNot Nothing AndAlso lPrMtToTransfer.Count > 0 Then
               For Each lPrMtFromDB In lPrMtToTransfer
                   ' As with attributes, -1 is kept and any other version becomes the target
                   ' method's version. Here MT_VERSION is nullable, so .Value is read.
                   Dim lSourceMtVersionNew As Decimal = Convert.ToDecimal(IIf(
                        lPrMtFromDB.MT_VERSION.Value = -1,
                        -1,
                        aAssociatedMtTranferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)

                   Dim lPrMtToCreate As RndvPrMt = GetShallowCopyRndvPrMt(lPrMtFromDB)
                   lPrMtToCreate.PR = NewTargetObjectToTransfer.PR
                   lPrMtToCreate.VERSION = NewTargetObjectToTransfer.VERSION
                   lPrMtToCreate.MT = aAssociatedMtTranferObject.NewTargetObjectToTransfer.MT
                   lPrMtToCreate.MT_VERSION = lSourceMtVersionNew
                   ' Receives the method as it already exists in the target database, not the new
                   ' target object, so that the existing link rows there can be compared.
                   SetAssignmentFrequency(lPrMtToCreate, aAssociatedMtTranferObject.ObjectFromTargetDB)
                   TargetUnitOfWork.ParameterDefinitionMethods.Create(lPrMtToCreate)
               Next
           End If
       End Sub

       ''' <summary>
       ''' Starts FREQ_VAL at 0. It copies a value only from an existing target link row with the
       ''' same PR, VERSION, MT and SEQ, and an MT_VERSION equal to the target method's version or
       ''' -1. The copy happens only if FREQ_TP, FREQ_UNIT and INVERT_FREQ all match. For example,
       ''' an existing row with FREQ_VAL 7 and an equal frequency type and unit gives 7; a changed
       ''' unit, or no target parameter definition, gives 0.
       ''' </summary>
       Private Sub SetAssignmentFrequency(ByRef aNewTargetPrMt As RndvPrMt, ByVal aMtObjectFromTargetDB As RndvMt)
           aNewTargetPrMt.FREQ_VAL = 0

           If ObjectFromTargetDB IsNot Nothing AndAlso aMtObjectFromTargetDB IsNot Nothing Then
               ' SEQ is read into a local before the query so the lambda compares against the new
               ' row's sequence.
               Dim lNewTargetPrMtSeq As Decimal = aNewTargetPrMt.SEQ
               Dim lPrMt = ObjectFromTargetDB.RndvPrMt.
                       Where(Function(x) x.PR = ObjectFromTargetDB.PR AndAlso
                                         x.VERSION = ObjectFromTargetDB.VERSION AndAlso
                                         x.MT = aMtObjectFromTargetDB.MT AndAlso
                                         (x.MT_VERSION.Value = aMtObjectFromTargetDB.VERSION OrElse x.MT_VERSION.Value = -1) AndAlso
                                         x.SEQ = lNewTargetPrMtSeq)

               If lPrMt IsNot Nothing AndAlso lPrMt.Count > 0 Then
                   ' Only the first matching row supplies the frequency settings.
                   Dim lPrMtFirst As RndvPrMt = lPrMt.First()

                   If aNewTargetPrMt.FREQ_TP = lPrMtFirst.FREQ_TP AndAlso
                      aNewTargetPrMt.FREQ_UNIT = lPrMtFirst.FREQ_UNIT AndAlso
                      aNewTargetPrMt.INVERT_FREQ = lPrMtFirst.INVERT_FREQ Then
                       aNewTargetPrMt.FREQ_VAL = lPrMtFirst.FREQ_VAL
                   End If
               End If
           End If
       End Sub

       ''' <summary>
       ''' Builds one target RndvPrMtAu from a tuple. The ids come from the new method and attribute
       ''' objects, versions of -1 are kept and any other version takes the target versions, and
       ''' SEQ, AUSEQ and VALUE come from the source row. The row's language entities are copied
       ''' afterwards.
       ''' </summary>
       Private Sub TransferPrMtAuAssociation(aTuple As Tuple(Of MtTransferObject, AuTransferObject, RndvPrMtAu))
           Dim lPrMtAuToTransfer As New RndvPrMtAu With {
                                                   .PR = NewTargetObjectToTransfer.PR,
                                                   .VERSION = NewTargetObjectToTransfer.VERSION,
                                                   .MT = aTuple.Item1.NewTargetObjectToTransfer.MT,
                                                   .MT_VERSION = Convert.ToDecimal(IIf(
                                                           aTuple.Item3.MT_VERSION = -1,
                                                           -1,
                                                           aTuple.Item1.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                                                   .SEQ = aTuple.Item3.SEQ,
                                                   .AU = aTuple.Item2.NewTargetObjectToTransfer.AU,
                                                   .AU_VERSION = Convert.ToDecimal(IIf(
                                                           aTuple.Item3.AU_VERSION = -1,
                                                           -1,
                                                           aTuple.Item2.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture),
                                                   .AUSEQ = aTuple.Item3.AUSEQ,
                                                   .VALUE = aTuple.Item3.VALUE
                                                   }
           TargetUnitOfWork.ParameterDefinitionMethodAttributes.Create(lPrMtAuToTransfer)
           TransferLanguageEntities(aTuple.Item3, lPrMtAuToTransfer)
       End Sub

       ''' <summary>
       ''' Unlike the attribute and method links, rows are selected by CY alone, with no check on
       ''' the resolved chart type version.
       ''' </summary>
       Private Sub TransferPrCyAssociation(ByVal aAssociatedChartType As CyTransferObject)
           Dim lPrCyToTransfer As List(Of RndvPrCy) = ObjectFromSourceDB.RndvPrCy.Where(Function(x) x.PR = ObjectFromSourceDB.PR AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.CY = aAssociatedChartType.ObjectFromSourceDB.CY).ToList()

           If lPrCyToTransfer IsNot Nothing AndAlso lPrCyToTransfer.Count > 0 Then
               For Each lRndvPrCy In lPrCyToTransfer
                   ' Uses the short-circuiting If operator. The chart type's new target version is
                   ' therefore read only when CY_VERSION is not -1.
                   Dim lCyVersionTargetNew As Decimal = Convert.ToDecimal(If(lRndvPrCy.CY_VERSION = -1, -1, aAssociatedChartType.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                   'create rndvPrCy target
                   Dim lRndvPrCyToCreate As RndvPrCy = GetShallowCopyRndvPrCy(lRndvPrCy)
                   lRndvPrCyToCreate.PR = NewTargetObjectToTransfer.PR
                   lRndvPrCyToCreate.VERSION = NewTargetObjectToTransfer.VERSION
                   lRndvPrCyToCreate.CY = aAssociatedChartType.NewTargetObjectToTransfer.CY
                   lRndvPrCyToCreate.CY_VERSION = lCyVersionTargetNew
                   TargetUnitOfWork.ParameterDefinitionChartTypes.Create(lRndvPrCyToCreate)
               Next
           End If
       End Sub

#End Region

#Region "Helper methods"

       ''' <summary>
       ''' Copies every listed RndvPrCy column, so the new row starts with the source CONTEXT and
       ''' context keys. The caller then replaces PR, VERSION, CY and CY_VERSION.
       ''' </summary>
       Private Function GetShallowCopyRndvPrCy(ByVal aPrCySource As RndvPrCy) As RndvPrCy
           Return New RndvPrCy() With
               {
                   .PR = aPrCySource.PR,
                   .VERSION = aPrCySource.VERSION,
                   .CY = aPrCySource.CY,
                   .CY_VERSION = aPrCySource.CY_VERSION,
                   .CONTEXT = aPrCySource.CONTEXT,
                   .CONTEXT_KEY1 = aPrCySource.CONTEXT_KEY1,
                   .CONTEXT_KEY2 = aPrCySource.CONTEXT_KEY2,
                   .CONTEXT_KEY3 = aPrCySource.CONTEXT_KEY3,
                   .CONTEXT_KEY4 = aPrCySource.CONTEXT_KEY4,
                   .CONTEXT_KEY5 = aPrCySource.CONTEXT_KEY5
               }
       End Function

       ''' <summary>
       ''' Copies the listed RndvPrMt columns, including the LAST_SCHED, LAST_CNT and LAST_VAL
       ''' scheduling values. The caller then overwrites PR, VERSION, MT and MT_VERSION, and
       ''' SetAssignmentFrequency recomputes FREQ_VAL.
       ''' </summary>
       Private Function GetShallowCopyRndvPrMt(ByVal aRndvPrMt As RndvPrMt) As RndvPrMt
           Return New RndvPrMt() With
               {
                   .PR = aRndvPrMt.PR,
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
                   .POSITION = aRndvPrMt.POSITION
               }
       End Function

#End Region

   End Class
