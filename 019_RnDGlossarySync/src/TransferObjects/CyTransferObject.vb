' Transfers one chart type record (RndvCy) and its dependent rows from a source unit of work to a
' target one, through overrides of GenericTransferObjectWithversioning.
' GetAssociatedTransferObjects collects one AuTransferObject per distinct linked attribute
' definition and raises GetAssociationsInvoked. TransferAssociations checks that flag and then
' writes a target link row for each collected attribute. The lifecycle pair CH_LC/CH_LC_VERSION is
' checked and mapped to the target. Style rows and link rows are re-created keyed to
' NewTargetObjectToTransfer, and access rights for the same CY and VERSION are placed in
' EventDetails.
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
Public Class CyTransferObject
    Inherits GenericTransferObjectWithversioning(Of RndvCy, RndvCyHs)

#Region "Constructors"

    Public Sub New(ByVal aSourceSyncObjectDTO As SyncObjectDTO, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

    Public Sub New(ByVal aEntity As RndvCy, ByVal aSourceUoW As IUnitOfWork, ByVal aTargetUoW As IUnitOfWork, ByVal aSyncCommon As ISyncCommon, ByVal aStatusModifierApi As IStatusModifierApi, ByVal aLanguageEntityTransferer As ILanguageEntityTransferer)
        ' The identity DTO is derived from the entity's short description and version, with type
        ' ChartType.
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.ChartType, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The property initializers give the same starting state to both constructors: the flag is
    ''' False and both lists are empty.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean = False

    ''' <summary>
    ''' Filled only by GetAssociatedAttributes with AuTransferObject instances, which
    ''' TransferAssociations relies on when casting.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)()

    ''' <summary>
    ''' This is the list returned to the caller; it receives the entries of AssociatedAttributes.
    ''' </summary>
    Protected Overridable Property Associations As List(Of ITransferObject) = New List(Of ITransferObject)()

    ''' <summary>
    ''' Writes go through the target unit of work's chart type repository.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvCy)
        Get
            Return Me.TargetUnitOfWork.ChartTypeRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvCyHs)
        Get
            Return Me.TargetUnitOfWork.ChartTypeHistoryRepository
        End Get
    End Property

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Only the key column CY is set here, taken from the source entity.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvCy, ByVal aSourceEntity As RndvCy)
        aTargetEntity.CY = aSourceEntity.CY
    End Sub

    ''' <summary>
    ''' Sets CY from a given identifier.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(ByVal aTargetEntity As RndvCy, ByVal aID As Decimal)
        aTargetEntity.CY = aID
    End Sub

    Protected Overrides Sub SetNewTargetObjectToTransfer(ByVal aTransferObject As Object)
        ' DirectCast raises InvalidCastException for any argument that is not a CyTransferObject.
        Me.NewTargetObjectToTransfer = DirectCast(aTransferObject, CyTransferObject).NewTargetObjectToTransfer
    End Sub

    Protected Overrides Sub TransferAssociations()
        ' This fails with a SynchronizationException, after logging, if
        ' GetAssociatedTransferObjects has not run first.
        If Not Me.GetAssociationsInvoked Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If

        For Each associatedAttribute As AuTransferObject In Me.AssociatedAttributes
            TransferCyAuAssociation(associatedAttribute)
        Next
    End Sub

    Protected Overrides Sub TransferRelatedData()
        Me.TransferChartTypeStyles()
    End Sub

    ''' <summary>
    ''' Copies the listed scalar columns, keys included, but not the RndvCyAu link collection. Those
    ''' links are recreated by TransferCyAuAssociation with target keys.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvCy
        Return New RndvCy With {
               .ASSIGN_CF = Me.ObjectFromSourceDB.ASSIGN_CF,
               .CHART_TITLE = Me.ObjectFromSourceDB.CHART_TITLE,
               .CH_UC = Me.ObjectFromSourceDB.CH_UC,
               .CONTEXT = Me.ObjectFromSourceDB.CONTEXT,
               .CY = Me.ObjectFromSourceDB.CY,
               .CY_CLASS = Me.ObjectFromSourceDB.CY_CLASS,
               .DATAPOINT_CNT = Me.ObjectFromSourceDB.DATAPOINT_CNT,
               .DATAPOINT_UNIT = Me.ObjectFromSourceDB.DATAPOINT_UNIT,
               .DESCRIPTION = Me.ObjectFromSourceDB.DESCRIPTION,
               .INHERIT_AU = Me.ObjectFromSourceDB.INHERIT_AU,
               .IS_TEMPLATE = Me.ObjectFromSourceDB.IS_TEMPLATE,
               .LAST_COMMENT = Me.ObjectFromSourceDB.LAST_COMMENT,
               .LOG_HS = Me.ObjectFromSourceDB.LOG_HS,
               .SHORT_DESC = Me.ObjectFromSourceDB.SHORT_DESC,
               .SORT_BY_X = Me.ObjectFromSourceDB.SORT_BY_X,
               .SS = Me.ObjectFromSourceDB.SS,
               .VALID_CF = Me.ObjectFromSourceDB.VALID_CF,
               .VALID_SQC_RULE1 = Me.ObjectFromSourceDB.VALID_SQC_RULE1,
               .VALID_SQC_RULE2 = Me.ObjectFromSourceDB.VALID_SQC_RULE2,
               .VALID_SQC_RULE3 = Me.ObjectFromSourceDB.VALID_SQC_RULE3,
               .VALID_SQC_RULE4 = Me.ObjectFromSourceDB.VALID_SQC_RULE4,
               .VALID_SQC_RULE5 = Me.ObjectFromSourceDB.VALID_SQC_RULE5,
               .VALID_SQC_RULE6 = Me.ObjectFromSourceDB.VALID_SQC_RULE6,
               .VALID_SQC_RULE7 = Me.ObjectFromSourceDB.VALID_SQC_RULE7,
               .VERSION = Me.ObjectFromSourceDB.VERSION,
               .VISUAL_CF = Me.ObjectFromSourceDB.VISUAL_CF,
               .XR_MAX_CHARTS = Me.ObjectFromSourceDB.XR_MAX_CHARTS,
               .XR_MEASUREMENTS = Me.ObjectFromSourceDB.XR_MEASUREMENTS,
               .X_AXIS_TITLE = Me.ObjectFromSourceDB.X_AXIS_TITLE,
               .X_LABEL = Me.ObjectFromSourceDB.X_LABEL,
               .Y_AXIS_TITLE = Me.ObjectFromSourceDB.Y_AXIS_TITLE,
               .Y_AXIS_UNIT = Me.ObjectFromSourceDB.Y_AXIS_UNIT,
               .ALLOW_MODIFY = Me.ObjectFromSourceDB.ALLOW_MODIFY,
               .ACTIVE = Me.ObjectFromSourceDB.ACTIVE,
               .LC = Me.ObjectFromSourceDB.LC,
               .LC_VERSION = Me.ObjectFromSourceDB.LC_VERSION,
               .EFFECTIVE_FROM = Me.ObjectFromSourceDB.EFFECTIVE_FROM,
               .EFFECTIVE_TILL = Me.ObjectFromSourceDB.EFFECTIVE_TILL,
               .CH_LC = Me.ObjectFromSourceDB.CH_LC,
               .CH_LC_VERSION = Me.ObjectFromSourceDB.CH_LC_VERSION
               }
    End Function

    ''' <summary>
    ''' Nothing is cleared first, so repeated calls append another set of entries to both lists.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        Me.GetAssociatedAttributes()
        Me.Associations.AddRange(Me.AssociatedAttributes)
        Me.GetAssociationsInvoked = True

        Return Me.Associations
    End Function

    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvCy, aTargetHistoryEntity As RndvCyHs)
        aTargetHistoryEntity.CY = aTargetEntity.CY
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        ' WHAT receives the description of What.ChartTypeCreated.
        aTargetHistoryEntity.WHAT = What.ChartTypeCreated.GetDescription()
    End Sub

    Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvCy)
        Dim lAccessRights As List(Of CustomKeyValuePair(Of String, Object)) = New List(Of CustomKeyValuePair(Of String, Object))()
        ' Matches access-right rows on both CY and VERSION of the source entity.
        Dim lCyAcs As IQueryable(Of RndvCyAc) = Me.SourceUnitOfWork.ChartTypeAccessRights.Read().Where(Function(x) x.CY = aSourceEntity.CY AndAlso x.VERSION = aSourceEntity.VERSION)
        If lCyAcs IsNot Nothing AndAlso lCyAcs.Count > 0 Then
            lAccessRights = GetAccessRightsFromList(lCyAcs)
        End If
        ' With no matches, EventDetails is an empty array, not Nothing.
        Me.EventDetails = lAccessRights.ToArray()
    End Sub

    Protected Overrides Sub OperationalLifecycleExists()
        ' When the target lacks the required lifecycle, the source lifecycle's NAME is read only
        ' to build the message. The message is logged and then thrown as a
        ' SynchronizationException.
        If Not Me.SyncCommon.LifeCycleExists(Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.ObjectFromSourceDB.CH_LC, Me.ObjectFromSourceDB.CH_LC_VERSION) Then
            Dim lifecycle As RndvLc = Me.SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = Me.ObjectFromSourceDB.CH_LC.Value AndAlso x.VERSION = Me.ObjectFromSourceDB.CH_LC_VERSION.Value).FirstOrDefault()
            Logger.Instance.ErrorFormat(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", Me.SourceSyncObjectDTO.GetIdentityInformation(), lifecycle.NAME, Me.ObjectFromSourceDB.CH_LC_VERSION))
            Throw New SynchronizationException(String.Format("{0} is not transferable: Required Life-cycle with short description = {1} and version = {2} does not exist on the target database.", Me.SourceSyncObjectDTO.GetIdentityInformation(), lifecycle.NAME, Me.ObjectFromSourceDB.CH_LC_VERSION))
        End If
    End Sub

    ''' <summary>
    ''' The ByRef entity is changed in place. CH_LC and CH_LC_VERSION take the resolved target
    ''' lifecycle's values, or 0D when none resolves; for example, (7, 2) with no target match
    ''' becomes (0, 0).
    ''' </summary>
    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvCy)
        Dim targetLifeCycle As RndvLc = Me.SyncCommon.ResolveTargetLifeCycle(Me.SourceUnitOfWork, Me.TargetUnitOfWork, aObjectFromSourceDB.CH_LC, aObjectFromSourceDB.CH_LC_VERSION)
        aObjectFromSourceDB.CH_LC = If(targetLifeCycle Is Nothing, 0D, targetLifeCycle.LC)
        aObjectFromSourceDB.CH_LC_VERSION = If(targetLifeCycle Is Nothing, 0D, targetLifeCycle.VERSION)
    End Sub

#End Region

#Region "Private Methods"

    Private Sub TransferChartTypeStyles()
        ' Styles are matched on CY and VERSION of the source object, so only this version's styles
        ' are copied.
        Dim chartTypeStyles As RndvCyStyle() = Me.SourceUnitOfWork.ChartTypeStyleRepository.Read().Where(Function(x) x.CY = Me.ObjectFromSourceDB.CY AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION).ToArray()

        If chartTypeStyles IsNot Nothing AndAlso chartTypeStyles.Count > 0 Then
            For Each chartType As RndvCyStyle In chartTypeStyles
                ' The copy carries PROP_NAME, PROP_VALUE and VISUAL_CF only; the keys come next.
                Dim newChartTypeStyle As RndvCyStyle = Me.GetShallowCopy(chartType)

                ' Keys point at the new target chart type, which must already be set.
                newChartTypeStyle.CY = Me.NewTargetObjectToTransfer.CY
                newChartTypeStyle.VERSION = Me.NewTargetObjectToTransfer.VERSION

                Me.TargetUnitOfWork.ChartTypeStyleRepository.Create(newChartTypeStyle)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Leaves CY and VERSION unset for TransferChartTypeStyles to fill.
    ''' </summary>
    Private Function GetShallowCopy(ByVal aRndvCyStyle As RndvCyStyle) As RndvCyStyle
        Return New RndvCyStyle With {
            .PROP_NAME = aRndvCyStyle.PROP_NAME,
            .PROP_VALUE = aRndvCyStyle.PROP_VALUE,
            .VISUAL_CF = aRndvCyStyle.VISUAL_CF
        }
    End Function

    Private Sub TransferCyAuAssociation(ByVal aAssociatedAuTransferObject As AuTransferObject)
        ' Picks the source link rows of this chart type version that refer to the given
        ' attribute's AU.
        Dim chartTypeAttributes As List(Of RndvCyAu) = Me.ObjectFromSourceDB.RndvCyAu.Where(Function(x) x.CY = Me.ObjectFromSourceDB.CY AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU).ToList()
        For Each rndvCuAu As RndvCyAu In chartTypeAttributes
            ' Keeps -1 unchanged; otherwise uses the attribute's version in the target. For
            ' example, source 3 with the target attribute at version 5 gives 5.
            Dim auVersion As Decimal = Convert.ToDecimal(If(rndvCuAu.AU_VERSION = -1D, -1D, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
            ' The new row keeps AUSEQ and VALUE, with the chart type and AU keys switched to
            ' target values.
            Dim newRndvCuAu As New RndvCyAu With {
                .CY = Me.NewTargetObjectToTransfer.CY,
                .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                .AU_VERSION = auVersion,
                .AUSEQ = rndvCuAu.AUSEQ,
                .VALUE = rndvCuAu.VALUE
            }
            Me.TargetUnitOfWork.ChartTypeAttributesRepository.Create(newRndvCuAu)

            ' The base class's TransferLanguageEntities receives the source row and the newly
            ' created row.
            Me.TransferLanguageEntities(rndvCuAu, newRndvCuAu)
        Next
    End Sub

    Private Sub GetAssociatedAttributes()
        Dim associatedRndvAuSet As HashSet(Of RndvAu) = Me.GetSetOfAssociatedRndvAu()

        For Each rndvAu As RndvAu In associatedRndvAuSet
            Me.AssociatedAttributes.Add(New AuTransferObject(rndvAu, Me.SourceUnitOfWork, Me.TargetUnitOfWork, Me.SyncCommon, StatusModifierApi, Me.LanguageEntityTransferer))
        Next
    End Sub

    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
        ' The comparer makes link rows that resolve to equal definitions count once, so each
        ' attribute gets a single transfer object.
        Dim changingPointStSet As HashSet(Of RndvAu) = New HashSet(Of RndvAu)(New AttributeDefinitionComparer())

        For Each rndvCyAu As RndvCyAu In Me.ObjectFromSourceDB.RndvCyAu
            ' Resolves each link's definition from the source unit of work by AU and AU_VERSION.
            Dim changingPointSt As RndvAu = Me.SyncCommon.GetAttributeByAssocIdAndVersion(Me.SourceUnitOfWork, rndvCyAu.AU, rndvCyAu.AU_VERSION)
            changingPointStSet.Add(changingPointSt)
        Next

        Return changingPointStSet
    End Function

#End Region

End Class
End Namespace
