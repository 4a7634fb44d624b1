' Transfers one information field definition (RndvIe) from a source unit of work into a target
' unit of work by supplying the entity-specific hooks of a generic versioned transfer base class.
' GetAssociatedTransferObjects gathers the field's dependents as their own transfer objects:
' attributes, layouts, at most one parameter profile and a button select dialog task.
' TransferAssociations then recreates the field's link rows so they point at the ids and versions
' those dependents received on the target. It throws unless collection ran first.
' TransferRelatedData copies list values, SQL text and spin settings keyed by the new target IE
' and VERSION, and the lifecycle binding SC_LC/SC_LC_VERSION is checked and remapped to its target
' counterpart.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Session
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.CustomFunctionTypes
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.Interfaces.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.Repo.Interfaces

Namespace TransferObjects
Public Class IeTransferObject
    Inherits GenericTransferObjectWithversioning(Of RndvIe, RndvIeHs)

    ''' <summary>
    ''' Hands the caller's DTO and every dependency to the base class; the hooks below read them
    ''' back through SourceUnitOfWork, TargetUnitOfWork, SyncCommon and LanguageEntityTransferer.
    ''' </summary>
    Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

    ''' <summary>
    ''' Builds the DTO from the entity itself, using SHORT_DESC and VERSION and typing it as an
    ''' information field definition.
    ''' </summary>
    Public Sub New(aEntity As RndvIe, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.InformationFieldDefinition, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' In this class only GetAssociatedAttributes fills this list, always with AuTransferObject
    ''' instances; TransferAssociations casts each entry back to that type.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds zero or one PpTransferObject, because the source field has a single RndvIePp link.
    ''' </summary>
    Protected Overridable Property AssociatedParameterProfiles As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds LyTransferObject entries; the first entry also supplies the layout of the
    ''' parameter-profile link.
    ''' </summary>
    Protected Overridable Property AssociatedLayouts As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Set only when POSTACTION_CF resolves to a button select dialog and IEVALUE has text;
    ''' TransferIeTkAssociation treats Nothing as having no task.
    ''' </summary>
    Protected Overridable Property AssociatedTask As TkTransferObject
    ''' <summary>
    ''' Raised at the end of GetAssociatedTransferObjects; TransferAssociations throws while it is
    ''' still False.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean = False

    ''' <summary>
    ''' Shared, so the name is resolved once for the class from the lambda selecting
    ''' IHasLocalizableValue.VALUE; TransferIeList passes it to LanguageCreator for each list value.
    ''' </summary>
    Protected Shared Property GeneralMainValuePropertyName As String = RnD.Common.Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)

    ''' <summary>
    ''' Companion name resolved from the lambda selecting RndvLu.STRING_VAL, passed together with
    ''' the general name to LanguageCreator.
    ''' </summary>
    Protected Shared Property LookUpMainValuePropertyName As String = RnD.Common.Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)

    ''' <summary>
    ''' Returns the first collected layout transfer object, which TransferIePpAssociation uses as
    ''' the layout of the parameter-profile link. When AssociatedLayouts is empty, it logs and
    ''' throws SynchronizationException naming Layout and this field's IE and VERSION. It depends on
    ''' GetAssociatedTransferObjects having filled the list.
    ''' </summary>
    Friend Function GetNewTargetLayoutWhenIeIsPpsg() As LyTransferObject
        Dim lRndvPp = AssociatedLayouts.FirstOrDefault()
        If lRndvPp Is Nothing Then
            Logger.Instance.Error($"Association of type ""{ObjectType.Layout.ToString}"" with id ""{ObjectFromSourceDB.IE.ToString}"" and version ""{ObjectFromSourceDB.VERSION.ToString(".")}"" not found")
            Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.Layout.ToString, ObjectFromSourceDB.IE.ToString, ObjectFromSourceDB.VERSION.ToString("."))
        End If
        Return lRndvPp
    End Function

    ''' <summary>
    ''' Copies only the scalar columns into a detached RndvIe. IE is not among them and is set
    ''' through SetSpecificEntityProperties, and navigation rows are recreated later by
    ''' TransferAssociations and TransferRelatedData. IEVALUE is copied verbatim here and is
    ''' replaced afterwards by TransferIeTkAssociation.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvIe
        Return New RndvIe() With {.ACTIVE = ObjectFromSourceDB.ACTIVE,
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
    ''' Both repository overrides point at TargetUnitOfWork, so the new definition and its history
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
    ''' Assigns only the IE key from the supplied id; VERSION and all other columns stay as the
    ''' shallow copy set them.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIe, aID As Decimal)
        aTargetEntity.IE = aID
    End Sub

    ''' <summary>
    ''' Overload that keeps the source IE as the key of the target entity.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvIe, aSourceEntity As RndvIe)
        aTargetEntity.IE = aSourceEntity.IE
    End Sub

    ''' <summary>
    ''' Ties the history row to the target definition's IE and VERSION and records the description
    ''' text of the enum value as WHAT.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvIe, aTargetHistoryEntity As RndvIeHs)
        aTargetHistoryEntity.IE = aTargetEntity.IE
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.InformationFieldDefinitionCopied.GetDescription()
    End Sub

    ''' <summary>
    ''' Collects dependents in a fixed order (attributes, layouts, parameter profile, task) and
    ''' appends them in that order to the base list AssociatedTransferObjects. Each call appends
    ''' again to both the per-kind lists and the combined list, so a second call would list every
    ''' dependent twice.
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
        ' The flag is raised only after every getter has returned, so an exception in any of them
        ' leaves TransferAssociations blocked.
        GetAssociationsInvoked = True
        Return AssociatedTransferObjects
    End Function

    ''' <summary>
    ''' Every link row is built from NewTargetObjectToTransfer of this object and of the dependent,
    ''' so both must already be set. The typed loop variables cast each list entry to its transfer
    ''' object type. The parameter-profile link is written after the attribute links and before the
    ''' layout links.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        If Not GetAssociationsInvoked Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")
            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If
        For Each lAuTransferObject As AuTransferObject In AssociatedAttributes
            TransferIeAuAssociation(lAuTransferObject)
        Next
        For Each lPpTransferObject As PpTransferObject In AssociatedParameterProfiles
            TransferIePpAssociation(lPpTransferObject)
        Next
        For Each lLyTransferObject As LyTransferObject In AssociatedLayouts
            TransferIeLyAssociation(lLyTransferObject)
        Next
        ' Runs last and replaces IEVALUE on the new target with the target task id, or with
        ' Nothing when no task was collected.
        TransferIeTkAssociation()
    End Sub

    ''' <summary>
    ''' Copies rows that belong to this field alone, in the order list values, SQL text, spin
    ''' settings, each keyed by the new target IE and VERSION.
    ''' </summary>
    Protected Overrides Sub TransferRelatedData()
        TransferIeList()
        TransferIeSql()
        TransferIeSpin()
    End Sub

    ''' <summary>
    ''' Access rights matching exactly this IE and VERSION become EventDetails; when there are none,
    ''' EventDetails is an empty array rather than Nothing. Count runs the query against the source.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(aSourceEntity As RndvIe)
        Dim lAccessRightsList As New List(Of CustomKeyValuePair(Of String, Object))
        Dim lAccessRights As IQueryable(Of RndvIeAc) = SourceUnitOfWork.InfoFieldDefinitionAccessRights.Read().Where(Function(x) x.IE = aSourceEntity.IE AndAlso x.VERSION = aSourceEntity.VERSION)
        If lAccessRights IsNot Nothing AndAlso lAccessRights.Count > 0 Then
            lAccessRightsList = GetAccessRightsFromList(lAccessRights)
        End If
        EventDetails = lAccessRightsList.ToArray()
    End Sub

    ''' <summary>
    ''' Adopts the target entity of another IeTransferObject; passing any other type makes
    ''' DirectCast throw InvalidCastException.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = DirectCast(aTransferObject, IeTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' Aborts the transfer when SyncCommon reports that the SC_LC/SC_LC_VERSION lifecycle has no
    ''' counterpart on the target. The lifecycle name for the message is read from the source
    ''' repository, because the target lacks it.
    ''' </summary>
    Protected Overrides Sub OperationalLifecycleExists()
        If (Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION)) Then
            Dim lTargetLc As RndvLc = SourceUnitOfWork.LifeCycleRepository.Read().FirstOrDefault(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value)
            Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lTargetLc.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lTargetLc.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
        End If
    End Sub

    ''' <summary>
    ''' Changes the caller's entity in place (ByRef) to the target lifecycle resolved by SyncCommon.
    ''' For example, SC_LC 12 version 3 resolving to target LC 40 version 1 becomes 40 and 1. When
    ''' nothing resolves, both are set to 0.
    ''' </summary>
    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvIe)
        Dim lTargetLc As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)

        aObjectFromSourceDB.SC_LC = If(lTargetLc IsNot Nothing, lTargetLc.LC, 0)
        aObjectFromSourceDB.SC_LC_VERSION = If(lTargetLc IsNot Nothing, lTargetLc.VERSION, 0)
    End Sub

    ''' <summary>
    ''' Creates one AuTransferObject per distinct attribute; link rows that resolve to attributes
    ''' AttributeDefinitionComparer treats as equal yield a single transfer object.
    ''' </summary>
    Private Sub GetAssociatedAttributes()
        Dim lRndvAusSet As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()
        For Each lAttribute As RndvAu In lRndvAusSet
            AssociatedAttributes.Add(New AuTransferObject(lAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' Same pattern for layouts; the set merges the field's own layout links with the layout
    ''' referenced by its parameter-profile link.
    ''' </summary>
    Private Sub GetAssociatedLayouts()
        Dim lRndvLysSet As HashSet(Of RndvLy) = GetSetOfAssociatedRndvLy()
        For Each lLayout As RndvLy In lRndvLysSet
            AssociatedLayouts.Add(New LyTransferObject(lLayout, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' Adds a PpTransferObject only when the field has a parameter-profile link, looking the
    ''' profile up by that link's PP and PP_VERSION.
    ''' </summary>
    Private Sub GetAssociatedParameterProfile()
        If ObjectFromSourceDB.RndvIePp IsNot Nothing Then
            Dim lParameterProfile As RndvPp = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, ObjectFromSourceDB.RndvIePp.PP, ObjectFromSourceDB.RndvIePp.PP_VERSION)
            AssociatedParameterProfiles.Add(New PpTransferObject(lParameterProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        End If
    End Sub

    ''' <summary>
    ''' Attaches a task only when POSTACTION_CF resolves to a button select dialog custom function
    ''' and IEVALUE holds text. IEVALUE is read as the task id via CInt and looked up with version
    ''' -1, so IEVALUE "57" yields task 57, version -1. Text that CInt cannot convert throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub GetAssociatedTask()
        Dim lButtonSelectDialogCustomFunctionType As IButtonSelectDialogFunction = SourceUnitOfWork.Session.CustomFunctionResolver.GetCustomFunction(Of IButtonSelectDialogFunction)(ObjectFromSourceDB.POSTACTION_CF)
        If Not lButtonSelectDialogCustomFunctionType Is Nothing AndAlso Not String.IsNullOrEmpty(ObjectFromSourceDB.IEVALUE) Then
            Dim lTask As RndvTk = SyncCommon.GetTaskByAssocIdAndVersion(SourceUnitOfWork, CInt(ObjectFromSourceDB.IEVALUE), -1)
            AssociatedTask = New TkTransferObject(lTask, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer)
        End If
    End Sub

    ''' <summary>
    ''' Adds the layout of every layout link, then the parameter profile's layout when both its LY
    ''' and LY_VERSION are set; LayoutDefinitionComparer drops duplicates, so a layout linked both
    ''' ways appears once.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvLy() As HashSet(Of RndvLy)
        Dim lSet As HashSet(Of RndvLy) = New HashSet(Of RndvLy)(New LayoutDefinitionComparer())
        For Each lRndvIeLy As RndvIeLy In ObjectFromSourceDB.RndvIeLy
            Dim lRndvLy As RndvLy = SyncCommon.GetLayoutByAssocIdAndVersion(SourceUnitOfWork, lRndvIeLy.LY, lRndvIeLy.LY_VERSION)
            lSet.Add(lRndvLy)
        Next
        If ObjectFromSourceDB.RndvIePp IsNot Nothing AndAlso ObjectFromSourceDB.RndvIePp.LY.HasValue AndAlso ObjectFromSourceDB.RndvIePp.LY_VERSION.HasValue Then
            Dim lRndvLy As RndvLy = SyncCommon.GetLayoutByAssocIdAndVersion(SourceUnitOfWork, ObjectFromSourceDB.RndvIePp.LY.Value, ObjectFromSourceDB.RndvIePp.LY_VERSION.Value)
            lSet.Add(lRndvLy)
        End If
        Return lSet
    End Function

    ''' <summary>
    ''' Resolves each attribute link through SyncCommon by AU and AU_VERSION;
    ''' AttributeDefinitionComparer keeps one entry per equal attribute.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
        Dim lSet As HashSet(Of RndvAu) = New HashSet(Of RndvAu)(New AttributeDefinitionComparer())
        For Each lRndvIeAu As RndvIeAu In ObjectFromSourceDB.RndvIeAu
            Dim lRndvAu As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, lRndvIeAu.AU, lRndvIeAu.AU_VERSION)
            lSet.Add(lRndvAu)
        Next
        Return lSet
    End Function

    ''' <summary>
    ''' Recreates every source link row of this field whose AU equals the dependent's source AU, so
    ''' several rows for one attribute with different AUSEQ are all copied. AUSEQ and VALUE are
    ''' carried over unchanged.
    ''' </summary>
    Private Sub TransferIeAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
        Dim lAssociations As List(Of RndvIeAu) = ObjectFromSourceDB.RndvIeAu.Where(Function(x) x.IE = Me.ObjectFromSourceDB.IE AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU).ToList()
        For Each lIeAu As RndvIeAu In lAssociations
            ' A source AU_VERSION of -1 stays -1, and any other value becomes the target
            ' attribute's version, so 2 becomes 5 when the target attribute is version 5. IIf
            ' evaluates both branches, so the dependent's NewTargetObjectToTransfer must be set
            ' even for -1 rows, and its Object result is converted back to Decimal.
            Dim lVersion As Decimal = Convert.ToDecimal(IIf(lIeAu.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
            Dim lAssociatedAu As RndvIeAu = New RndvIeAu With {.IE = Me.NewTargetObjectToTransfer.IE, .VERSION = Me.NewTargetObjectToTransfer.VERSION, .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU, .AU_VERSION = lVersion,
                    .AUSEQ = lIeAu.AUSEQ, .VALUE = lIeAu.VALUE
            }
            ' The target row is created first, then its language entities are copied from the
            ' matching source link row.
            TargetUnitOfWork.InfoFieldAttributesRepository.Create(lAssociatedAu)
            TransferLanguageEntities(lIeAu, lAssociatedAu)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same row matching and -1 version rule as the attribute links, keyed on LY.
    ''' IS_DEFAULT is copied, and no language entities are transferred for layout links.
    ''' </summary>
    Private Sub TransferIeLyAssociation(aAssociatedLyTransferObject As LyTransferObject)
        Dim lAssociations As List(Of RndvIeLy) = ObjectFromSourceDB.RndvIeLy.Where(Function(x) x.IE = Me.ObjectFromSourceDB.IE AndAlso x.VERSION = Me.ObjectFromSourceDB.VERSION AndAlso x.LY = aAssociatedLyTransferObject.ObjectFromSourceDB.LY).ToList()
        For Each lIeLy As RndvIeLy In lAssociations
            Dim lVersion As Decimal = Convert.ToDecimal(IIf(lIeLy.LY_VERSION = -1, -1, aAssociatedLyTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
            Dim lAssociatedLy As RndvIeLy = New RndvIeLy With {.IE = Me.NewTargetObjectToTransfer.IE, .VERSION = Me.NewTargetObjectToTransfer.VERSION, .LY = aAssociatedLyTransferObject.NewTargetObjectToTransfer.LY, .LY_VERSION = lVersion,
                    .IS_DEFAULT = lIeLy.IS_DEFAULT
            }
            TargetUnitOfWork.InfoFieldLayoutRepository.Create(lAssociatedLy)
        Next
    End Sub

    ''' <summary>
    ''' Without a collected task, IEVALUE on the new target is cleared, so a source IEVALUE is not
    ''' kept; otherwise it becomes the target task's TK as text.
    ''' </summary>
    Private Sub TransferIeTkAssociation()
        If AssociatedTask IsNot Nothing Then
            NewTargetObjectToTransfer.IEVALUE = AssociatedTask.NewTargetObjectToTransfer.TK.ToString
        Else
            NewTargetObjectToTransfer.IEVALUE = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes this field's single parameter-profile link. Both versions follow the -1 rule: -1
    ''' stays, otherwise the target version of the profile or of the layout is used. The source link
    ''' must have LY_VERSION because .Value is read, and at least one layout must have been
    ''' collected.
    ''' </summary>
    Private Sub TransferIePpAssociation(aAssociatedPpTransferObject As PpTransferObject)
        Dim lIePp = ObjectFromSourceDB.RndvIePp
        Dim newTargetLayoutWhenIeIsPpsg As LyTransferObject = GetNewTargetLayoutWhenIeIsPpsg()
        Dim lVersion As Decimal = Convert.ToDecimal(IIf(lIePp.PP_VERSION = -1, -1, aAssociatedPpTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
        Dim lLyVersion As Decimal = Convert.ToDecimal(IIf(lIePp.LY_VERSION.Value = -1, -1, newTargetLayoutWhenIeIsPpsg.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
        ' This link stores the field's version in IE_VERSION, whereas the attribute and layout
        ' links use VERSION.
        Dim lAssociatedPp As RndvIePp = New RndvIePp() With {.IE = Me.NewTargetObjectToTransfer.IE,
                                                             .IE_VERSION = Me.NewTargetObjectToTransfer.VERSION,
                                                             .PP = aAssociatedPpTransferObject.NewTargetObjectToTransfer.PP,
                                                             .PP_VERSION = lVersion,
                                                             .LY = newTargetLayoutWhenIeIsPpsg.NewTargetObjectToTransfer.LY,
                                                             .LY_VERSION = lLyVersion
                                                        }
        TargetUnitOfWork.InfoFieldParameterProfileRepository.Create(lAssociatedPp)
    End Sub

    ''' <summary>
    ''' Reads list values for this IE and VERSION straight from the source repository, not from a
    ''' navigation property, and recreates each one with its SEQ and VALUE. The default-language
    ''' property picked by LanguageCreator also receives VALUE through reflection before the row is
    ''' created. The row's language entities are copied after it is created.
    ''' </summary>
    Private Sub TransferIeList()
        Dim lType As Type = GetType(RndvIeList)
        Dim lRndvIeLists = SourceUnitOfWork.InfoFieldDefinitionListTypeRepository.Read().Where(Function(x) x.IE = ObjectFromSourceDB.IE AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray()
        If lRndvIeLists IsNot Nothing AndAlso lRndvIeLists.Count > 0 Then
            For Each lRndvIeList As RndvIeList In lRndvIeLists
                Dim lNewIeList As RndvIeList = New RndvIeList() With {.IE = Me.NewTargetObjectToTransfer.IE, .VERSION = Me.NewTargetObjectToTransfer.VERSION, .SEQ = lRndvIeList.SEQ, .VALUE = lRndvIeList.VALUE}
                LanguageCreator.GetDefaultLanguageProperty(lType, GeneralMainValuePropertyName, LookUpMainValuePropertyName).SetValue(lNewIeList, lRndvIeList.VALUE)
                TargetUnitOfWork.InfoFieldDefinitionListTypeRepository.Create(lNewIeList)
                TransferLanguageEntities(lRndvIeList, lNewIeList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Takes the SQL text from the single RndvIeSql navigation and writes nothing when it is
    ''' absent.
    ''' </summary>
    Private Sub TransferIeSql()
        If ObjectFromSourceDB.RndvIeSql IsNot Nothing Then
            Dim lNewRndvIeSql As RndvIeSql = New RndvIeSql() With {.IE = Me.NewTargetObjectToTransfer.IE, .VERSION = Me.NewTargetObjectToTransfer.VERSION, .SQLTEXT = Me.ObjectFromSourceDB.RndvIeSql.SQLTEXT}
            TargetUnitOfWork.InfoFieldDefinitionSqlTypeRepository.Create(lNewRndvIeSql)
        End If
    End Sub

    ''' <summary>
    ''' Takes the first spin row for this IE and VERSION from the source repository and copies the
    ''' increment, the circular flag and both bounds with their value types and levels.
    ''' </summary>
    Private Sub TransferIeSpin()
        Dim lRndvIeSpin = SourceUnitOfWork.InfoFieldDefinitionSpinTypeRepository.Read().FirstOrDefault(Function(x) x.IE = ObjectFromSourceDB.IE AndAlso x.VERSION = ObjectFromSourceDB.VERSION)
        If lRndvIeSpin IsNot Nothing Then
            Dim lNewRndvIeSpin As RndvIeSpin = New RndvIeSpin() With {.IE = Me.NewTargetObjectToTransfer.IE, .VERSION = Me.NewTargetObjectToTransfer.VERSION, .CIRCULAR = lRndvIeSpin.CIRCULAR, .INCR = lRndvIeSpin.INCR,
                    .LOW_VAL_TP = lRndvIeSpin.LOW_VAL_TP, .LOW_VAL = lRndvIeSpin.LOW_VAL, .LOW_AU_LEVEL = lRndvIeSpin.LOW_AU_LEVEL, .HIGH_VAL_TP = lRndvIeSpin.HIGH_VAL_TP,
                    .HIGH_VAL = lRndvIeSpin.HIGH_VAL, .HIGH_AU_LEVEL = lRndvIeSpin.HIGH_AU_LEVEL
            }
            TargetUnitOfWork.InfoFieldDefinitionSpinTypeRepository.Create(lNewRndvIeSpin)
        End If
    End Sub

End Class
End Namespace
