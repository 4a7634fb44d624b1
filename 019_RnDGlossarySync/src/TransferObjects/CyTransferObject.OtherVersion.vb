' Synchronizes one chart type record (RndvCy) from a source unit of work into a target one by
' overriding the steps of GenericTransferObjectWithversioning. GetAssociatedTransferObjects must
' run before TransferAssociations. It builds one AuTransferObject per distinct linked attribute
' definition and sets the flag that TransferAssociations checks. During a transfer, the lifecycle
' columns CH_LC and CH_LC_VERSION are mapped to the target and scalar columns are copied through a
' shallow copy. Style rows and chart-type/attribute link rows are re-created in the target, keyed
' to the new target object's CY and VERSION. Source access-right rows for the same CY and VERSION
' end up in EventDetails.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Enums
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces
Imports RnD.Common.Utilities

Namespace TransferObjects
    ''' <summary>
    ''' The generic arguments pair the chart type entity RndvCy with its history entity RndvCyHs.
    ''' </summary>
    Public Class CyTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvCy, RndvCyHs)

#Region "Constructors"
        ''' <summary>
        ''' Cy transfer object constructor.
        ''' </summary>
        ''' <param name="aSourceSyncObjectDTO">SyncObjectDTO instance.</param>
        ''' <param name="aSourceUoW">Source system UnitOfWork instance.</param>
        ''' <param name="aTargetUoW">Target system UnitOfWork instance.</param>
        ''' <param name="aSyncCommon">ISyncCommon service instance.</param>
        ''' <param name="aStatusModifierApi">IStatusModifierApi service instance.</param>
        ''' <param name="aLanguageEntityTransferer">ILanguageEntityTransferer service instance.</param>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork,
                       aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)

            ' The association flag and lists start empty. GetAssociationsInvoked stays False until
            ' GetAssociatedTransferObjects fills the lists, and TransferAssociations refuses to
            ' run while it is False.
            GetAssociationsInvoked = False
            AssociatedAttributes = New List(Of ITransferObject)
            Associations = New List(Of ITransferObject)
        End Sub

        ''' <summary>
        ''' Cy transfer object constructor.
        ''' </summary>
        ''' <param name="aEntity">RndvCy instance.</param>
        ''' <param name="aSourceUoW">Source system UnitOfWork instance.</param>
        ''' <param name="aTargetUoW">Target system UnitOfWork instance.</param>
        ''' <param name="aSyncCommon">ISyncCommon service instance.</param>
        ''' <param name="aStatusModifierApi">IStatusModifierApi service instance.</param>
        ''' <param name="aLanguageEntityTransferer">ILanguageEntityTransferer service instance.</param>
        Public Sub New(aEntity As RndvCy, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            ' The SyncObjectDTO is built from the entity itself, with short description, type Cy
            ' and version, so no separate DTO is needed.
            MyBase.New(New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC,
                       .Type = ObjectType.Cy,
                       .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)

            ' Same empty initial state as the other constructor, so both creation paths obey the
            ' same call order.
            GetAssociationsInvoked = False
            AssociatedAttributes = New List(Of ITransferObject)
            Associations = New List(Of ITransferObject)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Only GetAssociatedTransferObjects sets this to True. TransferAssociations throws a
        ''' SynchronizationException while it is False.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean

        ''' <summary>
        ''' Holds AuTransferObjects, one per distinct attribute definition linked to the source
        ''' chart type. TransferAssociations casts every entry to AuTransferObject.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As List(Of ITransferObject)
        ''' <summary>
        ''' This is the list handed back to the caller, filled with the entries of
        ''' AssociatedAttributes.
        ''' </summary>
        Protected Overridable Property Associations As List(Of ITransferObject)

#End Region

#Region "Overrided Members"
        ''' <summary>
        ''' Chart type rows are written through the repository of the target unit of work, looked up
        ''' on each access.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvCy)
            Get
                Return TargetUnitOfWork.ChartTypeRepository
            End Get
        End Property

        ''' <summary>
        ''' History rows likewise go to the target unit of work's history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvCyHs)
            Get
                Return TargetUnitOfWork.ChartTypeHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Copies only the key column CY from the source to the target entity.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvCy, aSourceEntity As RndvCy)
            aTargetEntity.CY = aSourceEntity.CY
        End Sub

        ''' <summary>
        ''' This overload sets CY from an explicit identifier instead of a source entity.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvCy, aID As Decimal)
            aTargetEntity.CY = aID
        End Sub

        ''' <summary>
        ''' DirectCast throws InvalidCastException unless the argument is a CyTransferObject.
        ''' Otherwise this object adopts that object's new target entity, which the style and link
        ''' steps then key to.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, CyTransferObject).NewTargetObjectToTransfer
        End Sub

        Protected Overrides Sub TransferAssociations()
            ' The guard enforces call order: the error is logged first, then thrown, so no link
            ' rows are written from empty lists.
            If Not GetAssociationsInvoked Then
                Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            ' Each entry is cast to AuTransferObject. GetAssociatedAttributes adds only that type,
            ' so the cast holds for lists it built.
            For Each lAssociatedAttributes As AuTransferObject In AssociatedAttributes
                TransferCyAuAssociation(lAssociatedAttributes)
            Next
        End Sub

        ''' <summary>
        ''' For a chart type, the related data is its style rows.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferChartTypeStyles()
        End Sub

        ''' <summary>
        ''' Copies only the scalar columns listed, keys CY and VERSION included. The RndvCyAu link
        ''' collection is not copied, since TransferCyAuAssociation re-creates the links against
        ''' target keys.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvCy
            Return New RndvCy With {.ASSIGN_CF = ObjectFromSourceDB.ASSIGN_CF,
                                    .CHART_TITLE = ObjectFromSourceDB.CHART_TITLE,
                                    .CH_UC = ObjectFromSourceDB.CH_UC,
                                    .CONTEXT = ObjectFromSourceDB.CONTEXT,
                                    .CY = ObjectFromSourceDB.CY,
                                    .CY_CLASS = ObjectFromSourceDB.CY_CLASS,
                                    .DATAPOINT_CNT = ObjectFromSourceDB.DATAPOINT_CNT,
                                    .DATAPOINT_UNIT = ObjectFromSourceDB.DATAPOINT_UNIT,
                                    .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                                    .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                                    .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
                                    .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                                    .LOG_HS = ObjectFromSourceDB.LOG_HS,
                                    .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                                    .SORT_BY_X = ObjectFromSourceDB.SORT_BY_X,
                                    .SS = ObjectFromSourceDB.SS,
                                    .VALID_CF = ObjectFromSourceDB.VALID_CF,
                                    .VALID_SQC_RULE1 = ObjectFromSourceDB.VALID_SQC_RULE1,
                                    .VALID_SQC_RULE2 = ObjectFromSourceDB.VALID_SQC_RULE2,
                                    .VALID_SQC_RULE3 = ObjectFromSourceDB.VALID_SQC_RULE3,
                                    .VALID_SQC_RULE4 = ObjectFromSourceDB.VALID_SQC_RULE4,
                                    .VALID_SQC_RULE5 = ObjectFromSourceDB.VALID_SQC_RULE5,
                                    .VALID_SQC_RULE6 = ObjectFromSourceDB.VALID_SQC_RULE6,
                                    .VALID_SQC_RULE7 = ObjectFromSourceDB.VALID_SQC_RULE7,
                                    .VERSION = ObjectFromSourceDB.VERSION,
                                    .VISUAL_CF = ObjectFromSourceDB.VISUAL_CF,
                                    .XR_MAX_CHARTS = ObjectFromSourceDB.XR_MAX_CHARTS,
                                    .XR_MEASUREMENTS = ObjectFromSourceDB.XR_MEASUREMENTS,
                                    .X_AXIS_TITLE = ObjectFromSourceDB.X_AXIS_TITLE,
                                    .X_LABEL = ObjectFromSourceDB.X_LABEL,
                                    .Y_AXIS_TITLE = ObjectFromSourceDB.Y_AXIS_TITLE,
                                    .Y_AXIS_UNIT = ObjectFromSourceDB.Y_AXIS_UNIT,
                                    .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                                    .ACTIVE = ObjectFromSourceDB.ACTIVE,
                                    .LC = ObjectFromSourceDB.LC,
                                    .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                                    .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                                    .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                                    .CH_LC = ObjectFromSourceDB.CH_LC,
                                    .CH_LC_VERSION = ObjectFromSourceDB.CH_LC_VERSION
                                   }
        End Function

        ''' <summary>
        ''' The lists are never cleared, so every call appends a new set of AuTransferObjects to
        ''' both lists.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            GetAssociatedAttributes()
            Associations.AddRange(AssociatedAttributes)

            ' The flag is raised only after the lists are filled, which lets TransferAssociations
            ' proceed.
            GetAssociationsInvoked = True

            Return Associations
        End Function

        ''' <summary>
        ''' The history row mirrors the target entity's CY and VERSION. WHAT takes the description
        ''' text of What.ChartTypeEventDifferences.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvCy, aTargetHistoryEntity As RndvCyHs)
            aTargetHistoryEntity.CY = aTargetEntity.CY
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.ChartTypeEventDifferences.GetDescription
        End Sub

        ''' <summary>
        ''' Finds the source access-right rows with the same CY and VERSION, converts them with
        ''' GetAccessRightsFromList and stores the result in EventDetails.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvCy)
            Dim lAccessRightsList As New List(Of CustomKeyValuePair(Of String, Object))
            Dim lCyAcDbMatches = (From x As RndvCyAc In SourceUnitOfWork.ChartTypeAccessRights.Read() Where (
                              x.CY = aSourceEntity.CY AndAlso
                              x.VERSION = aSourceEntity.VERSION
                            ))

            ' When nothing matches, the empty list is kept, so EventDetails becomes an empty array
            ' rather than Nothing.
            If (Not lCyAcDbMatches Is Nothing) AndAlso (lCyAcDbMatches.Count() > 0) Then

                'We iterate all the found access rights.
                lAccessRightsList = GetAccessRightsFromList(lCyAcDbMatches)

            End If

            EventDetails = lAccessRightsList.ToArray()
        End Sub

        ''' <summary>
        ''' If the target lacks the lifecycle named by CH_LC/CH_LC_VERSION, the source lifecycle is
        ''' read only to put its NAME in the message. The message is then logged and thrown as a
        ''' SynchronizationException, ending this object's transfer.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.CH_LC, ObjectFromSourceDB.CH_LC_VERSION) Then
                Dim lLifeCycle As RndvLc = (From x As RndvLc In SourceUnitOfWork.LifeCycleRepository.Read() Where (
                                x.LC = ObjectFromSourceDB.CH_LC.Value AndAlso
                                x.VERSION = ObjectFromSourceDB.CH_LC_VERSION.Value
                              )).FirstOrDefault()

                Logger.Instance.ErrorFormat(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.",
                                              SourceSyncObjectDTO.GetIdentityInformation(), lLifeCycle.NAME, ObjectFromSourceDB.CH_LC_VERSION))

                Throw New SynchronizationException(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.",
                                                                 SourceSyncObjectDTO.GetIdentityInformation(), lLifeCycle.NAME, ObjectFromSourceDB.CH_LC_VERSION))
            End If
        End Sub

        ''' <summary>
        ''' Rewrites CH_LC and CH_LC_VERSION in place on the passed entity, using the LC and VERSION
        ''' of the lifecycle returned by ResolveTargetLifeCycle. When nothing is resolved, both
        ''' become 0; for example, a source pair (12, 3) with no target match ends as (0, 0).
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvCy)
            Dim lLifecycle As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.CH_LC, aObjectFromSourceDB.CH_LC_VERSION)

            'Set resolved operational lifecycle.
            aObjectFromSourceDB.CH_LC = If(lLifecycle IsNot Nothing, lLifecycle.LC, 0)
            aObjectFromSourceDB.CH_LC_VERSION = If(lLifecycle IsNot Nothing, lLifecycle.VERSION, 0)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Transfers all chart type styles related to the sync object.
        ''' </summary>
        Private Sub TransferChartTypeStyles()
            ' Style rows are matched on both CY and VERSION, so styles that belong to other
            ' versions of the same chart type are not copied.
            Dim lChartTypeStyles As RndvCyStyle() = (From x As RndvCyStyle In SourceUnitOfWork.ChartTypeStyleRepository.Read() Where (
                                                            x.CY = ObjectFromSourceDB.CY AndAlso
                                                            x.VERSION = ObjectFromSourceDB.VERSION
                                                          )).ToArray()

            If (lChartTypeStyles IsNot Nothing) AndAlso (lChartTypeStyles.Count() > 0) Then
                For Each lChartTypeStyle As RndvCyStyle In lChartTypeStyles
                    ' The copy holds only PROP_NAME, PROP_VALUE and VISUAL_CF; the key columns are
                    ' assigned just below.
                    Dim lChartTypeStyleShallowCopy As RndvCyStyle = GetShallowCopy(lChartTypeStyle)

                    ' Re-keys the style to the new target chart type, so NewTargetObjectToTransfer
                    ' must already be set when this runs.
                    lChartTypeStyleShallowCopy.CY = NewTargetObjectToTransfer.CY
                    lChartTypeStyleShallowCopy.VERSION = NewTargetObjectToTransfer.VERSION

                    ' Rows are only added here; existing target styles are left as they are.
                    TargetUnitOfWork.ChartTypeStyleRepository.Create(lChartTypeStyleShallowCopy)
                Next
            Else
                Return
            End If
        End Sub

        ''' <summary>
        ''' Get shallow copy of RndvCyStyle.
        ''' </summary>
        ''' <param name="aRndvCyStyle">RndvCyStyle to be copied.</param>
        ''' <returns>Return shallow copy of RndvCyStyle.</returns>
        Private Function GetShallowCopy(aRndvCyStyle As RndvCyStyle) As RndvCyStyle
            ' CY and VERSION are left unset for the caller to fill with target keys.
            Return New RndvCyStyle With {.PROP_NAME = aRndvCyStyle.PROP_NAME,
                                        .PROP_VALUE = aRndvCyStyle.PROP_VALUE,
                                        .VISUAL_CF = aRndvCyStyle.VISUAL_CF
                                       }
        End Function

        ''' <summary>
        ''' Transfers the association between the cy sync object and the given au sync object.
        ''' </summary>
        ''' <param name="aAssociatedAuTransferObject">The associated au sync object to which the cy association should be transfered.</param>
        Private Sub TransferCyAuAssociation(ByVal aAssociatedAuTransferObject As AuTransferObject)
            ' Selects the source link rows of this chart type and version that point at the given
            ' attribute's AU. Each matching row becomes its own target row.
            Dim lLinkAttributesList As List(Of RndvCyAu) = (From x As RndvCyAu In ObjectFromSourceDB.RndvCyAu Where (
                                                               x.CY = ObjectFromSourceDB.CY AndAlso
                                                               x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                               x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU)).ToList()

            For Each lLinkAttribute As RndvCyAu In lLinkAttributesList
                ' A source AU_VERSION of -1 is kept as -1; any other value is replaced by the
                ' version the attribute received in the target. For example, source AU_VERSION 2
                ' with the attribute transferred as version 4 gives 4. This relies on the AU
                ' transfer object's NewTargetObjectToTransfer being set.
                Dim lAttributeVersion As Decimal = Convert.ToDecimal(If((lLinkAttribute.AU_VERSION = -1), -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                ' The new link row is keyed to the new target chart type and the target AU
                ' identifier. Only AUSEQ and VALUE are copied from the source row.
                Dim lRndvCyAu As New RndvCyAu With {.CY = NewTargetObjectToTransfer.CY,
                                                    .VERSION = NewTargetObjectToTransfer.VERSION,
                                                    .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                                                    .AU_VERSION = lAttributeVersion,
                                                    .AUSEQ = lLinkAttribute.AUSEQ,
                                                    .VALUE = lLinkAttribute.VALUE
                                                   }

                TargetUnitOfWork.ChartTypeAttributesRepository.Create(lRndvCyAu)

                ' The source link row and its new copy are passed to the base class's
                ' TransferLanguageEntities after the row is created.
                TransferLanguageEntities(lLinkAttribute, lRndvCyAu)
            Next
        End Sub

        ''' <summary>
        ''' Adds all attribute definitions associated with the sync object.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            ' Every distinct definition gets a transfer object that shares this object's units of
            ' work and services.
            Dim lSetOfRndvAu As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

            For Each lRndvAu As RndvAu In lSetOfRndvAu
                AssociatedAttributes.Add(New AuTransferObject(lRndvAu, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            ' HashSet.Add ignores an item that AttributeDefinitionComparer deems equal to one
            ' already present. So several link rows that resolve to the same definition yield a
            ' single entry.
            Dim lSetOfRndvAu As New HashSet(Of RndvAu)(New Comparers.AttributeDefinitionComparer())

            For Each lRndvCyAu In ObjectFromSourceDB.RndvCyAu
                ' The definition is looked up in the source unit of work by the link row's AU and
                ' AU_VERSION.
                Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvCyAu.AU, lRndvCyAu.AU_VERSION)
                lSetOfRndvAu.Add(lRndvAu)
            Next

            Return lSetOfRndvAu
        End Function

#End Region

    End Class

End Namespace
