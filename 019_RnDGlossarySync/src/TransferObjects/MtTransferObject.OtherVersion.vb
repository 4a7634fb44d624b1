' Copies one method definition (RndvMt) and its dependent rows from a source unit of work into a
' target unit of work. GetAssociatedTransferObjects first builds transfer objects for the
' attributes, equipment types, parameter profiles, parameters, nested methods and components the
' method refers to. TransferAssociations then writes the link rows using the target ids those
' objects carry, and TransferRelatedData copies the method cells with their lists, spins, SQL text
' and spreadsheets. Cell references are rewritten by searching the collected transfer objects, so
' collection must come first; otherwise source ids stay in the cells and components resolve to
' Nothing. The source entity is read from ObjectFromSourceDB and new target rows are keyed on
' NewTargetObjectToTransfer.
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
''' <summary>
''' Method definitions are versioned, so the base class is given both the main entity type and its
''' history entity type. Besides the usual entity copy, this class owns the method cell subtree and
''' all link tables keyed by MT and VERSION.
''' </summary>
Public Class MtTransferObject
    Inherits GenericTransferObjectWithversioning(Of RndvMt, RndvMtHs)

    ''' <summary>
    ''' Created by both entity constructors and used only for cells of spreadsheet type. It returns
    ''' the id of the spreadsheet created in the target. The parameterless constructor leaves it
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property mSpreadSheetTransferer As ISpreadSheetTransferer

    ''' <summary>
    ''' Flattened union of the six typed lists below. It is filled only by
    ''' GetAssociatedTransferObjects and returned to the caller. The lists are never cleared, so
    ''' each call appends the typed lists to it again.
    ''' </summary>
    Protected Overridable Property Associations As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds AuTransferObject instances; TransferAssociations casts each item to that type.
    ''' </summary>
    Protected Overridable Property AssociatedAttributes As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds EqTpTransferObject instances gathered from both method-level and cell-level equipment
    ''' links.
    ''' </summary>
    Protected Overridable Property AssociatedEquipmentTypes As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds PpTransferObject instances. GetNewInputSavePpId searches it to map source profile ids
    ''' to target ids.
    ''' </summary>
    Protected Overridable Property AssociatedParameterProfiles As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds PrTransferObject instances. GetNewInputSavePrId searches it for id remapping.
    ''' </summary>
    Protected Overridable Property AssociatedParameterDefinitions As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Holds nested MtTransferObject instances for methods referenced from cells;
    ''' GetNewInputSaveMtId searches it.
    ''' </summary>
    Protected Overridable Property AssociatedMethods As List(Of ITransferObject) = New List(Of ITransferObject)
    ''' <summary>
    ''' Typed as CpTransferObject rather than the interface because GetTargetCp and
    ''' TransferMeasurementRanges read component-specific members.
    ''' </summary>
    Protected Overridable Property AssociatedComponents As List(Of CpTransferObject) = New List(Of CpTransferObject)

    ''' <summary>
    ''' Set by GetAssociatedTransferObjects. TransferAssociations throws if it is still False, which
    ''' enforces the call order.
    ''' </summary>
    Protected Overrides Property GetAssociationsInvoked As Boolean = False

    ''' <summary>
    ''' Resolved once per type from the lambda rather than written as a literal, so renaming VALUE
    ''' on the interface keeps this in step. It is passed to LanguageCreator when cell list values
    ''' are copied.
    ''' </summary>
    Protected Shared Property GeneralMainValuePropertyName As String = Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)
    ''' <summary>
    ''' Name of the lookup string column, paired with the general name above in the default-language
    ''' property lookup.
    ''' </summary>
    Protected Shared Property LookUpMainValuePropertyName As String = Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)

    ''' <summary>
    ''' Used when the sync request identifies the method by DTO. The source and target units of work
    ''' are also passed to the spreadsheet transferer.
    ''' </summary>
    Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO,
                   aSourceUoW As IUnitOfWork,
                   aTargetUoW As IUnitOfWork,
                   aSyncCommon As ISyncCommon,
                   aStatusModifierApi As IStatusModifierApi,
                   aLanguageEntityTransferer As ILanguageEntityTransferer)
        MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        _mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
    End Sub

    ''' <summary>
    ''' Used for nested methods found in cells. It builds the DTO from the entity's short
    ''' description and version, with type MethodDefinition, so a nested method goes through the
    ''' same base pipeline as a top-level one.
    ''' </summary>
    Public Sub New(aEntity As RndvMt,
                   aSourceUoW As IUnitOfWork,
                   aTargetUoW As IUnitOfWork,
                   aSyncCommon As ISyncCommon,
                   aStatusModifierApi As IStatusModifierApi,
                   aLanguageEntityTransferer As ILanguageEntityTransferer)
        ' Only SHORT_DESC and VERSION are taken from the entity; the rest of the identity is
        ' resolved from the DTO.
        MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.MethodDefinition, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
        _mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
    End Sub

    ''' <summary>
    ''' Leaves every dependency unset, including the spreadsheet transferer. Transfer methods that
    ''' touch units of work need the other constructors.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies every scalar column of the source method except MT. The SetSpecificEntityProperties
    ''' overloads assign MT, either from a given id or from the source entity. Link collections such
    ''' as RndvMtAu are not copied; TransferAssociations recreates them as separate rows.
    ''' </summary>
    Protected Overrides Function GetSourceObjectShallowCopy() As RndvMt
        Dim newMtForTarget As New RndvMt()
        With newMtForTarget
            .SHORT_DESC = ObjectFromSourceDB.SHORT_DESC

            .VERSION = ObjectFromSourceDB.VERSION
            .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM
            .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL
            .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION
            .UNIT = ObjectFromSourceDB.UNIT
            .EST_COST = ObjectFromSourceDB.EST_COST
            .EST_TIME = ObjectFromSourceDB.EST_TIME
            .ACCURACY = ObjectFromSourceDB.ACCURACY

            .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE
            .CALIBRATION = ObjectFromSourceDB.CALIBRATION
            .AUTORECALC = ObjectFromSourceDB.AUTORECALC
            .CONFIRM_COMPLETE = ObjectFromSourceDB.CONFIRM_COMPLETE
            .AUTO_CREATE_CELLS = ObjectFromSourceDB.AUTO_CREATE_CELLS
            .ME_RESULT_EDITABLE = ObjectFromSourceDB.ME_RESULT_EDITABLE
            .EXECUTOR = ObjectFromSourceDB.EXECUTOR
            .SOP = ObjectFromSourceDB.SOP
            .SOP_VERSION = ObjectFromSourceDB.SOP_VERSION
            .PLAUS_LOW = ObjectFromSourceDB.PLAUS_LOW
            .PLAUS_HIGH = ObjectFromSourceDB.PLAUS_HIGH
            .WINSIZE_X = ObjectFromSourceDB.WINSIZE_X
            .WINSIZE_Y = ObjectFromSourceDB.WINSIZE_Y
            .SC_LC = ObjectFromSourceDB.SC_LC
            .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION
            .DEF_VAL_TP = ObjectFromSourceDB.DEF_VAL_TP
            .DEF_AU_LEVEL = ObjectFromSourceDB.DEF_AU_LEVEL
            .DEF_VAL = ObjectFromSourceDB.DEF_VAL
            .FORMAT = ObjectFromSourceDB.FORMAT
            .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU
            .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT
            .MT_CLASS = ObjectFromSourceDB.MT_CLASS
            .LOG_HS = ObjectFromSourceDB.LOG_HS
            .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY
            .ACTIVE = ObjectFromSourceDB.ACTIVE
            ' LC, LC_VERSION and SS are copied as they are. Only the SC_LC pair has its own
            ' lifecycle check and resolution below.
            .LC = ObjectFromSourceDB.LC
            .LC_VERSION = ObjectFromSourceDB.LC_VERSION
            .SS = ObjectFromSourceDB.SS
        End With
        Return newMtForTarget
    End Function

    ''' <summary>
    ''' Assigns a specific id to the copy, for example a newly generated target key.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvMt, aID As Decimal)
        aTargetEntity.MT = aID
    End Sub

    ''' <summary>
    ''' Keeps the source id, so the target row gets the same MT as the source row.
    ''' </summary>
    Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvMt, aSourceEntity As RndvMt)
        aTargetEntity.MT = aSourceEntity.MT
    End Sub

    ''' <summary>
    ''' History rows mirror the target's MT and VERSION. WHAT is always the description text of the
    ''' MethodDefinition_Created value, whatever the operation.
    ''' </summary>
    Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvMt, aTargetHistoryEntity As RndvMtHs)
        aTargetHistoryEntity.MT = aTargetEntity.MT
        aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
        aTargetHistoryEntity.WHAT = What.MethodDefinition_Created.GetDescription()
    End Sub

    ''' <summary>
    ''' Target repositories for the base class's create and history writes, both taken from the same
    ''' target unit of work.
    ''' </summary>
    Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvMtHs)
        Get
            Return TargetUnitOfWork.MethodDefinitionHistoryRepository
        End Get
    End Property

    Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvMt)
        Get
            Return TargetUnitOfWork.MethodDefinitionRepository
        End Get
    End Property

    ''' <summary>
    ''' Fills the six typed lists and then merges them in a fixed order: attributes, equipment
    ''' types, profiles, parameters, methods, components. Callers get one list. The typed lists are
    ''' still needed later for id remapping and link creation.
    ''' </summary>
    Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
        GetAssociatedAttributes()
        GetAssociatedEquipmentTypes()
        GetAssociatedParameterProfiles()
        GetAssociatedParameterDefinitions()
        GetAssociatedMethods()
        GetAssociatedComponents()

        Associations.AddRange(AssociatedAttributes)
        Associations.AddRange(AssociatedEquipmentTypes)
        Associations.AddRange(AssociatedParameterProfiles)
        Associations.AddRange(AssociatedParameterDefinitions)
        Associations.AddRange(AssociatedMethods)
        Associations.AddRange(AssociatedComponents)

        ' Must be set after collection; TransferAssociations checks it.
        GetAssociationsInvoked = True

        Return Associations
    End Function

    ''' <summary>
    ''' Writes link rows only for attributes, components (measurement ranges) and equipment types.
    ''' Profiles, parameters and nested methods have no link table and are referenced from cell
    ''' columns instead, which TransferMethodCells rewrites. Each loop reads
    ''' NewTargetObjectToTransfer of the associated object, so that object must already carry its
    ''' target entity.
    ''' </summary>
    Protected Overrides Sub TransferAssociations()
        ' The typed lists are empty until collection runs, so the guard fails loudly instead of
        ' silently writing no links.
        If Not GetAssociationsInvoked Then
            Logger.Instance.Error("Association transfer can not execute without getting associations.")

            Throw New SynchronizationException("Association transfer can not execute without getting associations.")
        End If

        For Each au As AuTransferObject In AssociatedAttributes
            TransferMtAuAssociation(au)
        Next

        For Each cp As CpTransferObject In AssociatedComponents
            TransferMeasurementRanges(cp)
        Next

        ' Each equipment type feeds two tables, the method-level link and the cell-level link,
        ' because GetSetOfAssociatedRndvEqTp merged both sources into one set.
        For Each eqTp As EqTpTransferObject In AssociatedEquipmentTypes
            TransferMtEqTpAssociation(eqTp)
            TransferMtCellEqTpAssociation(eqTp)
        Next
    End Sub

    ''' <summary>
    ''' Cells are copied as related data, separate from the associations.
    ''' </summary>
    Protected Overrides Sub TransferRelatedData()
        TransferMethodCells()
    End Sub

    ''' <summary>
    ''' Reads access rights for this exact MT and VERSION. When none exist, EventDetails becomes an
    ''' empty array rather than Nothing.
    ''' </summary>
    Protected Overrides Sub GetAccessRights(aSourceEntity As RndvMt)
        Dim eventDetailsList As New List(Of CustomKeyValuePair(Of String, Object))
        Dim mtAcList = SourceUnitOfWork.MethodDefinitionAccessRights.Read().
            Where(Function(x) x.MT = aSourceEntity.MT AndAlso
                                x.VERSION = aSourceEntity.VERSION)

        If mtAcList IsNot Nothing AndAlso mtAcList.Count() > 0 Then
            eventDetailsList = GetAccessRightsFromList(mtAcList)
        End If

        EventDetails = eventDetailsList.ToArray()
    End Sub

    ''' <summary>
    ''' Takes the target entity from another instance. A non-MtTransferObject argument throws
    ''' InvalidCastException from DirectCast.
    ''' </summary>
    Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
        NewTargetObjectToTransfer = DirectCast(aTransferObject, MtTransferObject).NewTargetObjectToTransfer
    End Sub

    ''' <summary>
    ''' Fails the transfer when the operational lifecycle (SC_LC, SC_LC_VERSION) has no counterpart
    ''' in the target. The source lifecycle's NAME is looked up only to build the message, which is
    ''' both logged and thrown.
    ''' </summary>
    Protected Overrides Sub OperationalLifecycleExists()
        If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
            Dim lc = SourceUnitOfWork.LifeCycleRepository.Read().Where(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value _
                                                                                AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
            Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lc.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Life-cycle with short description = {lc.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
        End If
    End Sub

    ''' <summary>
    ''' Replaces the source lifecycle ids on the passed entity, which is ByRef, with the target
    ''' lifecycle's ids. When no target lifecycle resolves, both become 0. For example, source SC_LC
    ''' 7 and version 2 resolving to target LC 31 and version 1 give 31 and 1.
    ''' </summary>
    Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvMt)
        Dim lc As RndvLc = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
        aObjectFromSourceDB.SC_LC = If((lc IsNot Nothing), lc.LC, CDec(0))
        aObjectFromSourceDB.SC_LC_VERSION = If((lc IsNot Nothing), lc.VERSION, CDec(0))
    End Sub

    ''' <summary>
    ''' Checks each id against the target through SyncCommon and throws on the first missing one. A
    ''' null or empty list passes without any check.
    ''' </summary>
    Private Sub CheckIfEquipmentTypesExistInTarget(aEquipmentTypeIds As List(Of Decimal))
        If aEquipmentTypeIds IsNot Nothing AndAlso aEquipmentTypeIds.Count > 0 Then
            For Each equipmentTypeId In aEquipmentTypeIds
                ' The failure message uses the source short description because the target has no
                ' row to name.
                If Not SyncCommon.EquipmentTypeExists(SourceUnitOfWork, TargetUnitOfWork, equipmentTypeId) Then
                    Dim equipmentTypeShortDescription As String = GetEquipmentTypeShortDescription(equipmentTypeId)
                    Dim errorMessage As String = $"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Equipment Type with short description = {equipmentTypeShortDescription} does not exist on the target database."
                    Logger.Instance.Error(errorMessage)
                    Throw New SynchronizationException(errorMessage)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Looks up the equipment type in the source unit of work by EQ_TP and returns its SHORT_DESC.
    ''' </summary>
    Private Function GetEquipmentTypeShortDescription(aEqTpId As Decimal) As String
        Dim equipmentTypeShortDescription As String = String.Empty
        Dim equipmentType As RndvEqTp = SourceUnitOfWork.EquipmentTypeRepository.Read().Where(Function(x) x.EQ_TP = aEqTpId).FirstOrDefault()
        equipmentTypeShortDescription = equipmentType.SHORT_DESC
        Return equipmentTypeShortDescription
    End Function

    ''' <summary>
    ''' Wraps each distinct attribute from GetSetOfAssociatedRndvAu in an AuTransferObject. The
    ''' local name reads as profiles but the set holds RndvAu attributes.
    ''' </summary>
    Private Sub GetAssociatedAttributes()
        Dim parameterProfiles As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()
        For Each au In parameterProfiles
            AssociatedAttributes.Add(New AuTransferObject(au, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' One EqTpTransferObject per distinct equipment type across method and cell links.
    ''' </summary>
    Private Sub GetAssociatedEquipmentTypes()
        Dim eqTp As HashSet(Of RndvEqTp) = GetSetOfAssociatedRndvEqTp()
        For Each eqTpAssociation In eqTp
            AssociatedEquipmentTypes.Add(New EqTpTransferObject(eqTpAssociation, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
        Next
    End Sub

    ''' <summary>
    ''' Scans every cell of this method version for input and save profile references. Each distinct
    ''' profile becomes one PpTransferObject, deduplicated with ParameterProfileComparer against a
    ''' local list.
    ''' </summary>
    Private Sub GetAssociatedParameterProfiles()
        Dim parameterProfiles As New List(Of RndvPp)
        Dim mtCells As RndvMtCell() = SourceUnitOfWork.MethodDefinitionCellRepository.Read().
                                                       Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                          x.VERSION = ObjectFromSourceDB.VERSION).ToArray()
        If mtCells IsNot Nothing AndAlso mtCells.Count() > 0 Then
            Dim newParameterProfile As RndvPp
            For Each item In mtCells
                ' A null or non-positive id means the cell has no profile in that slot, and it is
                ' skipped.
                If item.INPUT_PP IsNot Nothing AndAlso item.INPUT_PP > 0 Then
                    ' A null or non-positive version is sent to the lookup as -1. For example,
                    ' INPUT_PP 12 with version 0 calls GetParameterProfileByAssocIdAndVersion(12,
                    ' -1), and with version 3 calls it with 3.
                    If item.INPUT_PP_VERSION IsNot Nothing AndAlso item.INPUT_PP_VERSION > 0 Then
                        newParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, item.INPUT_PP, item.INPUT_PP_VERSION)
                    Else
                        newParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, item.INPUT_PP, -1)
                    End If

                    ' The comparer decides equality, so a profile used as input in one cell and as
                    ' save target in another is transferred only once.
                    If Not parameterProfiles.Contains(newParameterProfile, New ParameterProfileComparer) Then
                        AssociatedParameterProfiles.Add(New PpTransferObject(newParameterProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        parameterProfiles.Add(newParameterProfile)
                    End If
                End If
                ' Same handling as the input slot, applied to the save slot of the same cell.
                If item.SAVE_PP IsNot Nothing AndAlso item.SAVE_PP > 0 Then
                    If item.SAVE_PP_VERSION IsNot Nothing AndAlso item.SAVE_PP_VERSION > 0 Then
                        newParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, item.SAVE_PP, item.SAVE_PP_VERSION)
                    Else
                        newParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, item.SAVE_PP, -1)
                    End If

                    If Not parameterProfiles.Contains(newParameterProfile, New ParameterProfileComparer) Then
                        AssociatedParameterProfiles.Add(New PpTransferObject(newParameterProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        parameterProfiles.Add(newParameterProfile)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same scan as the profile collection, but over INPUT_PR and SAVE_PR, deduplicated with
    ''' ParameterDefinitionComparer into PrTransferObject instances.
    ''' </summary>
    Private Sub GetAssociatedParameterDefinitions()
        Dim parameters As New List(Of RndvPr)
        Dim mtCells As RndvMtCell() = SourceUnitOfWork.MethodDefinitionCellRepository.Read().
                                                       Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                          x.VERSION = ObjectFromSourceDB.VERSION).ToArray()
        If mtCells IsNot Nothing AndAlso mtCells.Count() > 0 Then
            Dim newParameter As RndvPr
            For Each item In mtCells
                ' Null or non-positive ids are skipped; a non-positive version becomes -1 in the
                ' lookup.
                If item.INPUT_PR IsNot Nothing AndAlso item.INPUT_PR > 0 Then
                    If item.INPUT_PR_VERSION IsNot Nothing AndAlso item.INPUT_PR_VERSION > 0 Then
                        newParameter = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, item.INPUT_PR, item.INPUT_PR_VERSION)
                    Else
                        newParameter = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, item.INPUT_PR, -1)
                    End If

                    If Not parameters.Contains(newParameter, New ParameterDefinitionComparer) Then
                        AssociatedParameterDefinitions.Add(New PrTransferObject(newParameter, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        parameters.Add(newParameter)
                    End If
                End If
                If item.SAVE_PR IsNot Nothing AndAlso item.SAVE_PR > 0 Then
                    If item.SAVE_PR_VERSION IsNot Nothing AndAlso item.SAVE_PR_VERSION > 0 Then
                        newParameter = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, item.SAVE_PR, item.SAVE_PR_VERSION)
                    Else
                        newParameter = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, item.SAVE_PR, -1)
                    End If

                    If Not parameters.Contains(newParameter, New ParameterDefinitionComparer) Then
                        AssociatedParameterDefinitions.Add(New PrTransferObject(newParameter, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        parameters.Add(newParameter)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Collects methods referenced from cells as nested MtTransferObject instances, deduplicated
    ''' with MethodDefinitionComparer. Each nested object runs its own collection when its turn
    ''' comes, so references can reach further methods.
    ''' </summary>
    Private Sub GetAssociatedMethods()
        Dim methods As New List(Of RndvMt)
        Dim mtCells As RndvMtCell() = SourceUnitOfWork.MethodDefinitionCellRepository.Read().
                                                       Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                          x.VERSION = ObjectFromSourceDB.VERSION).ToArray()
        If mtCells IsNot Nothing AndAlso mtCells.Count() > 0 Then
            Dim newMethod As RndvMt
            For Each item In mtCells
                ' Null or non-positive method ids are skipped; a missing or non-positive version
                ' is passed as -1.
                If item.INPUT_MT IsNot Nothing AndAlso item.INPUT_MT > 0 Then
                    If item.INPUT_MT_VERSION IsNot Nothing AndAlso item.INPUT_MT_VERSION > 0 Then
                        newMethod = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, item.INPUT_MT, item.INPUT_MT_VERSION)
                    Else
                        newMethod = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, item.INPUT_MT, -1)
                    End If

                    If Not methods.Contains(newMethod, New MethodDefinitionComparer) Then
                        AssociatedMethods.Add(New MtTransferObject(newMethod, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        methods.Add(newMethod)
                    End If
                End If
                If item.SAVE_MT IsNot Nothing AndAlso item.SAVE_MT > 0 Then
                    If item.SAVE_MT_VERSION IsNot Nothing AndAlso item.SAVE_MT_VERSION > 0 Then
                        newMethod = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, item.SAVE_MT, item.SAVE_MT_VERSION)
                    Else
                        newMethod = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, item.SAVE_MT, -1)
                    End If

                    If Not methods.Contains(newMethod, New MethodDefinitionComparer) Then
                        AssociatedMethods.Add(New MtTransferObject(newMethod, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                        methods.Add(newMethod)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds one CpTransferObject per measurement range row of this method version, resolved by the
    ''' row's CP. No comparer is applied here, so two ranges with the same CP add two entries.
    ''' </summary>
    Private Sub GetAssociatedComponents()
        Dim measurementRanges As RndvMtMr() = SourceUnitOfWork.MethodDefinitionMeasurementRangesRepository.Read.
                                                               Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                                  x.VERSION = ObjectFromSourceDB.VERSION).ToArray()

        If measurementRanges IsNot Nothing AndAlso measurementRanges.Count > 0 Then
            For Each measurementRange In measurementRanges
                ' FirstOrDefault returns Nothing when the source has no component with that CP,
                ' and that Nothing is passed to the constructor.
                Dim cp As RndvCp = SourceUnitOfWork.ComponentRepository.Read.FirstOrDefault(Function(x) x.CP = measurementRange.CP)
                AssociatedComponents.Add(New CpTransferObject(cp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
            Next
        End If
    End Sub


    ''' <summary>
    ''' Resolves each RndvMtAu link on the source method to its attribute, using the link's own
    ''' AU_VERSION. The HashSet with AttributeDefinitionComparer drops duplicates.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
        Dim associatedParameterProfiles As New HashSet(Of RndvAu)(New AttributeDefinitionComparer)
        For Each item In ObjectFromSourceDB.RndvMtAu
            Dim associated As RndvAu = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, item.AU, item.AU_VERSION)
            associatedParameterProfiles.Add(associated)
        Next

        Return associatedParameterProfiles
    End Function

    ''' <summary>
    ''' Unions the method's direct equipment links with the cell-level links for the same MT and
    ''' VERSION. AU_VERSION-style versions are not involved; lookup is by EQ_TP only. The comparer
    ''' keeps one entry per equipment type.
    ''' </summary>
    Private Function GetSetOfAssociatedRndvEqTp() As HashSet(Of RndvEqTp)
        Dim associatedEquipmentTypes As New HashSet(Of RndvEqTp)(New EquipmentTypeDefinitionComparer)
        For Each item In ObjectFromSourceDB.RndvMtEqTp
            Dim associated As RndvEqTp = SyncCommon.GetEquipmentTypeByAssocId(SourceUnitOfWork, item.EQ_TP)
            associatedEquipmentTypes.Add(associated)
        Next
        Dim mtcell As RndvMtCellEqTp() = SourceUnitOfWork.MethodDefinitionCellEquipmentTypes.Read().
                                                                        Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                                          x.VERSION = ObjectFromSourceDB.VERSION).ToArray()

        For Each cellEqp In mtcell
            Dim associated As RndvEqTp = SyncCommon.GetEquipmentTypeByAssocId(SourceUnitOfWork, cellEqp.EQ_TP)
            associatedEquipmentTypes.Add(associated)
        Next
        Return associatedEquipmentTypes
    End Function

    ''' <summary>
    ''' Recreates every RndvMtAu row of the source method that points at this attribute, rekeyed to
    ''' the target method and target attribute. AUSEQ and VALUE are copied unchanged. Localized
    ''' texts follow each created row.
    ''' </summary>
    Private Sub TransferMtAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
        Dim equipmentTypes As List(Of RndvMtAu) = ObjectFromSourceDB.RndvMtAu.Where(Function(x) x.MT = ObjectFromSourceDB.MT _
                                                                                           AndAlso x.VERSION = ObjectFromSourceDB.VERSION _
                                                                                           AndAlso x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU).ToList()

        For Each item In equipmentTypes
            ' An AU_VERSION of -1 is kept as -1; any other version is replaced by the target
            ' attribute's version. For example, source AU_VERSION 3 with the target attribute at
            ' version 5 stores 5, while -1 stays -1.
            Dim versionOfAssociation As Decimal = Convert.ToDecimal(IIf(item.AU_VERSION = -1, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
            Dim mtau As New RndvMtAu() With {
                                                .MT = NewTargetObjectToTransfer.MT,
                                                .VERSION = NewTargetObjectToTransfer.VERSION,
                                                .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                                                .AU_VERSION = versionOfAssociation,
                                                .AUSEQ = item.AUSEQ,
                                                .VALUE = item.VALUE
                                            }
            ' The row is created before TransferLanguageEntities, which receives both the source
            ' row and the new target row.
            TargetUnitOfWork.MethodDefinitionAttributesRepository.Create(mtau)
            TransferLanguageEntities(item, mtau)
        Next
    End Sub

    ''' <summary>
    ''' Copies each cell of this method version into the target method. For each cell the steps are:
    ''' remap ids, create the row, copy its language entries, then its list, spin and SQL children,
    ''' and finally its spreadsheet when it has one. Child rows use the target MT and VERSION with
    ''' the copied CELL number.
    ''' </summary>
    Private Sub TransferMethodCells()
        Dim mtCells As RndvMtCell() = SourceUnitOfWork.MethodDefinitionCellRepository.Read().
                                                       Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                          x.VERSION = ObjectFromSourceDB.VERSION).ToArray()

        If mtCells IsNot Nothing AndAlso mtCells.Count() > 0 Then
            For Each item In mtCells
                ' The copy still carries source MT, VERSION and reference ids; the lines below
                ' overwrite the ones that differ in the target.
                Dim mtCell As RndvMtCell = GetMethodCellShallowCopy(item)
                ' Resolved through AssociatedComponents. A null CP stays null, and a CP that is
                ' not among the collected components also becomes null.
                mtCell.CP = GetTargetCp(item.CP)
                mtCell.MT = NewTargetObjectToTransfer.MT
                mtCell.VERSION = NewTargetObjectToTransfer.VERSION
                mtCell.CELL = item.CELL

                ' Only ids are remapped. The matching *_VERSION columns keep their source values.
                ' An id with no match among the collected objects is left unchanged.
                mtCell.INPUT_PP = GetNewInputSavePpId(mtCell.INPUT_PP)
                mtCell.SAVE_PP = GetNewInputSavePpId(mtCell.SAVE_PP)
                mtCell.INPUT_PR = GetNewInputSavePrId(mtCell.INPUT_PR)
                mtCell.INPUT_MT = GetNewInputSaveMtId(mtCell.INPUT_MT)
                mtCell.SAVE_PR = GetNewInputSavePrId(mtCell.SAVE_PR)
                mtCell.SAVE_MT = GetNewInputSaveMtId(mtCell.SAVE_MT)

                TargetUnitOfWork.MethodDefinitionCellRepository.Create(mtCell)
                TransferLanguageEntities(item, mtCell)
                ' Children are keyed by mtCell.CELL, which equals the source CELL because it was
                ' copied two lines above.
                TransferMethodCellList(item, mtCell.CELL)
                TransferMethodCellSpin(item, mtCell.CELL)
                TransferMethodCellSql(item, mtCell.CELL)

                'spread sheet transfer
                If item.CELL_TP = CellType.SpreadSheet Then
                    ' A spreadsheet cell must have a RndvMtCellSpreadSheet row for the same MT,
                    ' VERSION and CELL in the source. Without one, the whole transfer throws.
                    Dim mtCellSps As RndvMtCellSpreadSheet = SourceUnitOfWork.MethodDefinitionCellSpreadSheet.Read().FirstOrDefault(Function(x) x.MT = item.MT AndAlso x.VERSION = item.VERSION AndAlso x.CELL = item.CELL)
                    If Not mtCellSps Is Nothing Then
                        ' The spreadsheet itself is copied first so its new target id can be
                        ' stored in the link row. The source id is kept to find the spreadsheet's
                        ' cells.
                        Dim targetSs As Decimal = mSpreadSheetTransferer.TransferSpreadSheet(mtCellSps.ID)
                        Dim targetMtCellSs As RndvMtCellSpreadSheet = TransferMtCellSpreadSheetAssociatedData(mtCell, targetSs)
                        'rndv_mt_cell_spread_sheet_cell
                        TransferMtCellSpreadSheetCells(mtCellSps.ID, targetMtCellSs)
                    Else
                        ' The message formats CELL and VERSION with invariant culture so decimal
                        ' ids render the same on any locale.
                        Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.SpreadSheet.ToString, item.CELL.ToString(CultureInfo.InvariantCulture), item.VERSION.ToString(CultureInfo.InvariantCulture))
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the target link between the new method cell and the copied spreadsheet, reusing the
    ''' cell's MT, VERSION and CELL. The row is returned because its keys are needed to rekey the
    ''' spreadsheet cells.
    ''' </summary>
    Private Function TransferMtCellSpreadSheetAssociatedData(aMtCellTarget As RndvMtCell, aSpreadSheetIdInTarget As Decimal) As RndvMtCellSpreadSheet
        Dim mcss As New RndvMtCellSpreadSheet
        mcss.MT = aMtCellTarget.MT
        mcss.VERSION = aMtCellTarget.VERSION
        mcss.CELL = aMtCellTarget.CELL
        mcss.ID = aSpreadSheetIdInTarget

        TargetUnitOfWork.MethodDefinitionCellSpreadSheet.Create(mcss)
        Return mcss
    End Function

    ''' <summary>
    ''' Copies every spreadsheet cell whose SS_ID is the source spreadsheet id. MT, VERSION and
    ''' SS_ID are rewritten to the target link, while ID, WS_ID, ROW_ID and all formatting columns
    ''' are copied as they are. When there are no rows the list is empty and nothing is created.
    ''' </summary>
    Private Sub TransferMtCellSpreadSheetCells(aSpreadSheetIdFromSource As Decimal, aTargetSs As RndvMtCellSpreadSheet)
        Dim mtCellSpreadSheetCells As List(Of RndvMtCellSpreadSheetCell) = SourceUnitOfWork.MethodDefinitionCellSpreadSheetCell.Read().
                                                                                           Where(Function(x) x.SS_ID = aSpreadSheetIdFromSource).ToList()

        If mtCellSpreadSheetCells IsNot Nothing Then
            For Each mtCellSpreadSheetCell In mtCellSpreadSheetCells
                Dim mss As RndvMtCellSpreadSheetCell = GetShallowCopyRndvMtCellSpreadSheetCell(mtCellSpreadSheetCell)
                mss.MT = aTargetSs.MT
                mss.VERSION = aTargetSs.VERSION
                mss.SS_ID = aTargetSs.ID
                TargetUnitOfWork.MethodDefinitionCellSpreadSheetCell.Create(mss)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps a source component id to its target id. Null input returns Nothing. An id with no
    ''' matching collected component also returns Nothing. A match uses the existing target row when
    ''' there is one, otherwise the newly created target object.
    ''' </summary>
    Private Function GetTargetCp(aCp As Decimal?) As Decimal?
        Dim result As Decimal? = Nothing

        If aCp.HasValue Then
            ' SingleOrDefault throws when more than one collected component has this CP.
            Dim cpTransferObject As CpTransferObject = AssociatedComponents.SingleOrDefault(Function(x) x.ObjectFromSourceDB.CP.Equals(aCp))
            If cpTransferObject IsNot Nothing Then
                ' The If operator returns the first non-Nothing value, so an already existing
                ' target component wins over a new one.
                Dim cp As RndvCp = If(cpTransferObject.ObjectFromTargetDB, cpTransferObject.NewTargetObjectToTransfer)
                If cp Is Nothing Then
                    Throw New SynchronizationException("The component not found on target database.")
                End If
                result = cp.CP
            End If
        Else
            Return Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies the measurement ranges of this method version for one component. The copy is rekeyed
    ''' to the target method and to the component's target CP. Detection and determination limits
    ''' and UNIT are copied unchanged.
    ''' </summary>
    Private Sub TransferMeasurementRanges(aAssociatedCpTransferObject As CpTransferObject)
        Dim measurementRanges As RndvMtMr() = SourceUnitOfWork.MethodDefinitionMeasurementRangesRepository.Read.
                                                               Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                                  x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                  x.CP = aAssociatedCpTransferObject.ObjectFromSourceDB.CP).ToArray()

        If measurementRanges IsNot Nothing AndAlso measurementRanges.Count > 0 Then
            For Each sourceMeasurementRange In measurementRanges
                Dim measurementRange As RndvMtMr = GetMeasurementRangeShallowCopy(sourceMeasurementRange)
                measurementRange.MT = NewTargetObjectToTransfer.MT
                measurementRange.VERSION = NewTargetObjectToTransfer.VERSION
                measurementRange.CP = aAssociatedCpTransferObject.NewTargetObjectToTransfer.CP
                TargetUnitOfWork.MethodDefinitionMeasurementRangesRepository.Create(measurementRange)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recreates the method-level equipment links for one equipment type. SEQ is kept, and MT,
    ''' VERSION and EQ_TP come from the target objects.
    ''' </summary>
    Private Sub TransferMtEqTpAssociation(aAssociatedEqTpTransferObject As EqTpTransferObject)
        Dim equipmentTypes As RndvMtEqTp() = SourceUnitOfWork.MethodDefinitionEquipmentTypes.Read().
                                               Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                                  x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                  x.EQ_TP = aAssociatedEqTpTransferObject.ObjectFromSourceDB.EQ_TP).ToArray()
        If equipmentTypes IsNot Nothing AndAlso equipmentTypes.Count > 0 Then
            For Each equipmentType In equipmentTypes
                Dim eqTp As New RndvMtEqTp() With {
                                                    .MT = NewTargetObjectToTransfer.MT,
                                                    .VERSION = NewTargetObjectToTransfer.VERSION,
                                                    .SEQ = equipmentType.SEQ,
                                                    .EQ_TP = aAssociatedEqTpTransferObject.NewTargetObjectToTransfer.EQ_TP
                                                  }
                TargetUnitOfWork.MethodDefinitionEquipmentTypes.Create(eqTp)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recreates the cell-level equipment links for one equipment type. CELL and SEQ are kept,
    ''' since target cells reuse source cell numbers.
    ''' </summary>
    Private Sub TransferMtCellEqTpAssociation(aAssociatedEqTpTransferObject As EqTpTransferObject)
        Dim equipmentTypes As RndvMtCellEqTp() = SourceUnitOfWork.MethodDefinitionCellEquipmentTypes.Read().
                                               Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                                                                                  x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                                                                                  x.EQ_TP = aAssociatedEqTpTransferObject.ObjectFromSourceDB.EQ_TP).ToArray()
        If equipmentTypes IsNot Nothing AndAlso equipmentTypes.Count > 0 Then
            For Each equipmentType In equipmentTypes
                Dim eqTp As New RndvMtCellEqTp() With {
                                                    .MT = NewTargetObjectToTransfer.MT,
                                                    .VERSION = NewTargetObjectToTransfer.VERSION,
                                                    .CELL = equipmentType.CELL,
                                                    .SEQ = equipmentType.SEQ,
                                                    .EQ_TP = aAssociatedEqTpTransferObject.NewTargetObjectToTransfer.EQ_TP
                                                  }
                TargetUnitOfWork.MethodDefinitionCellEquipmentTypes.Create(eqTp)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the target PP of the collected profile whose source PP equals the given id. Null,
    ''' zero or negative ids come back unchanged, as do ids with no match. For example, 12 with a
    ''' collected profile mapping 12 to 40 returns 40.
    ''' </summary>
    Private Function GetNewInputSavePpId(aOldId As Decimal?) As Decimal?
        Dim newId As Decimal? = aOldId
        If aOldId IsNot Nothing AndAlso aOldId > 0 Then
            For Each item As PpTransferObject In AssociatedParameterProfiles
                If item.ObjectFromSourceDB.PP = aOldId Then
                    newId = item.NewTargetObjectToTransfer.PP
                    Exit For
                End If
            Next
        End If

        Return newId
    End Function

    ''' <summary>
    ''' Same mapping for nested methods: the first collected method whose source MT matches wins,
    ''' and unmatched or non-positive ids pass through.
    ''' </summary>
    Private Function GetNewInputSaveMtId(aOldId As Decimal?) As Decimal?
        Dim newId As Decimal? = aOldId
        If aOldId IsNot Nothing AndAlso aOldId > 0 Then
            For Each item As MtTransferObject In AssociatedMethods
                If item.ObjectFromSourceDB.MT = aOldId Then
                    newId = item.NewTargetObjectToTransfer.MT
                    Exit For
                End If
            Next
        End If

        Return newId
    End Function

    ''' <summary>
    ''' Same mapping for parameters through AssociatedParameterDefinitions, keyed on PR.
    ''' </summary>
    Private Function GetNewInputSavePrId(aOldId As Decimal?) As Decimal?
        Dim newId As Decimal? = aOldId
        If aOldId IsNot Nothing AndAlso aOldId > 0 Then
            For Each item As PrTransferObject In AssociatedParameterDefinitions
                If item.ObjectFromSourceDB.PR = aOldId Then
                    newId = item.NewTargetObjectToTransfer.PR
                    Exit For
                End If
            Next
        End If

        Return newId
    End Function

    ''' <summary>
    ''' Copies the list entries of one source cell, matched on CELL, MT and VERSION, to the target
    ''' cell id. Localized texts follow each created row.
    ''' </summary>
    Private Sub TransferMethodCellList(aSourceRndvMtCell As RndvMtCell, aTargetCellID As Decimal)
        Dim mtCellLists As RndvMtCellList() = SourceUnitOfWork.MethodDefinitionCellListRepository.Read().
                                                     Where(Function(x) x.CELL = aSourceRndvMtCell.CELL AndAlso
                                                                       x.MT = aSourceRndvMtCell.MT AndAlso
                                                                       x.VERSION = aSourceRndvMtCell.VERSION).ToArray()
        If mtCellLists IsNot Nothing AndAlso mtCellLists.Count() > 0 Then
            For Each item In mtCellLists
                Dim mtCell As New RndvMtCellList() With {
                                                            .MT = NewTargetObjectToTransfer.MT,
                                                            .VERSION = NewTargetObjectToTransfer.VERSION,
                                                            .CELL = aTargetCellID,
                                                            .INDEX_X = item.INDEX_X,
                                                            .INDEX_Y = item.INDEX_Y,
                                                            .VALUE_F = item.VALUE_F,
                                                            .VALUE_S = item.VALUE_S,
                                                            .SELECTED = item.SELECTED
                                                        }
                ' Besides VALUE_S, the string is written through the default-language property
                ' found from the two shared property names. The property is set before Create, so
                ' the row is created with that value.
                LanguageCreator.GetDefaultLanguageProperty(GetType(RndvMtCellList), GeneralMainValuePropertyName, LookUpMainValuePropertyName).SetValue(mtCell, item.VALUE_S)
                TargetUnitOfWork.MethodDefinitionCellListRepository.Create(mtCell)
                TransferLanguageEntities(item, mtCell)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the spin settings of one source cell. The range bounds, their types and attribute
    ''' levels, the increment and the circular flag are copied unchanged.
    ''' </summary>
    Private Sub TransferMethodCellSpin(aSourceRndvMtCell As RndvMtCell, aTargetCellID As Decimal)
        Dim mtCellSpins As RndvMtCellSpin() = SourceUnitOfWork.MethodDefinitionCellSpinRepository.Read().
                                               Where(Function(x) x.MT = aSourceRndvMtCell.MT AndAlso
                                                                 x.VERSION = aSourceRndvMtCell.VERSION AndAlso
                                                                 x.CELL = aSourceRndvMtCell.CELL).ToArray()
        If mtCellSpins IsNot Nothing AndAlso mtCellSpins.Count() > 0 Then
            For Each item In mtCellSpins
                Dim mtCell As New RndvMtCellSpin() With {
                                                            .MT = NewTargetObjectToTransfer.MT,
                                                            .VERSION = NewTargetObjectToTransfer.VERSION,
                                                            .CELL = aTargetCellID,
                                                            .CIRCULAR = item.CIRCULAR,
                                                            .INCR = item.INCR,
                                                            .LOW_VAL_TP = item.LOW_VAL_TP,
                                                            .LOW_VAL = item.LOW_VAL,
                                                            .LOW_AU_LEVEL = item.LOW_AU_LEVEL,
                                                            .HIGH_VAL_TP = item.HIGH_VAL_TP,
                                                            .HIGH_VAL = item.HIGH_VAL,
                                                            .HIGH_AU_LEVEL = item.HIGH_AU_LEVEL
                                                        }
                TargetUnitOfWork.MethodDefinitionCellSpinRepository.Create(mtCell)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A cell has at most one SQL row here. FirstOrDefault takes the first, and a cell without one
    ''' gets no SQL row in the target.
    ''' </summary>
    Private Sub TransferMethodCellSql(aSourceRndvMtCell As RndvMtCell, aTargetCellID As Decimal)
        Dim mtCellSql As RndvMtCellSql = SourceUnitOfWork.MethodDefinitionCellSqlRepository.Read().
                                               Where(Function(x) x.MT = aSourceRndvMtCell.MT AndAlso
                                                                 x.VERSION = aSourceRndvMtCell.VERSION AndAlso
                                                                 x.CELL = aSourceRndvMtCell.CELL).FirstOrDefault()

        If mtCellSql IsNot Nothing Then
            Dim mtCell As New RndvMtCellSql() With {
                                                        .MT = NewTargetObjectToTransfer.MT,
                                                        .VERSION = NewTargetObjectToTransfer.VERSION,
                                                        .SQLTEXT = mtCellSql.SQLTEXT,
                                                        .CELL = aTargetCellID
                                                    }
            TargetUnitOfWork.MethodDefinitionCellSqlRepository.Create(mtCell)
        End If
    End Sub

    ''' <summary>
    ''' Field-by-field copy of a method cell, including source MT, VERSION and reference ids.
    ''' TransferMethodCells overwrites MT, VERSION, CP and the six input and save ids afterwards.
    ''' LOOK_UP_PTR_MTCELL and the INPUT_SOURCE and SAVE_ID pairs are copied without remapping.
    ''' </summary>
    Private Function GetMethodCellShallowCopy(aRndvMtCell As RndvMtCell) As RndvMtCell
        Dim mtCell As New RndvMtCell() With
        {
            .MT = aRndvMtCell.MT,
            .VERSION = aRndvMtCell.VERSION,
            .CELL = aRndvMtCell.CELL,
            .CELL_SHORT_DESC = aRndvMtCell.CELL_SHORT_DESC,
            .SEQ = aRndvMtCell.SEQ,
            .DSP_TITLE = aRndvMtCell.DSP_TITLE,
            .VALUE_F = aRndvMtCell.VALUE_F,
            .VALUE_S = aRndvMtCell.VALUE_S,
            .DILUTION = aRndvMtCell.DILUTION,
            .POS_X = aRndvMtCell.POS_X,
            .POS_Y = aRndvMtCell.POS_Y,
            .ALIGN = aRndvMtCell.ALIGN,
            .CELL_TP = aRndvMtCell.CELL_TP,
            .WINSIZE_X = aRndvMtCell.WINSIZE_X,
            .WINSIZE_Y = aRndvMtCell.WINSIZE_Y,
            .IS_PROTECTED = aRndvMtCell.IS_PROTECTED,
            .MANDATORY = aRndvMtCell.MANDATORY,
            .HIDDEN = aRndvMtCell.HIDDEN,
            .INPUT_TP = aRndvMtCell.INPUT_TP,
            .INPUT_SOURCE = aRndvMtCell.INPUT_SOURCE,
            .INPUT_SOURCE_VERSION = aRndvMtCell.INPUT_SOURCE_VERSION,
            .INPUT_PP = aRndvMtCell.INPUT_PP,
            .INPUT_PP_VERSION = aRndvMtCell.INPUT_PP_VERSION,
            .INPUT_PR = aRndvMtCell.INPUT_PR,
            .INPUT_PR_VERSION = aRndvMtCell.INPUT_PR_VERSION,
            .INPUT_MT = aRndvMtCell.INPUT_MT,
            .INPUT_MT_VERSION = aRndvMtCell.INPUT_MT_VERSION,
            .DEF_VAL_TP = aRndvMtCell.DEF_VAL_TP,
            .DEF_AU_LEVEL = aRndvMtCell.DEF_AU_LEVEL,
            .SAVE_TP = aRndvMtCell.SAVE_TP,
            .SAVE_PP = aRndvMtCell.SAVE_PP,
            .SAVE_PP_VERSION = aRndvMtCell.SAVE_PP_VERSION,
            .SAVE_PR = aRndvMtCell.SAVE_PR,
            .SAVE_PR_VERSION = aRndvMtCell.SAVE_PR_VERSION,
            .SAVE_MT = aRndvMtCell.SAVE_MT,
            .SAVE_MT_VERSION = aRndvMtCell.SAVE_MT_VERSION,
            .SAVE_ID = aRndvMtCell.SAVE_ID,
            .SAVE_ID_VERSION = aRndvMtCell.SAVE_ID_VERSION,
            .UNIT = aRndvMtCell.UNIT,
            .FORMAT = aRndvMtCell.FORMAT,
            .CALC_TP = aRndvMtCell.CALC_TP,
            .CALC_FORMULA = aRndvMtCell.CALC_FORMULA,
            .VALID_CF = aRndvMtCell.VALID_CF,
            .POSTACTION_CF = aRndvMtCell.POSTACTION_CF,
            .MAX_X = aRndvMtCell.MAX_X,
            .MAX_Y = aRndvMtCell.MAX_Y,
            .MULTI_SELECT = aRndvMtCell.MULTI_SELECT,
            .CREATE_NEW = aRndvMtCell.CREATE_NEW,
            .COL_GROUP = aRndvMtCell.COL_GROUP,
            .LOOK_UP_PTR_MTCELL = aRndvMtCell.LOOK_UP_PTR_MTCELL
        }
        Return mtCell
    End Function

    ''' <summary>
    ''' Copies the limits, UNIT and source keys of one measurement range. TransferMeasurementRanges
    ''' replaces MT, VERSION and CP before creating the row.
    ''' </summary>
    Private Function GetMeasurementRangeShallowCopy(aRndvMtMr As RndvMtMr) As RndvMtMr
        Dim measurementRange As New RndvMtMr()
        measurementRange.MT = aRndvMtMr.MT
        measurementRange.VERSION = aRndvMtMr.VERSION
        measurementRange.L_DETECTION_LIMIT = aRndvMtMr.L_DETECTION_LIMIT
        measurementRange.L_DETERM_LIMIT = aRndvMtMr.L_DETERM_LIMIT
        measurementRange.H_DETERM_LIMIT = aRndvMtMr.H_DETERM_LIMIT
        measurementRange.H_DETECTION_LIMIT = aRndvMtMr.H_DETECTION_LIMIT
        measurementRange.UNIT = aRndvMtMr.UNIT
        measurementRange.CP = aRndvMtMr.CP
        Return measurementRange
    End Function

    ''' <summary>
    ''' Copies every column of a spreadsheet cell, keys included. TransferMtCellSpreadSheetCells
    ''' then replaces MT, VERSION and SS_ID.
    ''' </summary>
    Private Function GetShallowCopyRndvMtCellSpreadSheetCell(aRndvMtCellSpreadSheetCell As RndvMtCellSpreadSheetCell) As RndvMtCellSpreadSheetCell
        Dim mtCellSpreadSheetCell As New RndvMtCellSpreadSheetCell() With
        {
            .MT = aRndvMtCellSpreadSheetCell.MT,
            .VERSION = aRndvMtCellSpreadSheetCell.VERSION,
            .SS_ID = aRndvMtCellSpreadSheetCell.SS_ID,
            .WS_ID = aRndvMtCellSpreadSheetCell.WS_ID,
            .ROW_ID = aRndvMtCellSpreadSheetCell.ROW_ID,
            .ID = aRndvMtCellSpreadSheetCell.ID,
            .BACKGROUND = aRndvMtCellSpreadSheetCell.BACKGROUND,
            .BOLD = aRndvMtCellSpreadSheetCell.BOLD,
            .BORDER_BOTTOM_SIZE = aRndvMtCellSpreadSheetCell.BORDER_BOTTOM_SIZE,
            .BORDER_BOTTOM_COLOR = aRndvMtCellSpreadSheetCell.BORDER_BOTTOM_COLOR,
            .BORDER_LEFT_SIZE = aRndvMtCellSpreadSheetCell.BORDER_LEFT_SIZE,
            .BORDER_LEFT_COLOR = aRndvMtCellSpreadSheetCell.BORDER_LEFT_COLOR,
            .BORDER_TOP_SIZE = aRndvMtCellSpreadSheetCell.BORDER_TOP_SIZE,
            .BORDER_TOP_COLOR = aRndvMtCellSpreadSheetCell.BORDER_TOP_COLOR,
            .BORDER_RIGHT_SIZE = aRndvMtCellSpreadSheetCell.BORDER_RIGHT_SIZE,
            .BORDER_RIGHT_COLOR = aRndvMtCellSpreadSheetCell.BORDER_RIGHT_COLOR,
            .COLOR = aRndvMtCellSpreadSheetCell.COLOR,
            .EDITOR = aRndvMtCellSpreadSheetCell.EDITOR,
            .ENABLE = aRndvMtCellSpreadSheetCell.ENABLE,
            .FONT = aRndvMtCellSpreadSheetCell.FONT,
            .FONT_SIZE = aRndvMtCellSpreadSheetCell.FONT_SIZE,
            .FORMAT = aRndvMtCellSpreadSheetCell.FORMAT,
            .FORMULA = aRndvMtCellSpreadSheetCell.FORMULA,
            .ITALIC = aRndvMtCellSpreadSheetCell.ITALIC,
            .LINK = aRndvMtCellSpreadSheetCell.LINK,
            .TEXT_ALIGN = aRndvMtCellSpreadSheetCell.TEXT_ALIGN,
            .UNDERLINE = aRndvMtCellSpreadSheetCell.UNDERLINE,
            .VALUE = aRndvMtCellSpreadSheetCell.VALUE,
            .VERTICAL_ALIGN = aRndvMtCellSpreadSheetCell.VERTICAL_ALIGN,
            .WRAP = aRndvMtCellSpreadSheetCell.WRAP
        }
        Return mtCellSpreadSheetCell
    End Function

End Class
End Namespace
