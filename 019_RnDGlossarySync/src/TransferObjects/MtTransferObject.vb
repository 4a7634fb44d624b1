' Copies one RndvMt entity, typed as ObjectType.MethodDefinition, from a source unit of work to a
' target unit of work, along with the objects it depends on and the rows that hang off it.
' GetAssociatedTransferObjects first builds child transfer objects for the attributes, equipment
' types, parameter profiles, parameter definitions, referenced methods and components that the
' source method and its cells point to. TransferAssociations refuses to run until that has
' happened, then writes the attribute, measurement range and equipment type link rows for the new
' target entity. TransferRelatedData copies every method cell with its list, spin, SQL and
' spreadsheet data. Source rows are found by the source object's MT and VERSION, while new rows
' take MT and VERSION from NewTargetObjectToTransfer and have foreign ids remapped through the
' child transfer objects' target entities.
Imports System.Globalization
Imports System.Data.Entity
Imports RnD.Glossary.Sync.Comparers
Imports RnD.Glossary.Sync.Common
Imports RnD.Glossary.Sync.Exceptions
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Model.Repo.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Common.Interfaces

Namespace TransferObjects
    ''' <summary>
    ''' Versioned transfer object for RndvMt with history entity RndvMtHs: it supplies the
    ''' entity-specific copy, key and repository hooks of the generic base plus the association and
    ''' cell transfer for this entity.
    ''' </summary>
    Public Class MtTransferObject
        Inherits GenericTransferObjectWithversioning(Of RndvMt, RndvMtHs)

        ''' <summary>
        ''' Created in both data-carrying constructors on the same source and target units of work
        ''' as the base; TransferMethodCells uses it to copy a spreadsheet and get back the id it
        ''' receives in the target.
        ''' </summary>
        Private ReadOnly Property mSpreadSheetTransferer As ISpreadSheetTransferer
        ''' <summary>
        ''' Flat list returned by GetAssociatedTransferObjects, built by appending the six typed
        ''' lists below in a fixed order.
        ''' </summary>
        Protected Overridable Property Associations As New List(Of ITransferObject)
        ''' <summary>
        ''' Each typed list is filled by its matching GetAssociated method. Attributes, equipment
        ''' types and components are read back by TransferAssociations, and parameter profiles,
        ''' parameter definitions and methods by the id remapping done during cell transfer.
        ''' </summary>
        Protected Overridable Property AssociatedAttributes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedEquipmentTypes As New List(Of ITransferObject)
        Protected Overridable Property AssociatedParameterProfiles As New List(Of ITransferObject)
        Protected Overridable Property AssociatedParameterDefinitions As New List(Of ITransferObject)
        Protected Overridable Property AssociatedMethods As New List(Of ITransferObject)
        ''' <summary>
        ''' Typed as CpTransferObject rather than ITransferObject, so GetTargetCp and
        ''' TransferMeasurementRanges can read the source and target CP without a cast.
        ''' </summary>
        Protected Overridable Property AssociatedComponents As New List(Of CpTransferObject)

        ''' <summary>
        ''' Set only at the end of GetAssociatedTransferObjects; while it is False,
        ''' TransferAssociations logs and throws a SynchronizationException, which forces
        ''' associations to be gathered before link rows are written.
        ''' </summary>
        Protected Overrides Property GetAssociationsInvoked As Boolean = False

        ''' <summary>
        ''' Shared and computed once per type: the member name picked by the lambda on
        ''' IHasLocalizableValue. It is passed with LookUpMainValuePropertyName to LanguageCreator
        ''' when the default-language value of a copied cell list item is set.
        ''' </summary>
        Protected Shared Property GeneralMainValuePropertyName As String = Utils.GetPropertyName(Of IHasLocalizableValue, String)(Function(y) y.VALUE)

        ''' <summary>
        ''' Shared member name picked from RndvLu, the second name handed to LanguageCreator in
        ''' TransferMethodCellList.
        ''' </summary>
        Protected Shared Property LookUpMainValuePropertyName As String = Utils.GetPropertyName(Of RndvLu, String)(Function(y) y.STRING_VAL)

        ''' <summary>
        ''' Builds the transfer from a sync request DTO; the spreadsheet transferer is bound to the
        ''' same source and target units of work given to the base.
        ''' </summary>
        Public Sub New(aSourceSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(aSourceSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
        End Sub

        ''' <summary>
        ''' Builds the transfer straight from a source entity by wrapping its SHORT_DESC and VERSION
        ''' in a DTO of type MethodDefinition; GetAssociatedMethods uses this to create nested
        ''' transfers for methods referenced by cells.
        ''' </summary>
        Public Sub New(aEntity As RndvMt, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer)
            MyBase.New(New SyncObjectDTO() With {.ShortDescription = aEntity.SHORT_DESC, .Type = ObjectType.MethodDefinition, .Version = aEntity.VERSION}, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
            mSpreadSheetTransferer = New SpreadSheetTransferer(aSourceUoW, aTargetUoW)
        End Sub

        ''' <summary>
        ''' Performs no initialization, so the base state and mSpreadSheetTransferer keep their
        ''' default values.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies the scalar columns of the source entity into a new detached RndvMt. MT and the
        ''' navigation collections are not part of the copy; MT is assigned through one of the
        ''' SetSpecificEntityProperties overloads.
        ''' </summary>
        Protected Overrides Function GetSourceObjectShallowCopy() As RndvMt
            Return New RndvMt() With {.SHORT_DESC = ObjectFromSourceDB.SHORT_DESC,
                    .VERSION = ObjectFromSourceDB.VERSION,
                    .EFFECTIVE_FROM = ObjectFromSourceDB.EFFECTIVE_FROM,
                    .EFFECTIVE_TILL = ObjectFromSourceDB.EFFECTIVE_TILL,
                    .DESCRIPTION = ObjectFromSourceDB.DESCRIPTION,
                    .UNIT = ObjectFromSourceDB.UNIT,
                    .EST_COST = ObjectFromSourceDB.EST_COST,
                    .EST_TIME = ObjectFromSourceDB.EST_TIME,
                    .ACCURACY = ObjectFromSourceDB.ACCURACY,
                    .IS_TEMPLATE = ObjectFromSourceDB.IS_TEMPLATE,
                    .CALIBRATION = ObjectFromSourceDB.CALIBRATION,
                    .AUTORECALC = ObjectFromSourceDB.AUTORECALC,
                    .CONFIRM_COMPLETE = ObjectFromSourceDB.CONFIRM_COMPLETE,
                    .AUTO_CREATE_CELLS = ObjectFromSourceDB.AUTO_CREATE_CELLS,
                    .ME_RESULT_EDITABLE = ObjectFromSourceDB.ME_RESULT_EDITABLE,
                    .EXECUTOR = ObjectFromSourceDB.EXECUTOR,
                    .SOP = ObjectFromSourceDB.SOP,
                    .SOP_VERSION = ObjectFromSourceDB.SOP_VERSION,
                    .PLAUS_LOW = ObjectFromSourceDB.PLAUS_LOW,
                    .PLAUS_HIGH = ObjectFromSourceDB.PLAUS_HIGH,
                    .WINSIZE_X = ObjectFromSourceDB.WINSIZE_X,
                    .WINSIZE_Y = ObjectFromSourceDB.WINSIZE_Y,
                    .SC_LC = ObjectFromSourceDB.SC_LC,
                    .SC_LC_VERSION = ObjectFromSourceDB.SC_LC_VERSION,
                    .DEF_VAL_TP = ObjectFromSourceDB.DEF_VAL_TP,
                    .DEF_AU_LEVEL = ObjectFromSourceDB.DEF_AU_LEVEL,
                    .DEF_VAL = ObjectFromSourceDB.DEF_VAL,
                    .FORMAT = ObjectFromSourceDB.FORMAT,
                    .INHERIT_AU = ObjectFromSourceDB.INHERIT_AU,
                    .LAST_COMMENT = ObjectFromSourceDB.LAST_COMMENT,
                    .MT_CLASS = ObjectFromSourceDB.MT_CLASS,
                    .LOG_HS = ObjectFromSourceDB.LOG_HS,
                    .ALLOW_MODIFY = ObjectFromSourceDB.ALLOW_MODIFY,
                    .ACTIVE = ObjectFromSourceDB.ACTIVE,
                    .LC = ObjectFromSourceDB.LC,
                    .LC_VERSION = ObjectFromSourceDB.LC_VERSION,
                    .SS = ObjectFromSourceDB.SS}
        End Function

        ''' <summary>
        ''' Gives the target entity the MT passed in as aID.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvMt, aID As Decimal)
            aTargetEntity.MT = aID
        End Sub

        ''' <summary>
        ''' Reuses the source entity's MT on the target entity instead of taking a new one.
        ''' </summary>
        Protected Overrides Sub SetSpecificEntityProperties(aTargetEntity As RndvMt, aSourceEntity As RndvMt)
            aTargetEntity.MT = aSourceEntity.MT
        End Sub

        ''' <summary>
        ''' Fills the history row from the target entity, so its MT and VERSION point at what was
        ''' written to the target; WHAT takes the description text of
        ''' What.MethodDefinitionTransferred.
        ''' </summary>
        Protected Overrides Sub SetSpecificHistoryEntityProperties(aTargetEntity As RndvMt, aTargetHistoryEntity As RndvMtHs)
            aTargetHistoryEntity.MT = aTargetEntity.MT
            aTargetHistoryEntity.VERSION = aTargetEntity.VERSION
            aTargetHistoryEntity.WHAT = What.MethodDefinitionTransferred.GetDescription()
        End Sub

        ''' <summary>
        ''' History rows go to the target unit of work's method definition history repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectHistoryRepository As IRepository(Of RndvMtHs)
            Get
                Return TargetUnitOfWork.MethodDefinitionHistoryRepository
            End Get
        End Property

        ''' <summary>
        ''' Main entity rows go to the target unit of work's method definition repository.
        ''' </summary>
        Protected Overrides ReadOnly Property TargetObjectRepository As IRepository(Of RndvMt)
            Get
                Return TargetUnitOfWork.MethodDefinitionRepository
            End Get
        End Property

        ''' <summary>
        ''' Fills the six typed lists from the source object and its cells, then appends them to
        ''' Associations and marks GetAssociationsInvoked so TransferAssociations may run.
        ''' </summary>
        Protected Overrides Function GetAssociatedTransferObjects() As List(Of ITransferObject)
            'What to Transfer Associations (order is important)
            GetAssociatedAttributes()
            GetAssociatedEquipmentTypes()
            GetAssociatedParameterProfiles()
            GetAssociatedParameterDefinitions()
            GetAssociatedMethods()
            GetAssociatedComponents()

            ' The returned list groups entries as attributes, equipment types, parameter profiles,
            ' parameter definitions, methods and components; within each group, entries keep the
            ' order in which they were found.
            Associations.AddRange(AssociatedAttributes)
            Associations.AddRange(AssociatedEquipmentTypes)
            Associations.AddRange(AssociatedParameterProfiles)
            Associations.AddRange(AssociatedParameterDefinitions)
            Associations.AddRange(AssociatedMethods)
            Associations.AddRange(AssociatedComponents)
            GetAssociationsInvoked = True
            Return Associations
        End Function

        ''' <summary>
        ''' Writes the link rows that tie the new target entity to its associated objects. Each
        ''' associated transfer object must already hold its target entity in
        ''' NewTargetObjectToTransfer, because the new rows take their foreign ids from it.
        ''' </summary>
        Protected Overrides Sub TransferAssociations()

            ' Without GetAssociatedTransferObjects the typed lists would be empty and nothing
            ' would be linked, so the call is logged and rejected instead.
            If Not GetAssociationsInvoked Then
                Common.Logger.Instance.Error("Association transfer can not execute without getting associations.")
                Throw New SynchronizationException("Association transfer can not execute without getting associations.")
            End If

            'Transfer Attribute Associations
            For Each aAuTransferObject As AuTransferObject In AssociatedAttributes
                ' The loop converts each AssociatedAttributes entry to AuTransferObject, so only
                ' that type may be stored there.
                TransferMtAuAssociation(aAuTransferObject)
            Next

            'Transfer Measurement Ranges Associations
            For Each aCpTransferObject As CpTransferObject In AssociatedComponents
                ' Measurement ranges are copied per component and filtered by that component's
                ' source CP.
                TransferMeasurementRanges(aCpTransferObject)
            Next

            'Transfer Equipment Types Associations
            For Each aEqTpTransferObject As EqTpTransferObject In AssociatedEquipmentTypes
                ' Both the method-level and the cell-level equipment type links are written for
                ' every equipment type, matching the two sources that GetSetOfAssociatedRndvEqTp
                ' merged.
                TransferMtEqTpAssociation(aEqTpTransferObject)
                TransferMtCellEqTpAssociation(aEqTpTransferObject)
            Next
        End Sub

        ''' <summary>
        ''' Copies only the method cells and their dependent rows; these rely on the associated
        ''' components, profiles, parameters and methods already having target entities.
        ''' </summary>
        Protected Overrides Sub TransferRelatedData()
            TransferMethodCells()
        End Sub

        ''' <summary>
        ''' Reads the source access rights for this MT and VERSION and stores them as EventDetails;
        ''' with no matching rows, EventDetails becomes an empty array rather than Nothing.
        ''' </summary>
        Protected Overrides Sub GetAccessRights(aSourceEntity As RndvMt)
            Dim lAccessRightsEventDetails As New List(Of CustomKeyValuePair(Of String, Object))
            Dim lAllAccessRights = SourceUnitOfWork.MethodDefinitionAccessRights.Read
            Dim lAccessRights = lAllAccessRights.Where(Function(x) x.MT = aSourceEntity.MT AndAlso x.VERSION = aSourceEntity.VERSION)
            If lAccessRights IsNot Nothing AndAlso lAccessRights.Count > 0 Then
                lAccessRightsEventDetails = GetAccessRightsFromList(lAccessRights)
            End If

            EventDetails = lAccessRightsEventDetails.ToArray()
        End Sub

        ''' <summary>
        ''' Takes over the target entity from another MtTransferObject; DirectCast throws
        ''' InvalidCastException when the argument is any other type.
        ''' </summary>
        Protected Overrides Sub SetNewTargetObjectToTransfer(aTransferObject As Object)
            NewTargetObjectToTransfer = DirectCast(aTransferObject, MtTransferObject).NewTargetObjectToTransfer
        End Sub

        ''' <summary>
        ''' Fails the transfer when SyncCommon.LifeCycleExists reports that the lifecycle named by
        ''' SC_LC and SC_LC_VERSION is absent from the target.
        ''' </summary>
        Protected Overrides Sub OperationalLifecycleExists()
            If Not SyncCommon.LifeCycleExists(SourceUnitOfWork, TargetUnitOfWork, ObjectFromSourceDB.SC_LC, ObjectFromSourceDB.SC_LC_VERSION) Then
                ' The source lifecycle is read only to put its NAME into the message; the .Value
                ' calls expect SC_LC and SC_LC_VERSION to be set whenever this branch is reached.
                Dim mOperationalLc = SourceUnitOfWork.LifeCycleRepository.Read.Where(Function(x) x.LC = ObjectFromSourceDB.SC_LC.Value AndAlso x.VERSION = ObjectFromSourceDB.SC_LC_VERSION.Value).FirstOrDefault()
                Logger.Instance.ErrorFormat($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {mOperationalLc.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
                Throw New SynchronizationException($"{SourceSyncObjectDTO.GetIdentityInformation} is not transferable: Required Life-cycle with short description = {mOperationalLc.NAME} and version = {ObjectFromSourceDB.SC_LC_VERSION} does not exist on the target database.")
            End If
        End Sub

        ''' <summary>
        ''' Rewrites the source entity, passed ByRef, so SC_LC and SC_LC_VERSION carry the lifecycle
        ''' resolved in the target. When nothing is resolved, both become zero: a resolved LC 40
        ''' version 2 gives 40 and 2, and Nothing gives 0 and 0.
        ''' </summary>
        Protected Overrides Sub ResolveOperationalLifecycle(ByRef aObjectFromSourceDB As RndvMt)
            Dim mOperationalLifecycle = SyncCommon.ResolveTargetLifeCycle(SourceUnitOfWork, TargetUnitOfWork, aObjectFromSourceDB.SC_LC, aObjectFromSourceDB.SC_LC_VERSION)
            aObjectFromSourceDB.SC_LC = If(mOperationalLifecycle?.LC, Decimal.Zero)
            aObjectFromSourceDB.SC_LC_VERSION = If(mOperationalLifecycle?.VERSION, Decimal.Zero)
        End Sub

        ''' <summary>
        ''' Checks the ids in order and throws on the first equipment type that SyncCommon reports
        ''' missing in the target, naming it by its source short description; a Nothing or empty
        ''' list passes without any check.
        ''' </summary>
        Private Sub CheckIfEquipmentTypesExistInTarget(aEquipmentTypeIds As List(Of Decimal))

            If aEquipmentTypeIds IsNot Nothing AndAlso aEquipmentTypeIds.Count > 0 Then
                For Each aEquipmentTypeId As Decimal In aEquipmentTypeIds

                    If Not SyncCommon.EquipmentTypeExists(SourceUnitOfWork, TargetUnitOfWork, aEquipmentTypeId) Then
                        Dim mEqTpShortDesc As String = GetEquipmentTypeShortDescription(aEquipmentTypeId)
                        Dim mErrorMessage As String = $"{SourceSyncObjectDTO.GetIdentityInformation()} is not transferable: Required Equipment Type with short description = {mEqTpShortDesc} does not exist on the target database."
                        Logger.Instance.Error(mErrorMessage)
                        Throw New SynchronizationException(mErrorMessage)
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Looks up an equipment type in the source by EQ_TP so that its SHORT_DESC can appear in
        ''' error messages.
        ''' </summary>
        Private Function GetEquipmentTypeShortDescription(aEqTpId As Decimal) As String
            Dim mEqTpShortDesc As String = String.Empty
            'Find equipment type short description
            Dim mMtEqTpRes = SourceUnitOfWork.EquipmentTypeRepository.Read.Where(Function(x) x.EQ_TP = aEqTpId).FirstOrDefault()

            mEqTpShortDesc = mMtEqTpRes.SHORT_DESC

            Return mEqTpShortDesc
        End Function

#Region "GetAssociatedTransferObjects"

        ''' <summary>
        ''' Creates one AuTransferObject per distinct attribute; AttributeDefinitionComparer decides
        ''' distinctness inside GetSetOfAssociatedRndvAu.
        ''' </summary>
        Private Sub GetAssociatedAttributes()
            Dim mAssociatedAttributesSet As HashSet(Of RndvAu) = GetSetOfAssociatedRndvAu()

            For Each aAttribute As RndvAu In mAssociatedAttributesSet
                AssociatedAttributes.Add(New AuTransferObject(aAttribute, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Creates one EqTpTransferObject per distinct equipment type, taken from both method-level
        ''' and cell-level links.
        ''' </summary>
        Private Sub GetAssociatedEquipmentTypes()
            Dim mAssociatedEquipmentTypesSet As HashSet(Of RndvEqTp) = GetSetOfAssociatedRndvEqTp()

            For Each aEqTp As RndvEqTp In mAssociatedEquipmentTypesSet
                AssociatedEquipmentTypes.Add(New EqTpTransferObject(aEqTp, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
            Next
        End Sub

        ''' <summary>
        ''' Walks every cell of the source method and collects the parameter profiles named in
        ''' INPUT_PP and SAVE_PP; missing ids and ids of zero or less are skipped.
        ''' </summary>
        Private Sub GetAssociatedParameterProfiles()
            ' Local record of profiles already added, shared by the INPUT and SAVE branches. A
            ' profile referenced by several cells, or by both columns, gets a single
            ' PpTransferObject: two cells with INPUT_PP 5 version 2 and one with SAVE_PP 5 version
            ' 2 yield one entry when ParameterProfileComparer treats them as equal.
            Dim mAssociatedParameterProfiles As New List(Of RndvPp)

            Dim mMtCells = SourceUnitOfWork.MethodDefinitionCellRepository.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray

            If mMtCells IsNot Nothing AndAlso mMtCells.Count > 0 Then
                Dim mParameterProfile As RndvPp
                For Each aMtCell In mMtCells
                    If aMtCell.INPUT_PP.HasValue AndAlso aMtCell.INPUT_PP > 0 Then
                        ' A positive version selects that exact version; a missing, zero or
                        ' negative version is sent to SyncCommon as -1.
                        If aMtCell.INPUT_PP_VERSION.HasValue AndAlso aMtCell.INPUT_PP_VERSION > Decimal.Zero Then
                            mParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, aMtCell.INPUT_PP.Value, aMtCell.INPUT_PP_VERSION)
                        Else
                            'Add the associated with the latest version
                            mParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, aMtCell.INPUT_PP.Value, -1)
                        End If
                        ' Deduplication uses the LINQ Contains overload with
                        ' ParameterProfileComparer, so equality is whatever that comparer defines,
                        ' not reference equality.
                        If Not mAssociatedParameterProfiles.Contains(mParameterProfile, New ParameterProfileComparer) Then
                            AssociatedParameterProfiles.Add(New PpTransferObject(mParameterProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                            mAssociatedParameterProfiles.Add(mParameterProfile)
                        End If
                    End If

                    'save parameter profile
                    If aMtCell.SAVE_PP.HasValue AndAlso aMtCell.SAVE_PP > 0 Then
                        If aMtCell.SAVE_PP_VERSION.HasValue AndAlso aMtCell.SAVE_PP_VERSION > Decimal.Zero Then
                            mParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, aMtCell.SAVE_PP.Value, aMtCell.SAVE_PP_VERSION)
                        Else
                            'Add the associated with the latest version
                            mParameterProfile = SyncCommon.GetParameterProfileByAssocIdAndVersion(SourceUnitOfWork, aMtCell.SAVE_PP.Value, -1)
                        End If
                        If Not mAssociatedParameterProfiles.Contains(mParameterProfile, New ParameterProfileComparer) Then
                            AssociatedParameterProfiles.Add(New PpTransferObject(mParameterProfile, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                            mAssociatedParameterProfiles.Add(mParameterProfile)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Same scheme as GetAssociatedParameterProfiles, applied to INPUT_PR and SAVE_PR; it
        ''' produces PrTransferObject entries deduplicated with ParameterDefinitionComparer.
        ''' </summary>
        Private Sub GetAssociatedParameterDefinitions()
            Dim mAssociatedParameterDefinitions As New List(Of RndvPr)

            Dim mMtCells = SourceUnitOfWork.MethodDefinitionCellRepository.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray

            If mMtCells IsNot Nothing AndAlso mMtCells.Count > 0 Then
                Dim mParameterDefinition As RndvPr
                For Each aMtCell In mMtCells
                    'Input parameter defnition
                    If aMtCell.INPUT_PR.HasValue AndAlso aMtCell.INPUT_PR > 0 Then
                        ' A positive INPUT_PR_VERSION is used as given; anything else becomes -1,
                        ' as in the profile lookup.
                        If aMtCell.INPUT_PR_VERSION.HasValue AndAlso aMtCell.INPUT_PR_VERSION > Decimal.Zero Then
                            mParameterDefinition = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, aMtCell.INPUT_PR.Value, aMtCell.INPUT_PR_VERSION)
                        Else
                            'Add the associated with the latest version
                            mParameterDefinition = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, aMtCell.INPUT_PR.Value, -1)
                        End If
                        If Not mAssociatedParameterDefinitions.Contains(mParameterDefinition, New ParameterDefinitionComparer) Then
                            AssociatedParameterDefinitions.Add(New PrTransferObject(mParameterDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                            mAssociatedParameterDefinitions.Add(mParameterDefinition)
                        End If
                    End If

                    'save parameter definnition
                    If aMtCell.SAVE_PR.HasValue AndAlso aMtCell.SAVE_PR > 0 Then
                        If aMtCell.SAVE_PR_VERSION.HasValue AndAlso aMtCell.SAVE_PR_VERSION > Decimal.Zero Then
                            mParameterDefinition = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, aMtCell.SAVE_PR.Value, aMtCell.SAVE_PR_VERSION)
                        Else
                            'Add the associated with the latest version
                            mParameterDefinition = SyncCommon.GetParameterByAssocIdAndVersion(SourceUnitOfWork, aMtCell.SAVE_PR.Value, -1)
                        End If
                        If Not mAssociatedParameterDefinitions.Contains(mParameterDefinition, New ParameterDefinitionComparer) Then
                            AssociatedParameterDefinitions.Add(New PrTransferObject(mParameterDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                            mAssociatedParameterDefinitions.Add(mParameterDefinition)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Collects the methods that cells reference through INPUT_MT and SAVE_MT, deduplicated
        ''' with MethodDefinitionComparer; each becomes a nested MtTransferObject with its own
        ''' association lists.
        ''' </summary>
        Private Sub GetAssociatedMethods()
            Dim mAssociatedMethods As New List(Of RndvMt)

            Dim mMtCells = SourceUnitOfWork.MethodDefinitionCellRepository.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray

            If mMtCells IsNot Nothing AndAlso mMtCells.Count > 0 Then
                Dim mMethodDefinition As RndvMt
                For Each aMtCell In mMtCells
                    'Input method
                    If aMtCell.INPUT_MT.HasValue AndAlso aMtCell.INPUT_MT > 0 Then
                        If aMtCell.INPUT_MT_VERSION.HasValue AndAlso aMtCell.INPUT_MT_VERSION > Decimal.Zero Then
                            mMethodDefinition = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, aMtCell.INPUT_MT.Value, aMtCell.INPUT_MT_VERSION)
                        Else
                            'Add the associated with the latest version
                            mMethodDefinition = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, aMtCell.INPUT_MT.Value, -1)
                        End If
                        If Not mAssociatedMethods.Contains(mMethodDefinition, New MethodDefinitionComparer) Then
                            ' Built with the entity constructor, so the nested transfer gets a DTO
                            ' carrying the referenced method's SHORT_DESC and VERSION.
                            AssociatedMethods.Add(New MtTransferObject(mMethodDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                            mAssociatedMethods.Add(mMethodDefinition)
                        End If
                    End If

                    'save method
                    If aMtCell.SAVE_MT.HasValue AndAlso aMtCell.SAVE_MT > 0 Then
                        If aMtCell.SAVE_MT_VERSION.HasValue AndAlso aMtCell.SAVE_MT_VERSION > Decimal.Zero Then
                            mMethodDefinition = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, aMtCell.SAVE_MT.Value, aMtCell.SAVE_MT_VERSION)
                        Else
                            'Add the associated with the latest version
                            mMethodDefinition = SyncCommon.GetMethodByAssocIdAndVersion(SourceUnitOfWork, aMtCell.SAVE_MT.Value, -1)
                        End If
                        If Not mAssociatedMethods.Contains(mMethodDefinition, New MethodDefinitionComparer) Then
                            AssociatedMethods.Add(New MtTransferObject(mMethodDefinition, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, StatusModifierApi, LanguageEntityTransferer))
                            mAssociatedMethods.Add(mMethodDefinition)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds one CpTransferObject per measurement range row of this MT and VERSION, looking the
        ''' component up in the source by the row's CP.
        ''' </summary>
        Private Sub GetAssociatedComponents()
            Dim mAssociatedCps As RndvCp

            Dim mMeasurementRanges = SourceUnitOfWork.MethodDefinitionMeasurementRangesRepository.Read.Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray()

            If mMeasurementRanges IsNot Nothing AndAlso mMeasurementRanges.Count > 0 Then
                For Each aMeasurementRange In mMeasurementRanges
                    ' FirstOrDefault yields the first component with a matching CP, or Nothing
                    ' when there is none.
                    mAssociatedCps = SourceUnitOfWork.ComponentRepository.Read().FirstOrDefault(Function(x) x.CP = aMeasurementRange.CP)
                    AssociatedComponents.Add(New CpTransferObject(mAssociatedCps, SourceUnitOfWork, TargetUnitOfWork, SyncCommon, LanguageEntityTransferer))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Resolves each RndvMtAu link of the source entity to its attribute through SyncCommon,
        ''' using AU and AU_VERSION as stored; the HashSet with AttributeDefinitionComparer drops
        ''' duplicates.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvAu() As HashSet(Of RndvAu)
            Dim toReturn = New HashSet(Of RndvAu)(New AttributeDefinitionComparer())

            For Each aMtAu In ObjectFromSourceDB.RndvMtAu
                Dim mAttributeDefinition = SyncCommon.GetAttributeByAssocIdAndVersion(SourceUnitOfWork, aMtAu.AU, aMtAu.AU_VERSION)
                toReturn.Add(mAttributeDefinition)
            Next

            Return toReturn
        End Function

        ''' <summary>
        ''' Merges the equipment types from the method's RndvMtEqTp links and from its cell
        ''' equipment type rows into one set, so a type linked in both places is transferred once.
        ''' </summary>
        Private Function GetSetOfAssociatedRndvEqTp() As HashSet(Of RndvEqTp)
            Dim toReturn = New HashSet(Of RndvEqTp)(New EquipmentTypeDefinitionComparer)

            'Method - Equipment types
            For Each aMtEqTp In ObjectFromSourceDB.RndvMtEqTp
                Dim mEqTp = SyncCommon.GetEquipmentTypeByAssocId(SourceUnitOfWork, aMtEqTp.EQ_TP)
                toReturn.Add(mEqTp)
            Next

            'Method - Cell - Equipment types
            Dim mMtCellEqTps = SourceUnitOfWork.MethodDefinitionCellEquipmentTypes.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray
            For Each aMtCellEqTp In mMtCellEqTps
                Dim mEqTp = SyncCommon.GetEquipmentTypeByAssocId(SourceUnitOfWork, aMtCellEqTp.EQ_TP)
                toReturn.Add(mEqTp)
            Next
            Return toReturn
        End Function

#End Region

#Region "TransferAssociations"

        ''' <summary>
        ''' For one associated attribute, recreates every RndvMtAu row of the source entity whose AU
        ''' matches that attribute's source AU, pointing the copies at the target method and the
        ''' target attribute.
        ''' </summary>
        Private Sub TransferMtAuAssociation(aAssociatedAuTransferObject As AuTransferObject)
            Dim mAssociatedAu As List(Of RndvMtAu) = ObjectFromSourceDB.RndvMtAu.
                Where(Function(x) _
                          x.MT = ObjectFromSourceDB.MT AndAlso
                          x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                          x.AU = aAssociatedAuTransferObject.ObjectFromSourceDB.AU).ToList
            For Each aRndvMtAu In mAssociatedAu
                ' AU_VERSION -1 stays -1; any other version is replaced by the target attribute's
                ' VERSION, so source AU_VERSION 3 with a target attribute of version 1 gives 1.
                ' IIf evaluates both branches, so the attribute's NewTargetObjectToTransfer must
                ' be set even for -1 rows.
                Dim newTargetAuVersion = Convert.ToDecimal(IIf(aRndvMtAu.AU_VERSION = Decimal.MinusOne, -1, aAssociatedAuTransferObject.NewTargetObjectToTransfer.VERSION), CultureInfo.InvariantCulture)
                Dim mNewAssociatedAu As RndvMtAu = New RndvMtAu With {
                    .MT = NewTargetObjectToTransfer.MT,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .AU = aAssociatedAuTransferObject.NewTargetObjectToTransfer.AU,
                    .AU_VERSION = newTargetAuVersion,
                    .AUSEQ = aRndvMtAu.AUSEQ,
                    .VALUE = aRndvMtAu.VALUE
                    }
                ' AUSEQ and VALUE are carried over unchanged; the language entities of the source
                ' row are copied to the new row after it is created.
                TargetUnitOfWork.MethodDefinitionAttributesRepository.Create(mNewAssociatedAu)
                TransferLanguageEntities(aRndvMtAu, mNewAssociatedAu)
            Next

        End Sub

        ''' <summary>
        ''' Copies every cell of the source method to the target method and remaps its references to
        ''' other objects. It then copies each cell's list, spin and SQL rows, plus the spreadsheet
        ''' data for spreadsheet cells.
        ''' </summary>
        Private Sub TransferMethodCells()
            Dim mRndvMtCells =
                SourceUnitOfWork.MethodDefinitionCellRepository.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION).ToArray

            If mRndvMtCells IsNot Nothing AndAlso mRndvMtCells.Count > 0 Then
                For Each aRndvMtCell In mRndvMtCells
                    ' The shallow copy carries the source INPUT and SAVE ids and all version
                    ' columns; the lines below overwrite the ids, while the version columns keep
                    ' their source values.
                    Dim mNewRndvMtCell = GetMethodCellShallowCopy(aRndvMtCell)

                    ' CP is not part of the shallow copy; it is set here from the associated
                    ' components and stays Nothing when the source cell has none or it is not
                    ' among them.
                    mNewRndvMtCell.CP = GetTargetCp(aRndvMtCell.CP)
                    mNewRndvMtCell.MT = NewTargetObjectToTransfer.MT
                    mNewRndvMtCell.VERSION = NewTargetObjectToTransfer.VERSION
                    ' The cell number stays the same in the target, which is why child rows
                    ' receive mNewRndvMtCell.CELL and still line up with the source cell number.
                    mNewRndvMtCell.CELL = aRndvMtCell.CELL
                    ' Each id is swapped for the id of the matching associated object's target
                    ' entity; unmatched, Nothing, zero or negative ids pass through unchanged.
                    mNewRndvMtCell.INPUT_PP = GetNewInputSavePpId(mNewRndvMtCell.INPUT_PP)
                    mNewRndvMtCell.SAVE_PP = GetNewInputSavePpId(mNewRndvMtCell.SAVE_PP)

                    mNewRndvMtCell.INPUT_PR = GetNewInputSavePrId(mNewRndvMtCell.INPUT_PR)
                    mNewRndvMtCell.INPUT_MT = GetNewInputSaveMtId(mNewRndvMtCell.INPUT_MT)
                    mNewRndvMtCell.SAVE_PR = GetNewInputSavePrId(mNewRndvMtCell.SAVE_PR)
                    mNewRndvMtCell.SAVE_MT = GetNewInputSaveMtId(mNewRndvMtCell.SAVE_MT)

                    ' Transfer method cell
                    TargetUnitOfWork.MethodDefinitionCellRepository.Create(mNewRndvMtCell)
                    ' Language entities and child rows are copied only after the cell itself has
                    ' been created in the target.
                    TransferLanguageEntities(aRndvMtCell, mNewRndvMtCell)
                    'Transfer related data
                    TransferMethodCellList(aRndvMtCell, mNewRndvMtCell.CELL)
                    TransferMethodCellSpin(aRndvMtCell, mNewRndvMtCell.CELL)
                    TransferMethodCellSql(aRndvMtCell, mNewRndvMtCell.CELL)
                    ' Spreadsheet cells also need their spreadsheet; a missing source spreadsheet
                    ' row aborts the whole transfer with a SynchronizationException.
                    If aRndvMtCell.CELL_TP = CellType.SpreadSheet Then
                        Dim mRndvMtCellSpreadSheet = SourceUnitOfWork.MethodDefinitionCellSpreadSheet.Read.FirstOrDefault(Function(x) x.MT = aRndvMtCell.MT AndAlso x.VERSION = aRndvMtCell.VERSION AndAlso x.CELL = aRndvMtCell.CELL)
                        If mRndvMtCellSpreadSheet Is Nothing Then Throw New SynchronizationException("Association of type ""{0}"" with id ""{1}"" and version ""{2}"" not found", ObjectType.SpreadSheet.ToString(), aRndvMtCell.CELL.ToString(CultureInfo.InvariantCulture), aRndvMtCell.VERSION.ToString(CultureInfo.InvariantCulture))
                        ' The spreadsheet transferer copies the spreadsheet and returns its new id
                        ' in the target. That id then links the target cell to the copy and
                        ' becomes SS_ID of the copied spreadsheet cells.
                        Dim mNewTargetSpreadSheetId = mSpreadSheetTransferer.TransferSpreadSheet(mRndvMtCellSpreadSheet.ID)
                        Dim mNewRndvMtCellSpreadSheet = TransferMtCellSpreadSheetAssociatedData(mNewRndvMtCell, mNewTargetSpreadSheetId)
                        TransferMtCellSpreadSheetCells(mRndvMtCellSpreadSheet.ID, mNewRndvMtCellSpreadSheet)
                    End If

                Next
            End If
        End Sub

        ''' <summary>
        ''' Creates the row that links the target cell (MT, VERSION, CELL) to the spreadsheet id in
        ''' the target, and returns it so its MT, VERSION and ID can be reused for the spreadsheet
        ''' cells.
        ''' </summary>
        Private Function TransferMtCellSpreadSheetAssociatedData(aMtCellTarget As RndvMtCell, aSpreadSheetIdInTarget As Decimal) As RndvMtCellSpreadSheet
            'note: this method should not be called directly from a sync method
            Dim newRndvMtCellSpreadSheet = New RndvMtCellSpreadSheet With {
                .MT = aMtCellTarget.MT,
                .VERSION = aMtCellTarget.VERSION,
                .CELL = aMtCellTarget.CELL,
                .ID = aSpreadSheetIdInTarget
            }
            TargetUnitOfWork.MethodDefinitionCellSpreadSheet.Create(newRndvMtCellSpreadSheet)
            Return newRndvMtCellSpreadSheet
        End Function

        ''' <summary>
        ''' Copies every spreadsheet cell row whose SS_ID is the source spreadsheet id, switching
        ''' MT, VERSION and SS_ID to those of the target link row; WS_ID, ROW_ID and ID keep their
        ''' source values.
        ''' </summary>
        Private Sub TransferMtCellSpreadSheetCells(aSpreadSheetIdFromSource As Decimal, aTargetSs As RndvMtCellSpreadSheet)
            Dim lSourceSsCellsList = SourceUnitOfWork.MethodDefinitionCellSpreadSheetCell.Read.Where(Function(x) x.SS_ID = aSpreadSheetIdFromSource).ToList()
            For Each aSourceSsCell As RndvMtCellSpreadSheetCell In lSourceSsCellsList
                Dim mNewTargetRndvMtCellSpreadSheetCell As RndvMtCellSpreadSheetCell = GetShallowCopyRndvMtCellSpreadSheetCell(aSourceSsCell)
                mNewTargetRndvMtCellSpreadSheetCell.MT = aTargetSs.MT
                mNewTargetRndvMtCellSpreadSheetCell.VERSION = aTargetSs.VERSION
                mNewTargetRndvMtCellSpreadSheetCell.SS_ID = aTargetSs.ID
                TargetUnitOfWork.MethodDefinitionCellSpreadSheetCell.Create(mNewTargetRndvMtCellSpreadSheetCell)
            Next
        End Sub

        ''' <summary>
        ''' Maps a source CP to the CP of the matching associated component's target entity,
        ''' preferring ObjectFromTargetDB and falling back to NewTargetObjectToTransfer. Source CP
        ''' 12 matched to a component whose target CP is 30 returns 30. A CP with no associated
        ''' component returns Nothing, and a match with neither target entity set throws.
        ''' </summary>
        Private Function GetTargetCp(aCp As Decimal?) As Decimal?
            If aCp IsNot Nothing Then
                Dim mSourceCpTransferObject = AssociatedComponents.SingleOrDefault(Function(x) x.ObjectFromSourceDB.CP.Equals(aCp))
                If mSourceCpTransferObject IsNot Nothing Then
                    Dim mTargetDbCp = If(mSourceCpTransferObject.ObjectFromTargetDB, mSourceCpTransferObject.NewTargetObjectToTransfer)
                    If mTargetDbCp Is Nothing Then Throw New SynchronizationException("The component not found on target database.")
                    Return mTargetDbCp.CP
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Copies the measurement ranges of this MT and VERSION that belong to one associated
        ''' component, pointing them at the target method and that component's target CP.
        ''' </summary>
        Private Sub TransferMeasurementRanges(aAssociatedCpTransferObject As CpTransferObject)
            Dim mMeasurementRanges = SourceUnitOfWork.MethodDefinitionMeasurementRangesRepository.Read.Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso x.VERSION = ObjectFromSourceDB.VERSION AndAlso x.CP = aAssociatedCpTransferObject.ObjectFromSourceDB.CP).ToArray()
            If mMeasurementRanges IsNot Nothing AndAlso mMeasurementRanges.Count > 0 Then
                For Each aMeasurementRange In mMeasurementRanges
                    ' The limits and UNIT come from the shallow copy unchanged; only MT, VERSION
                    ' and CP are replaced.
                    Dim mNewMeasurementRanges = GetMeasurementRangeShallowCopy(aMeasurementRange)
                    mNewMeasurementRanges.MT = NewTargetObjectToTransfer.MT
                    mNewMeasurementRanges.VERSION = NewTargetObjectToTransfer.VERSION
                    mNewMeasurementRanges.CP = aAssociatedCpTransferObject.NewTargetObjectToTransfer.CP
                    TargetUnitOfWork.MethodDefinitionMeasurementRangesRepository.Create(mNewMeasurementRanges)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Recreates the method-level equipment type links for one associated equipment type,
        ''' keeping SEQ and using the target EQ_TP.
        ''' </summary>
        Private Sub TransferMtEqTpAssociation(aAssociatedEqTpTransferObject As EqTpTransferObject)
            Dim mAssociatedEqTps = SourceUnitOfWork.MethodDefinitionEquipmentTypes.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                      x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                      x.EQ_TP = aAssociatedEqTpTransferObject.ObjectFromSourceDB.EQ_TP).ToArray

            If mAssociatedEqTps IsNot Nothing AndAlso mAssociatedEqTps.Count > 0 Then
                For Each aMtEqTp In mAssociatedEqTps
                    Dim mNewAssociatedEqTp As RndvMtEqTp = New RndvMtEqTp With {
                        .MT = NewTargetObjectToTransfer.MT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .SEQ = aMtEqTp.SEQ,
                        .EQ_TP = aAssociatedEqTpTransferObject.NewTargetObjectToTransfer.EQ_TP
                        }
                    TargetUnitOfWork.MethodDefinitionEquipmentTypes.Create(mNewAssociatedEqTp)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Recreates the cell-level equipment type links for one equipment type; CELL keeps its
        ''' source value, which matches the unchanged cell numbers of the copied cells.
        ''' </summary>
        Private Sub TransferMtCellEqTpAssociation(aAssociatedEqTpTransferObject As EqTpTransferObject)
            Dim mAssociatedMtCellEqTps = SourceUnitOfWork.MethodDefinitionCellEquipmentTypes.Read.
                Where(Function(x) x.MT = ObjectFromSourceDB.MT AndAlso
                      x.VERSION = ObjectFromSourceDB.VERSION AndAlso
                      x.EQ_TP = aAssociatedEqTpTransferObject.ObjectFromSourceDB.EQ_TP).ToArray

            If mAssociatedMtCellEqTps IsNot Nothing AndAlso mAssociatedMtCellEqTps.Count > 0 Then
                For Each aMtCellEqTp In mAssociatedMtCellEqTps
                    Dim mNewAssociatedMtCellEqTp As RndvMtCellEqTp = New RndvMtCellEqTp With {
                        .MT = NewTargetObjectToTransfer.MT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .CELL = aMtCellEqTp.CELL,
                        .SEQ = aMtCellEqTp.SEQ,
                        .EQ_TP = aAssociatedEqTpTransferObject.NewTargetObjectToTransfer.EQ_TP
                        }
                    TargetUnitOfWork.MethodDefinitionCellEquipmentTypes.Create(mNewAssociatedMtCellEqTp)
                Next
            End If


        End Sub

        ''' <summary>
        ''' Translates a parameter profile id from a cell to the target PP; the first
        ''' AssociatedParameterProfiles entry with that source PP decides. Id 7 with an entry
        ''' mapping PP 7 to 12 returns 12, while 7 with no entry, 0 or Nothing comes back unchanged.
        ''' </summary>
        Private Function GetNewInputSavePpId(aOldId As Decimal?) As Decimal?
            Dim toReturn = aOldId
            If aOldId IsNot Nothing AndAlso aOldId.Value > 0 Then
                For Each aAssociatedPpTransferObject As PpTransferObject In AssociatedParameterProfiles
                    If aAssociatedPpTransferObject.ObjectFromSourceDB.PP = aOldId Then
                        toReturn = New Decimal?(aAssociatedPpTransferObject.NewTargetObjectToTransfer.PP)
                        Exit For
                    End If
                Next
            End If
            Return toReturn
        End Function

        ''' <summary>
        ''' Same lookup for method ids over AssociatedMethods, returning the nested
        ''' MtTransferObject's target MT.
        ''' </summary>
        Private Function GetNewInputSaveMtId(aOldId As Decimal?) As Decimal?
            Dim toReturn = aOldId
            If aOldId IsNot Nothing AndAlso aOldId.Value > 0 Then
                For Each aAssociatedMtTransferObject As MtTransferObject In AssociatedMethods
                    If aAssociatedMtTransferObject.ObjectFromSourceDB.MT = aOldId Then
                        toReturn = New Decimal?(aAssociatedMtTransferObject.NewTargetObjectToTransfer.MT)
                        Exit For
                    End If
                Next
            End If
            Return toReturn
        End Function

        ''' <summary>
        ''' Same lookup for parameter definition ids over AssociatedParameterDefinitions, returning
        ''' the target PR.
        ''' </summary>
        Private Function GetNewInputSavePrId(aOldId As Decimal?) As Decimal?
            Dim toReturn = aOldId
            If aOldId IsNot Nothing AndAlso aOldId.Value > 0 Then
                For Each aAssociatedPrTransferObject As PrTransferObject In AssociatedParameterDefinitions
                    If aAssociatedPrTransferObject.ObjectFromSourceDB.PR = aOldId Then
                        toReturn = New Decimal?(aAssociatedPrTransferObject.NewTargetObjectToTransfer.PR)
                        Exit For
                    End If
                Next
            End If
            Return toReturn
        End Function
#End Region

#Region "Transfer Related Data Of MtCell"

        ''' <summary>
        ''' Copies the list items of one source cell to the target cell id, under the target
        ''' method's MT and VERSION.
        ''' </summary>
        Private Sub TransferMethodCellList(aSourceRndvMtCell As RndvMtCell, ByVal aTargetCellID As Decimal)
            Dim mModelDbType As Type = GetType(RndvMtCellList)
            Dim mSourceListItems = SourceUnitOfWork.MethodDefinitionCellListRepository.Read.Where(Function(x) x.CELL = aSourceRndvMtCell.CELL AndAlso x.MT = aSourceRndvMtCell.MT AndAlso x.VERSION = aSourceRndvMtCell.VERSION).ToArray
            If mSourceListItems IsNot Nothing AndAlso mSourceListItems.Count > 0 Then
                For Each aSourceListItem In mSourceListItems
                    Dim mNewListItem = New RndvMtCellList() With {
                            .MT = NewTargetObjectToTransfer.MT,
                            .VERSION = NewTargetObjectToTransfer.VERSION,
                            .CELL = aTargetCellID,
                            .INDEX_X = aSourceListItem.INDEX_X,
                            .INDEX_Y = aSourceListItem.INDEX_Y,
                            .VALUE_F = aSourceListItem.VALUE_F,
                            .VALUE_S = aSourceListItem.VALUE_S,
                            .SELECTED = aSourceListItem.SELECTED
                        }
                    ' Before the row is created, the property that LanguageCreator resolves for
                    ' RndvMtCellList from the two shared property names is set on the new item to
                    ' the source VALUE_S.
                    Call LanguageCreator.GetDefaultLanguageProperty(mModelDbType, GeneralMainValuePropertyName, LookUpMainValuePropertyName).SetValue(mNewListItem, aSourceListItem.VALUE_S)

                    TargetUnitOfWork.MethodDefinitionCellListRepository.Create(mNewListItem)
                    ' Language entities of the source item are copied onto the created item.
                    TransferLanguageEntities(aSourceListItem, mNewListItem)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies every spin settings row of one source cell, including the low and high values
        ''' with their types and levels, to the target cell.
        ''' </summary>
        Private Sub TransferMethodCellSpin(aSourceRndvMtCell As RndvMtCell, ByVal aTargetCellID As Decimal)
            Dim mSourceRndvMtCellSpin = SourceUnitOfWork.MethodDefinitionCellSpinRepository.Read.Where(Function(x) x.MT = aSourceRndvMtCell.MT AndAlso x.VERSION = aSourceRndvMtCell.VERSION AndAlso x.CELL = aSourceRndvMtCell.CELL).ToArray
            If mSourceRndvMtCellSpin IsNot Nothing AndAlso mSourceRndvMtCellSpin.Count > 0 Then
                For Each aSourceRndvMtCellSpin In mSourceRndvMtCellSpin
                    Dim mNewRndvMtCellSpin As New RndvMtCellSpin With {
                        .MT = NewTargetObjectToTransfer.MT,
                        .VERSION = NewTargetObjectToTransfer.VERSION,
                        .CELL = aTargetCellID,
                        .CIRCULAR = aSourceRndvMtCellSpin.CIRCULAR,
                        .INCR = aSourceRndvMtCellSpin.INCR,
                        .LOW_VAL_TP = aSourceRndvMtCellSpin.LOW_VAL_TP,
                        .LOW_VAL = aSourceRndvMtCellSpin.LOW_VAL,
                        .LOW_AU_LEVEL = aSourceRndvMtCellSpin.LOW_AU_LEVEL,
                        .HIGH_VAL_TP = aSourceRndvMtCellSpin.HIGH_VAL_TP,
                        .HIGH_VAL = aSourceRndvMtCellSpin.HIGH_VAL,
                        .HIGH_AU_LEVEL = aSourceRndvMtCellSpin.HIGH_AU_LEVEL
                        }
                    TargetUnitOfWork.MethodDefinitionCellSpinRepository.Create(mNewRndvMtCellSpin)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies the SQL text of one source cell; only the first matching row is taken, and cells
        ''' without one are skipped.
        ''' </summary>
        Private Sub TransferMethodCellSql(aSourceRndvMtCell As RndvMtCell, ByVal aTargetCellID As Decimal)
            Dim mSourceRndvMtCellSql = SourceUnitOfWork.MethodDefinitionCellSqlRepository.Read.Where(Function(x) x.MT = aSourceRndvMtCell.MT AndAlso x.VERSION = aSourceRndvMtCell.VERSION AndAlso x.CELL = aSourceRndvMtCell.CELL).FirstOrDefault()
            If mSourceRndvMtCellSql IsNot Nothing Then
                Dim mNewRndvMtCellSql As New RndvMtCellSql With {
                    .MT = NewTargetObjectToTransfer.MT,
                    .VERSION = NewTargetObjectToTransfer.VERSION,
                    .SQLTEXT = mSourceRndvMtCellSql.SQLTEXT,
                    .CELL = aTargetCellID
                    }
                TargetUnitOfWork.MethodDefinitionCellSqlRepository.Create(mNewRndvMtCellSql)
            End If
        End Sub

        ''' <summary>
        ''' Field-by-field copy of a cell. CP is not copied and is set by TransferMethodCells, and
        ''' LOOK_UP_PTR_MTCELL is taken as is, without remapping.
        ''' </summary>
        Private Function GetMethodCellShallowCopy(aRndvMtCell As RndvMtCell) As RndvMtCell
            Return New RndvMtCell() With {.MT = aRndvMtCell.MT,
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
                    .LOOK_UP_PTR_MTCELL = aRndvMtCell.LOOK_UP_PTR_MTCELL}
        End Function

        ''' <summary>
        ''' Copy of a measurement range; TransferMeasurementRanges then overwrites MT, VERSION and
        ''' CP.
        ''' </summary>
        Private Function GetMeasurementRangeShallowCopy(aRndvMtMr As RndvMtMr) As RndvMtMr
            Return New RndvMtMr() With {.MT = aRndvMtMr.MT,
                    .VERSION = aRndvMtMr.VERSION,
                    .L_DETECTION_LIMIT = aRndvMtMr.L_DETECTION_LIMIT,
                    .L_DETERM_LIMIT = aRndvMtMr.L_DETERM_LIMIT,
                    .H_DETERM_LIMIT = aRndvMtMr.H_DETERM_LIMIT,
                    .H_DETECTION_LIMIT = aRndvMtMr.H_DETECTION_LIMIT,
                    .UNIT = aRndvMtMr.UNIT,
                    .CP = aRndvMtMr.CP}
        End Function

        ''' <summary>
        ''' Copy of a spreadsheet cell with its formatting, value and formula;
        ''' TransferMtCellSpreadSheetCells then overwrites MT, VERSION and SS_ID.
        ''' </summary>
        Private Function GetShallowCopyRndvMtCellSpreadSheetCell(aRndvMtCellSpreadSheetCell As RndvMtCellSpreadSheetCell) As RndvMtCellSpreadSheetCell
            Return New RndvMtCellSpreadSheetCell() With {.MT = aRndvMtCellSpreadSheetCell.MT,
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
        End Function

#End Region

    End Class
End Namespace
