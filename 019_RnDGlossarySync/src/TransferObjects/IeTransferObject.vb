' Copies one information field definition (RndvIe) from a source unit of work into a target unit
' of work by implementing the entity-specific hooks of GenericTransferObjectWithversioning.
' GetAssociatedTransferObjects wraps the field's dependents as their own transfer objects:
' attributes, layouts, at most one parameter profile and a button select dialog task.
' TransferAssociations then writes link rows that point at the ids and versions those dependents
' produced on the target, and it throws unless collection ran first. TransferRelatedData copies
' list values, SQL text and spin settings keyed by the new target IE and VERSION. The lifecycle
' binding SC_LC/SC_LC_VERSION is checked against, and remapped to, its target counterpart.
Imports System.Globalization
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
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
Public Class IeTransferObject
    Inherits GenericTransferObjectWithversioning(Of RndvIe, RndvIeHs)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Passes the caller's DTO and all dependencies to the base class; the hooks below use them
    ''' through SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi and
    ''' LanguageEntityTransferer.
    ''' </summary>
    Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Derives the DTO from the entity: SHORT_DESC and VERSION, with type InfoFieldDefinition.
    ''' </summary>
    Public Sub New(aEntity As RndvIe, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(
            New SyncObjectDTO With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.InfoFieldDefinition, .Version = aEntity.VERSION},
            aSourceUoW,
            aTargetUoW,
            aSyncCommon,
            aStatusModifierApi,
            aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Filled in this class only by GetAssociatedAttributes, always with AuTransferObject entries;
    ''' TransferAssociations casts each one back to that type.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)

    ''' <summary>
    ''' Holds zero or one PpTransferObject, since the source field has a single RndvIePp link.
    ''' </summary>
    Protected Overridable Property AssociatedParameterProfiles As New List(Of ITransferObject)

    ''' <summary>
    ''' Holds LyTransferObject entries; its first entry is the layout used for the parameter-profile
    ''' link.
    ''' </summary>
    Protected Overridable Property AssociatedLayouts As New List(Of ITransferObject)

    ''' <summary>
    ''' Stays Nothing unless GetAssociatedTask found a button select dialog with a task id in
    ''' IEVALUE.
    ''' </summary>
    Protected Overridable Property AssociatedTask As TkTransferObject

    ''' <summary>
    ''' Guard flag raised at the end of GetAssociatedTransferObjects and checked by
    ''' TransferAssociations before any link row is written.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean = False

    ''' <summary>
    ''' Shared, so it is resolved once for the class from the lambda selecting
    ''' IHasLocalizableValue.VALUE, then handed to LanguageCreator for every list value.
    ''' </summary>
    Protected Shared Property GeneralMainValuePropertyName As String = Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)

    ''' <summary>
    ''' Companion name from the lambda selecting RndvLu.STRING_VAL, passed along with the general
    ''' name to LanguageCreator.
    ''' </summary>
    Protected Shared Property LookUpMainValuePropertyName As String = Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)

    ''' <summary>
    ''' Supplies the layout of the parameter-profile link: the first collected layout. An empty
    ''' AssociatedLayouts is logged and raised as SynchronizationException naming Layout plus this
    ''' field's IE and VERSION. GetAssociatedTransferObjects must have run before this.
    ''' </summary>
    Friend Function GetNewTargetLayoutWhenIeIsPpsg() As LyTransferObject
        Dim AssociatedLayout = AssociatedLayouts.FirstOrDefault()
        If AssociatedLayout Is Nothing Then
            Logger.Instance.[Error](String.Format("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.Layout.ToString(), ObjectFromSourceDB.IE.ToString(), ObjectFromSourceDB.VERSION.ToString(".")))
            Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.Layout.ToString(), ObjectFromSourceDB.IE.ToString(), ObjectFromSourceDB.VERSION.ToString("."))
        End If
        ' The DirectCast holds because GetAssociatedLayouts adds only LyTransferObject instances.
        Return DirectCast(AssociatedLayout, LyTransferObject)
    End Function

    ''' <summary>
    ''' Builds a detached copy of the scalar columns only. IE is not among them and is set through
    ''' SetSpecificEntityProperties, and no navigation rows are copied. IEVALUE is taken as-is and
    ''' may later be replaced by the target task id, and SC_LC/SC_LC_VERSION carry whatever the
    ''' source object holds at this point.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvIe
        Return New RndvIe With {
           .ACTIVE = ObjectFromSourceDB.ACTIVE,
           .ALIGN = ObjectFromSourceDB.ALIGN,
           .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
           .DATA_TP = ObjectFromSourceDB.DATA_TP,
           .DEF_AU_LEVEL = ObjectFromSourceDB.DEF_AU_LEVEL,
           .DEF_VAL_TP = ObjectFromSourceDB.DEF_VAL_TP,
           .DSP_LEN = ObjectFromSourceDB.DSP_LEN,
           .DSP_ROWS = ObjectFromSourceDB.DSP_ROWS,
           .DSP_TITLE = ObjectFromSourceDB.DSP_TITLE,
           .DSP_TP = ObjectFromSourceDB.DSP_TP,
           .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
           .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
           .FORMAT = ObjectFromSourceDB.FORMAT,
           .HIDDEN = ObjectFromSourceDB.HIDDEN,
           .IE_CLASS = ObjectFromSourceDB.IE_CLASS,
           .IEVALUE = ObjectFromSourceDB.IEVALUE,
           .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
           .IS_PROTECTED = ObjectFromSourceDB.IS_PROTECTED,
           .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
           .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
           .LC = ObjectFromSourceDB.LC,
           .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
           .LOG_HS = ObjectFromSourceDB.LOG_HS,
           .LOOK_UP_PTR_IE = ObjectFromSourceDB.LOOK_UP_PTR_IE,
           .MANDATORY = ObjectFromSourceDB.MANDATORY,
           .MULTI_SELECT = ObjectFromSourceDB.MULTI_SELECT,
           .POSTACTION_CF = ObjectFromSourceDB.POSTACTION_CF,
           .SC_LC = ObjectFromSourceDB.SC_LC,
           .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION,
           .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
           .SS = ObjectFromSourceDB.SS,
           .VALID_CF = ObjectFromSourceDB.VALID_CF,
           .VERSION = ObjectFromSourceDB.VERSION,
           .COMMENT_REQUIRED = ObjectFromSourceDB.COMMENT_REQUIRED,
           .RADIO_BUTTON_GROUP = ObjectFromSourceDB.RADIO_BUTTON_GROUP
       }
    End Function

    ''' <summary>
    ''' Both repository overrides read from TargetUnitOfWork, so the new definition and its history
    ''' row are written to the target database.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvIeHs)
        Get
            Return TargetUnitOfWork.InfoFieldDefinitionHistoryRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvIe)
        Get
            Return TargetUnitOfWork.InfoFieldDefinitionRepository
        End Get
    End Property

    ''' <summary>
    ''' Assigns only the IE key from the given id; VERSION and every other column stay as the
    ''' shallow copy set them.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIe, aID As Decimal)
        aTargetEntity.IE = aID
    End Sub

    ''' <summary>
    ''' Keeps the source IE as the key of the target entity.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIe, aSourceEntity As RndvIe)
        aTargetEntity.IE = aSourceEntity.IE
    End Sub

    ''' <summary>
    ''' Ties the history row to the target definition's IE and VERSION; WHAT holds the description
    ''' text of What.IeTransferred.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvIe, aTargetHistoryEntity As RndvIeHs)
        aTargetHistoryEntity.IE = aTargetEntity.IE
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.IeTransferred.GetDescription()
    End Sub

    ''' <summary>
    ''' Collection order is fixed (attributes, layouts, parameter profile, task), and the combined
    ''' list keeps that order. The method appends to the base list AssociatedTransferObjects as well
    ''' as to the per-kind lists, so calling it again would add every dependent a second time.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        GetAssociatedAttributes()
        GetAssociatedLayouts()
        GetAssociatedParameterProfile()
        GetAssociatedTask()
        AssociatedTransferObjects.AddRange(AssociatedAttributes)
        AssociatedTransferObjects.AddRange(AssociatedLayouts)
        AssociatedTransferObjects.AddRange(AssociatedParameterProfiles)
        If AssociatedTask IsNot Nothing Then
            AssociatedTransferObjects.Add(AssociatedTask)
        End If
        ' Raised only after all getters return; an exception in any getter leaves
        ' TransferAssociations blocked.
        GetAssociationsInvoked = True
        Return AssociatedTransferObjects
    End Function

    ''' <summary>
    ''' Needs NewTargetObjectToTransfer set on this object and on each dependent, since every link
    ''' row is built from their target ids and versions. The typed loop variables cast each entry to
    ''' its transfer object type. The parameter-profile link is written between the attribute and
    ''' layout links.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        If Not GetAssociationsInvoked Then
            Logger.Instance.[Error]("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If
        For Each associatedAttribute As AuTransferObject In AssociatedAttributes
            TransferIeAuAssociation(associatedAttribute)
        Next
        For Each associatedParameterProfile As PpTransferObject In AssociatedParameterProfiles
            TransferIePpAssociation(associatedParameterProfile)
        Next
        For Each associatedLayout As LyTransferObject In AssociatedLayouts
            TransferIeLyAssociation(associatedLayout)
        Next
        ' This runs after the other associations and, for a button select dialog, overwrites the
        ' task id in IEVALUE that was copied from the source.
        TransferIeTkAssociation()
    End Sub

    ''' <summary>
    ''' Each step reads this field's source rows by IE and VERSION and writes copies keyed by the
    ''' new target IE and VERSION, in the order list values, SQL text, spin settings.
    ''' </summary>
    Protected Overrides Sub TransferRelatedData()
        TransferIeList()
        TransferIeSql()
        TransferIeSpin()
    End Sub

    ''' <summary>
    ''' Access rights of exactly this IE and VERSION become EventDetails; with none, EventDetails is
    ''' an empty array and never Nothing.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(ByVal aSourceEntity As RndvIe)
        Dim accessRights = SourceUnitOfWork.InfoFieldDefinitionAccessRights.Read().Where(Function(x) x.IE = aSourceEntity.IE AndAlso x.VERSION = aSourceEntity.VERSION)
        Dim lAccessRights As New List(Of CustomKeyValuePair(Of String, Object))
        ' Count executes the query against the source database.
        If ((Not accessRights Is Nothing) AndAlso (accessRights.Count > 0)) Then
            lAccessRights = GetAccessRightsFromList(accessRights)
        End If
        EventDetails = lAccessRights.ToArray
    End Sub

    ''' <summary>
    ''' Adopts the target entity of another IeTransferObject; any other type makes DirectCast throw
    ''' InvalidCastException.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = DirectCast(aTransferObject, IeTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' This method compares binding (lifecycle short description) defined on the source entity, it will search through the target repository
    ''' for a lifecycle with corresponding short description. If it exists, it will map it to short description of
    ''' this entity. If it does not exist either by short description or by the version,
    ''' execution is aborted since the (mandatory) binding can not be mapped to the target database.
    ''' </summary>
    ''' <exception cref="SynchronizationException">When trying to map the (mandatory) binding that does not exist on the target repository.</exception>
    Protected Overrides Sub OperationalLifecycleExists()
        If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
            ' The lifecycle name for the message comes from the source repository, because at this
            ' point the target is known to lack a counterpart.
            Dim sourceLife = SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
            Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {sourceLife.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {sourceLife.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
        End If
    End Sub

    ''' <summary>
    ''' Nullable binding has its own short description and version, which are the same as binding on Life-cycle table.
    ''' If its short description is a valid one, meaning that nullable binding is defined, method loads corresponding Life-cycle entity from the target database.
    ''' If corresponding Life-cycle exists on the target database, we are setting (nullable) binding on Life-cycle POCO entity
    ''' to short description and version of the corresponding Life-cycle from the target database. These will be used to resolve
    ''' binding when object is transferred.
    ''' </summary>
    ''' <param name="aObjectFromSourceDB"></param>
    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvIe)
        ' Example: SC_LC 12 version 3 whose target counterpart is LC 40 version 1 is rewritten to
        ' 40 and 1. When SyncCommon resolves nothing, both are set to 0. ByRef means the caller's
        ' entity itself is changed.
        Dim targetLifeCycle As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)

        aObjectFromSourceDB.SC_LC = If(targetLifeCycle IsNot Nothing, targetLifeCycle.LC, 0)
        aObjectFromSourceDB.SC_LC_VERSION = If(targetLifeCycle IsNot Nothing, targetLifeCycle.VERSION, 0)
    End Sub

    ''' <summary>
    ''' Wraps each distinct attribute in an AuTransferObject. Two link rows that
    ''' AttributeDefinitionComparer treats as equal give one transfer object, while
    ''' TransferIeAuAssociation still copies both rows.
    ''' </summary>
    Private Sub GetAssociatedAttributes()
        Dim associatedRndvAus = GetSetOfAssociatedRndvAu()

        For Each au In associatedRndvAus
            AssociatedAttributes.Add(New AuTransferObject(au, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' Wraps each layout of the deduplicated set, including the parameter profile's layout, in a
    ''' LyTransferObject.
    ''' </summary>
    Private Sub GetAssociatedLayouts()
        Dim associatedRndvLys = GetSetOfAssociatedRndvLy()

        For Each ly In associatedRndvLys
            AssociatedLayouts.Add(New LyTransferObject(ly, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' Adds a PpTransferObject only when the field has a parameter-profile link, looking the
    ''' profile up by that link's PP and PP_VERSION.
    ''' </summary>
    Private Sub GetAssociatedParameterProfile()
        If ObjectFromSourceDB.RndvIePp IsNot Nothing Then
            Dim pp As RndvPp = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, ObjectFromSourceDB.RndvIePp.PP, ObjectFromSourceDB.RndvIePp.PP_VERSION)
            AssociatedParameterProfiles.Add(New PpTransferObject(pp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        End If
    End Sub

    Private Sub GetAssociatedTask()
        ' The Post Action CF may contain more than the Button Select Dialog name, therefore the custom function resolver
        ' is used to obtain only the Button Select Dialog Custom Function.
        If SourceUnitOfWork.Session.CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.IButtonSelectDialogFunction)(ObjectFromSourceDB.POSTACTION_CF) IsNot Nothing AndAlso Not String.IsNullOrEmpty(ObjectFromSourceDB.IEVALUE) Then
            ' Button select dialog does not have any versions (it is tied to the .net dlls). That is why we are searching for
            ' Task version -1.
            Dim task = SyncCommon.GetTaskByAssocIdAndVersion(SourceUnitOfWork, CInt(ObjectFromSourceDB.IEVALUE), -1)
            ' IEVALUE is read with CInt, so "57" looks up task 57, version -1, and text that
            ' cannot convert throws InvalidCastException.
            AssociatedTask = New TkTransferObject(task, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
        End If
    End Sub

    ''' <summary>
    ''' This method will return set of associated Layouts without the duplicated ones (duplication is defined and filtered out using specific
    ''' layout definition comparer).
    ''' </summary>
    ''' <returns>Set of associations (IE_LY, IE_PP).</returns>
    Private Function GetSetOfAssociatedRndvLy() As HashSet(Of RndvLy)
        ' Resolves the layout links first, then the parameter profile's layout when both its LY
        ' and LY_VERSION are set.
        Dim ldHashSet As New HashSet(Of RndvLy)(New LayoutDefinitionComparer)
        For Each association In ObjectFromSourceDB.RndvIeLy
            Dim associatedLayout = SyncCommon.GetLayoutByAssocIdAndVersion(SourceUnitOfWork, association.LY, association.LY_VERSION)
            ldHashSet.Add(associatedLayout)
        Next
        If ObjectFromSourceDB.RndvIePp IsNot Nothing AndAlso ObjectFromSourceDB.RndvIePp.LY.HasValue AndAlso ObjectFromSourceDB.RndvIePp.LY_VERSION.HasValue Then
            Dim associatedLayout = SyncCommon.GetLayoutByAssocIdAndVersion(SourceUnitOfWork, ObjectFromSourceDB.RndvIePp.LY.Value, ObjectFromSourceDB.RndvIePp.LY_VERSION.Value)
            ldHashSet.Add(associatedLayout)
        End If
        Return ldHashSet
    End Function

    ''' <summary>
    ''' Resolves every attribute link through SyncCommon by AU and AU_VERSION;
    ''' AttributeDefinitionComparer keeps one entry per equal attribute.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
        Dim ldHashSet As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
        For Each association In ObjectFromSourceDB.RndvIeAu
            Dim associatedAttribute = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, association.AU, association.AU_VERSION)
            ldHashSet.Add(associatedAttribute)
        Next
        Return ldHashSet
    End Function

    ''' <summary>
    ''' Copies every source link row whose AU matches the dependent's source AU, so rows for one
    ''' attribute with different AUSEQ are all recreated, each with its AUSEQ and VALUE.
    ''' </summary>
    Private Sub TransferIeAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
        Dim associations = ObjectFromSourceDB.RndvIeAu.Where(Function(x) x.IE = ObjectFromSourceDB.IE AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU).ToList()

        ' Foreach association in IDD source database
        For Each association In associations
            ' -1 stays -1, and any other source AU_VERSION becomes the version of the attribute
            ' created on the target, so 2 becomes 5 when that attribute is version 5. IIf
            ' evaluates both branches, so the dependent's NewTargetObjectToTransfer must be set
            ' even for -1 rows.
            Dim associationVersion = Convert.ToDecimal(IIf(association.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
            ' IE_AU Table
            Dim ieAu As New RndvIeAu With {
                .IE = Me.NewTargetObjectToTransfer.IE,
                .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                .AU_VERSION = associationVersion,
                .AUSEQ = association.AUSEQ,
                .VALUE = association.VALUE
            }
            TargetUnitOfWork.InfoFieldAttributesRepository.Create(ieAu)
            ' The row is created first, then its language entities are copied from the source link
            ' row.
            TransferLanguageEntities(association, ieAu)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same row matching and -1 version rule as the attribute links, keyed on LY.
    ''' IS_DEFAULT is copied, and no language entities are transferred.
    ''' </summary>
    Private Sub TransferIeLyAssociation(aAssociatedLyTransferObject As LyTransferObject)
        Dim associations = ObjectFromSourceDB.RndvIeLy.Where(Function(x) x.IE = ObjectFromSourceDB.IE AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.LY = aAssociatedLyTransferObject.ObjectFromSourceDB.LY).ToList()

        ' Foreach association in IDD source database
        For Each association In associations
            Dim associationVersion = Convert.ToDecimal(IIf(association.LY_VERSION = -1, -1, aAssociatedLyTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
            Dim ieLy As New RndvIeLy With {
                .IE = Me.NewTargetObjectToTransfer.IE,
                .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                .LY = aAssociatedLyTransferObject.NewTargetObjectToTransfer.LY,
                .LY_VERSION = associationVersion,
                .IS_DEFAULT = association.IS_DEFAULT
            }
            TargetUnitOfWork.InfoFieldLayoutRepository.Create(ieLy)
        Next
    End Sub

    ''' <summary>
    ''' Maps the IEVALUE of the new target IE to the id of the associated task on the target database;
    ''' without an associated task, the default value copied from the source stays.
    ''' </summary>
    ''' <remarks>NOT actually transferring - just mapping</remarks>
    Private Sub TransferIeTkAssociation()
        ' Writes the TK of the task created on the target into IEVALUE as text.
        If AssociatedTask IsNot Nothing Then
            NewTargetObjectToTransfer.IEVALUE = AssociatedTask.NewTargetObjectToTransfer.TK.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Builds this field's single parameter-profile link. The source link must have LY_VERSION,
    ''' since .Value is read, and at least one layout must have been collected, otherwise
    ''' GetNewTargetLayoutWhenIeIsPpsg throws.
    ''' </summary>
    Private Sub TransferIePpAssociation(aAssociatedPpTransferObject As PpTransferObject)
        Dim sourceIeAndPpAssociation = ObjectFromSourceDB.RndvIePp
        Dim associatedTargetLayout = GetNewTargetLayoutWhenIeIsPpsg()
        Dim associationVersion = Convert.ToDecimal(IIf(sourceIeAndPpAssociation.PP_VERSION = -1, -1, aAssociatedPpTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
        ' Both versions follow the -1 rule: -1 stays, otherwise the target version of the profile
        ' or of the layout is used.
        Dim associationVersionLy = Convert.ToDecimal(IIf(sourceIeAndPpAssociation.LY_VERSION.Value = -1, -1, associatedTargetLayout.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)

        ' This link stores the field's version in IE_VERSION, while the attribute and layout links
        ' use VERSION.
        Dim ieAndPpAssociation As New RndvIePp With {
            .IE = Me.NewTargetObjectToTransfer.IE,
            .IE_VERSION = Me.NewTargetObjectToTransfer.VERSION,
            .PP = aAssociatedPpTransferObject.NewTargetObjectToTransfer.PP,
            .PP_VERSION = associationVersion,
            .LY = associatedTargetLayout.NewTargetObjectToTransfer.LY,
            .LY_VERSION = associationVersionLy
        }
        TargetUnitOfWork.InfoFieldParameterProfileRepository.Create(ieAndPpAssociation)
    End Sub

    ''' <summary>
    ''' List values are read from the source repository for this IE and VERSION, not from a
    ''' navigation property.
    ''' </summary>
    Private Sub TransferIeList()
        Dim entityType As Type = GetType(RndvIeList)
        Dim ieLists = SourceUnitOfWork.InfoFieldDefinitionListTypeRepository.Read().
                Where(Function(x) x.IE = ObjectFromSourceDB.IE AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray()

        If ieLists IsNot Nothing AndAlso ieLists.Count() > 0 Then
            For Each ieList In ieLists
                Dim targetIeList As New RndvIeList With {
                           .IE = Me.NewTargetObjectToTransfer.IE,
                           .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                           .SEQ = ieList.SEQ,
                           .VALUE = ieList.VALUE
                       }

                ' LanguageCreator returns a property found by reflection. It receives VALUE on the
                ' new row before the row is created and its language entities are copied.
                Dim localizableProperty = LanguageCreator.GetDefaultLanguageProperty(entityType, GeneralMainValuePropertyName, LookUpMainValuePropertyName)
                localizableProperty.SetValue(targetIeList, ieList.VALUE)

                TargetUnitOfWork.InfoFieldDefinitionListTypeRepository.Create(targetIeList)
                TransferLanguageEntities(ieList, targetIeList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Takes at most one SQL row, from the RndvIeSql navigation; nothing is written when it is
    ''' absent.
    ''' </summary>
    Private Sub TransferIeSql()
        If ObjectFromSourceDB.RndvIeSql IsNot Nothing Then
            Dim sourceIeSql = ObjectFromSourceDB.RndvIeSql
            Dim targetIeSql As New RndvIeSql With {
                .IE = Me.NewTargetObjectToTransfer.IE,
                .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                .SQLTEXT = sourceIeSql.SQLTEXT
            }
            TargetUnitOfWork.InfoFieldDefinitionSqlTypeRepository.Create(targetIeSql)
        End If
    End Sub

    ''' <summary>
    ''' Takes the first spin row for this IE and VERSION and copies the increment, the circular flag
    ''' and both bounds with their value types and levels.
    ''' </summary>
    Private Sub TransferIeSpin()
        Dim ieSpin = SourceUnitOfWork.InfoFieldDefinitionSpinTypeRepository.Read().
                Where(Function(x) x.IE = ObjectFromSourceDB.IE AndAlso x.VERSION = ObjectFromSourceDB.VERSION).FirstOrDefault()
        If ieSpin IsNot Nothing Then
            Dim targetIeSpin As New RndvIeSpin With {
                .IE = Me.NewTargetObjectToTransfer.IE,
                .VERSION = Me.NewTargetObjectToTransfer.VERSION,
                .CIRCULAR = ieSpin.CIRCULAR,
                .INCR = ieSpin.INCR,
                .LOW_VAL_TP = ieSpin.LOW_VAL_TP,
                .LOW_VAL = ieSpin.LOW_VAL,
                .LOW_AU_LEVEL = ieSpin.LOW_AU_LEVEL,
                .HIGH_VAL_TP = ieSpin.HIGH_VAL_TP,
                .HIGH_VAL = ieSpin.HIGH_VAL,
                .HIGH_AU_LEVEL = ieSpin.HIGH_AU_LEVEL
                }
            TargetUnitOfWork.InfoFieldDefinitionSpinTypeRepository.Create(targetIeSpin)
        End If
    End Sub

End Class
End Namespace
