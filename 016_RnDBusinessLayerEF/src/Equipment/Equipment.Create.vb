' Creates and saves equipment records in the Entity Framework context held by Session, and records
' when equipment is used. CreateEquipment builds an unsaved DTO from defaults. UpdateEquipment
' compares a new DTO with an old one, writes the main record through UpdateOrAddEquipmentRecord,
' and then passes each sub-collection to a lazily created manager. Each time a manager reports a
' change, it stamps LAST_MODIFIED and resets TRANSFERRED. The HandleEquipmentUsed methods run for
' saved methods and method cells: they validate, take a named lock per equipment version, and
' record usage events and a recomputed warning level. Entity lookups search the context's Local
' cache before FindFast.
Imports RnD.BusinessLayer.EF.Utilities
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.EquipmentType
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Equipment
Partial Public Class Equipment

#Region "Static Methods"

    ''' <summary>
    ''' Returns a DTO for an equipment that does not exist yet. A transient entity gets its defaults
    ''' from SetDefaultProperties and is mapped into the DTO, but the entity is never added to the
    ''' context. Nothing is persisted until UpdateEquipment is called with this DTO.
    ''' </summary>
    Friend Function CreateEquipment() As EquipmentFullDTO Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.CreateEquipment
        Dim lEquipmentDto = New EquipmentFullDTO()
        Dim lEquipmentEntity = New RndvEq()

        ' SetDefaultProperties sets VERSION to 1 and does not set EQ. UpdateEquipment relies on
        ' this: its new-equipment check looks for ID 0 together with version 1.
        SetDefaultProperties(lEquipmentEntity)
        CustomMapper.Map(lEquipmentEntity, lEquipmentDto)

        Dim lAccessRightsManager As AccessRightsManager = New AccessRightsManager(Session)

        ' Initial access rights come from the access-rights manager for the Equipment object type.
        ' The listed collections start as empty lists, so callers can add items to them directly.
        lEquipmentDto.AccessRights = lAccessRightsManager.GetInitialAccessRights(ObjectType.Equipment)
        lEquipmentDto.Attributes = New List(Of AttributeDTO)
        lEquipmentDto.EquipmentTypes = New List(Of EquipmentTypeLinkDTO)
        lEquipmentDto.DetailedProperties = New List(Of EquipmentProperty)
        lEquipmentDto.Equipments = New List(Of EquipmentHeaderDTO)

        Return lEquipmentDto
    End Function

    ''' <summary>
    ''' Updates an existing <see cref="EquipmentFullDTO">Equipment</see> using the provided information.
    ''' When <paramref name="aNewEquipment"/>'s id is 0 and version is 1 a new Equipment will be created and the id will be assigned.
    ''' </summary>
    ''' <param name="aNewEquipment">An instance of <see cref="EquipmentFullDTO"/> with the updated information</param>
    ''' <param name="aOldEquipment">An instance of <see cref="EquipmentFullDTO"/> with the old information</param>
    ''' <returns>No return value.</returns>
    ''' <exception cref="BusinessException">Thrown when:
    ''' <list type="bullet">
    '''     <item>Equipment to be updated is not Editable.</item>
    '''     <item>An Equipment with the same short description already exists.</item>
    ''' </list>
    ''' </exception>
    Friend Sub UpdateEquipment(aNewEquipment As EquipmentFullDTO, aOldEquipment As EquipmentFullDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.UpdateEquipment
        ' Becomes True only when a new ID is generated below. It makes the access-rights,
        ' attribute and measurement-range steps treat the old lists as empty.
        Dim lNewIsEquipment As Boolean = False
        ' This comparer is configured for EquipmentFullDTO and is used for the main-properties
        ' check further down.
        Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(EquipmentFullDTO))

        ' This lookup runs before any new ID is assigned, so for a new equipment it searches with
        ' ID 0. Every later LAST_MODIFIED/TRANSFERRED stamp applies only when this lookup returned
        ' an entity.
        Dim lEquipmentEntity = Session.Context.RndvEq.FindFast(Session.Context, aNewEquipment.ID, aNewEquipment.ObjectVersion)

        ' ID 0 with version 1 marks a new equipment. The ID is replaced with the next RndvEq
        ' sequence value before authorization and before every child update, so all of them see
        ' the generated ID.
        If aNewEquipment.ObjectVersion.Value = 1 AndAlso aNewEquipment.ID.Value = 0 Then
            aNewEquipment.ID = SequenceGenerator.GetSequence(Of RndvEq)()
            lNewIsEquipment = True
        Else
            ' An existing equipment whose AllowModify is not Yes is read-only except for
            ' translations. Without Write access the save is rejected. With Write access, only the
            ' equipment and intervention translations are saved, and the method returns before any
            ' other part is touched.
            If lEquipmentEntity IsNot Nothing AndAlso aNewEquipment.AllowModify <> AllowModify.Yes Then
                If aNewEquipment.AccessRight <> RnD.Common.Enums.AccessRight.Write Then
                    Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                Else
                    Dim lTranslationsUpdated = UpdateTranslationsFor_Equipment_IfNeeded(aNewEquipment, aOldEquipment)
                    Dim lInterventionsUpdated = UpdateTranslationsFor_Interventions_IfNeeded(aNewEquipment, aOldEquipment)

                    ' If neither translation set changed, the save is still rejected as
                    ' ReadOnlyItem. A read-only equipment can therefore only be saved with
                    ' translation edits.
                    If lTranslationsUpdated Or lInterventionsUpdated Then
                        lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                        lEquipmentEntity.TRANSFERRED = NullableBool.False
                    Else
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If

                    Exit Sub
                End If
            End If
        End If

        ' Authorization runs after the read-only branch and after any ID assignment. A refusal
        ' throws with the authorizer's own message.
        Dim lAuthorization As ObjectAuthorization
        lAuthorization = Session.Authorizer.GetEquipmentAuthorization(aNewEquipment)
        If Not lAuthorization.IsAuthorized Then
            Throw New BusinessException(lAuthorization.AuthorizationResultMessage)
        End If

        ' The main record is written only when the comparer finds at least one difference between
        ' the whole new DTO and the whole old DTO.
        Dim lEquipmentMainPropertiesChanged = lComparer.Compare(aNewEquipment, aOldEquipment).Differences.Any

        If lEquipmentMainPropertiesChanged Then
            ' When this inserts a new record, it also empties aOldEquipment.AccessRights, so the
            ' access-rights step below sees every current right as an addition.
            UpdateOrAddEquipmentRecord(aNewEquipment, aOldEquipment)
        End If

        ' Update AccessRights
        Dim lNewAccessRights = If(aNewEquipment.AccessRights IsNot Nothing, aNewEquipment.AccessRights, New List(Of AccessRightDTO))
        ' For a new equipment, the old list is forced to empty, so every new access right is
        ' treated as added. A missing list on either side counts as empty.
        Dim lOldAccessRights = If(aOldEquipment.AccessRights IsNot Nothing AndAlso Not lNewIsEquipment, aOldEquipment.AccessRights, New List(Of AccessRightDTO))

        ' Each manager's Update returns True when it changed something. That flag alone decides
        ' whether the timestamp and TRANSFERRED reset below are applied.
        Dim lAccessRightsChanged = AccessRights.Update(lNewAccessRights, lOldAccessRights, aNewEquipment.ID, aNewEquipment.ObjectVersion)

        If lEquipmentEntity IsNot Nothing Then
            If lAccessRightsChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        ' Update EquipmentTypes
        Dim lNewEquipmentTypes = If(aNewEquipment.EquipmentTypes IsNot Nothing, aNewEquipment.EquipmentTypes.ToList, New List(Of EquipmentTypeLinkDTO))
        ' Unlike access rights, attributes and measurement ranges, the old equipment types are
        ' used as given even for a new equipment.
        Dim lOldEquipmentTypes = If(aOldEquipment.EquipmentTypes IsNot Nothing, aOldEquipment.EquipmentTypes.ToList, New List(Of EquipmentTypeLinkDTO))

        Dim lEquipmentTypesChanged = EquipmentTypes.Update(lNewEquipmentTypes, lOldEquipmentTypes)

        If lEquipmentEntity IsNot Nothing Then
            If lEquipmentTypesChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        ' Update Attributes
        Dim lNewAttributes = If(aNewEquipment.Attributes IsNot Nothing, aNewEquipment.Attributes.ToList, New List(Of AttributeDTO))
        ' Attributes and measurement ranges receive the tracked entity itself, which is Nothing
        ' whenever the lookup at the top found no row.
        Dim lOldAttributes = If(aOldEquipment.Attributes IsNot Nothing AndAlso Not lNewIsEquipment, aOldEquipment.Attributes.ToList, New List(Of AttributeDTO))

        Dim lAttributeChanged = Attributes.Update(lNewAttributes, lOldAttributes, lEquipmentEntity)

        If lEquipmentEntity IsNot Nothing Then
            If lAttributeChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        Dim lNewInterventions = If(aNewEquipment.Interventions IsNot Nothing, aNewEquipment.Interventions.ToList, New List(Of InterventionDTO))
        Dim lOldInterventions = If(aOldEquipment.Interventions IsNot Nothing, aOldEquipment.Interventions.ToList, New List(Of InterventionDTO))

        ' Interventions take the ID and version as plain values through .Value, so both must be
        ' set. After a new-ID assignment, they carry the generated ID.
        Dim lInterventionsChanged = Interventions.Update(lNewInterventions, lOldInterventions, aNewEquipment.ID.Value, aNewEquipment.ObjectVersion.Value)

        If lEquipmentEntity IsNot Nothing Then
            If lInterventionsChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        ' Update Measurement Ranges
        Dim lNewRanges = If(aNewEquipment.MeasurementRanges IsNot Nothing, aNewEquipment.MeasurementRanges.ToList, New List(Of MeasurementRangesDTO))
        Dim lOldRanges = If(aOldEquipment.MeasurementRanges IsNot Nothing AndAlso Not lNewIsEquipment, aOldEquipment.MeasurementRanges.ToList, New List(Of MeasurementRangesDTO))

        Dim lMeasurementRangesChanged = MeasurementRanges.UpdateMeasurementRanges(lNewRanges, lOldRanges, lEquipmentEntity)

        If lEquipmentEntity IsNot Nothing Then
            If lMeasurementRangesChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        ' Update Equipments
        Dim lNewEquipments = If(aNewEquipment.Equipments IsNot Nothing, aNewEquipment.Equipments.ToList, New List(Of EquipmentHeaderDTO))
        Dim lOldEquipments = If(aOldEquipment.Equipments IsNot Nothing, aOldEquipment.Equipments.ToList, New List(Of EquipmentHeaderDTO))

        ' Child-equipment links are keyed by this equipment's ID and version, like the access
        ' rights.
        Dim lChiledEquipmentsChanged = EquipmentEquipments.Update(lNewEquipments, lOldEquipments, aNewEquipment.ID, aNewEquipment.ObjectVersion)

        If lEquipmentEntity IsNot Nothing Then
            If lChiledEquipmentsChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        'Update Constants
        Dim lNewConstants = If(aNewEquipment.Constants IsNot Nothing, aNewEquipment.Constants.ToList, New List(Of EquipmentConstantDTO))
        Dim lOldConstants = If(aOldEquipment.Constants IsNot Nothing, aOldEquipment.Constants.ToList, New List(Of EquipmentConstantDTO))

        ' Constants.Update receives only the two lists, with no equipment key.
        Dim lConstantsChanged = Constants.Update(lNewConstants, lOldConstants)

        If lEquipmentEntity IsNot Nothing Then
            If lConstantsChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        ' Update Translations
        Dim lInterventionsTranslationChanged = UpdateTranslationsFor_Equipment_IfNeeded(aNewEquipment, aOldEquipment)

        If lEquipmentEntity IsNot Nothing Then
            If lInterventionsTranslationChanged Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If

        'Update SOP Document
        Dim lRndvEqDc = Session.Context.RndvEqDc.FirstOrDefault(Function(x) x.EQ = aNewEquipment.ID.Value AndAlso x.VERSION = aNewEquipment.ObjectVersion.Value)

        ' The SOP assignment is rewritten in four cases: the equipment is new, the DTO has no
        ' document, no link row exists, or the linked DC differs. For example, a link with DC 7
        ' and AssignedDocument.ID 7 is skipped, while ID 9 triggers an update. A Nothing document
        ' reaches UpdateSOPDocument on every save.
        If lNewIsEquipment OrElse (aNewEquipment.AssignedDocument Is Nothing OrElse lRndvEqDc Is Nothing OrElse lRndvEqDc.DC <> aNewEquipment.AssignedDocument.ID) Then
            SopDocumentAssigner.UpdateSOPDocument(aNewEquipment.ID.Value, aNewEquipment.ObjectVersion.Value, aNewEquipment.AssignedDocument)

            If lEquipmentEntity IsNot Nothing Then
                lEquipmentEntity.LAST_MODIFIED = DateTime.UtcNow
                lEquipmentEntity.TRANSFERRED = NullableBool.False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the Equipment's Translations if needed.
    ''' </summary>
    ''' <param name="aNewEquipment">The new Equipment.</param>
    ''' <param name="aOldEquipment">The old Equipment.</param>
    ''' <returns>True if the Translations was updated; False otherwise.</returns>
    Friend Function UpdateTranslationsFor_Equipment_IfNeeded(aNewEquipment As EquipmentFullDTO, aOldEquipment As EquipmentFullDTO) As Boolean
        ' The comparer is built for EquipmentFullDTO but is applied only to the two Translations
        ' values. Any difference saves the translations of the whole new DTO and returns True.
        Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(EquipmentFullDTO))
        Dim lDifferences = lComparer.Compare(aNewEquipment.Translations, aOldEquipment.Translations)

        If lDifferences.Differences.Any Then
            MultiLanguage.UpdateTranslations(aNewEquipment)
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Updates the Equipments's Interventions's Translations, if needed.
    ''' </summary>
    ''' <param name="aNewEquipment">The new Equipment.</param>
    ''' <param name="aOldEquipment">The old Equipment.</param>
    ''' <returns>True if the Translations was updated; False otherwise.</returns>
    Friend Function UpdateTranslationsFor_Interventions_IfNeeded(aNewEquipment As EquipmentFullDTO, aOldEquipment As EquipmentFullDTO) As Boolean
        ' Returns False as soon as interventions were added or removed, leaving their translations
        ' untouched. Only lists of equal length are compared item by item.
        If Not aNewEquipment.Interventions.Count = aOldEquipment.Interventions.Count Then
            Return False
        End If

        Dim lChanged As Boolean = False

        Dim lOldInterventions = aOldEquipment.Interventions.ToList()
        Dim lNewInterventions = aNewEquipment.Interventions.ToList()
        Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(InterventionDTO))

        For Each lNewIntervention In lNewInterventions
            Dim lIntervention = lNewIntervention
            ' Interventions are matched on equipment ID, intervention ID and version together. A
            ' new intervention with no matching old one is skipped.
            Dim lOldIntervention = lOldInterventions.FirstOrDefault(Function(aOldIntervention) aOldIntervention.EquipmentId.Equals(lIntervention.EquipmentId) AndAlso
                                                                                        aOldIntervention.InterventionId.Equals(lIntervention.InterventionId) AndAlso
                                                                                        aOldIntervention.Version.Equals(lIntervention.Version))

            If lOldIntervention Is Nothing Then
                Continue For
            End If

            Dim lDifferences = lComparer.Compare(lNewIntervention.Translations, lOldIntervention.Translations)

            ' Each matched intervention whose translations differ is saved on its own. The
            ' function returns True if at least one was saved.
            If lDifferences.Differences.Any Then
                MultiLanguage.UpdateTranslations(lNewIntervention)
                lChanged = True
            End If
        Next

        Return lChanged
    End Function

    ''' <summary>
    ''' Records that an equipment was used by a saved method. For calibration methods, every branch
    ''' inserts an event directly, with no usage check. Other methods go through ValidateMethod and
    ''' then HandleEquipmentUsed, which ignores equipment already counted for that method.
    ''' </summary>
    Friend Sub HandleEquipmentUsedForMethod(aMethod As MethodStub)
        If aMethod.Calibration = NullableBool.True Then
            Dim lRndvEq = GetEquipmentEntity(aMethod.Equipment, aMethod.EquipmentVersion)

            ' This branch needs a sample ID and at least one intervention row on the equipment. It
            ' looks for the intervention whose SC equals the sample. A match produces an
            ' EquipmentUsedForInterventionSample event carrying that intervention; otherwise a
            ' plain EquipmentUsed event is inserted. Each event stores the equipment's SS as
            ' SS_FROM.
            If aMethod.SampleId IsNot Nothing AndAlso lRndvEq.RndvEqInt.Any() Then
                Dim lEqInt = lRndvEq.RndvEqInt.FirstOrDefault(Function(x) x.SC IsNot Nothing AndAlso x.SC.Value = aMethod.SampleId.Value)

                If lEqInt IsNot Nothing Then
                    InsertEvent(lRndvEq, EventType.EquipmentUsedForInterventionSample, New CustomKeyValuePair(Of String, Object)("SS_FROM", lRndvEq.SS), New CustomKeyValuePair(Of String, Object)("Intervention", lEqInt.INTERVENTION))
                Else
                    InsertEvent(lRndvEq, EventType.EquipmentUsed, New CustomKeyValuePair(Of String, Object)("SS_FROM", lRndvEq.SS))
                End If
            Else
                InsertEvent(lRndvEq, EventType.EquipmentUsed, New CustomKeyValuePair(Of String, Object)("SS_FROM", lRndvEq.SS))
            End If
        Else
            ' GetMethodEntity reads .Value on every key part of the stub, so SampleId, the
            ' parameter group and parameter keys, and Method must all be set. It runs only after
            ' ValidateMethod returns True.
            If ValidateMethod(aMethod) Then
                HandleEquipmentUsed(aMethod.Equipment, aMethod.EquipmentVersion, GetMethodEntity(aMethod.SampleId.Value, aMethod.ParameterGroup.Value, aMethod.ParameterGroupNode.Value, aMethod.Parameter.Value, aMethod.ParameterNode.Value, aMethod.Method.Value, aMethod.NodeNumber))
            End If
        End If
    End Sub

    Friend Sub HandleEquipmentUsedForMethodCell(aMethodCell As MethodCellStub)
        ' The method entity is loaded before validation because its CALIBRATION flag changes the
        ' cell check. A missing method throws MethodNotExists here.
        Dim lMethodEntity = GetMethodEntity(aMethodCell.SampleId.Value, aMethodCell.ParameterGroup.Value, aMethodCell.ParameterGroupNode.Value, aMethodCell.Parameter.Value, aMethodCell.ParameterNode.Value, aMethodCell.Method.Value, aMethodCell.MethodNode.Value)

        If ValidateMethodCell(aMethodCell, lMethodEntity.CALIBRATION) Then
            HandleEquipmentUsed(aMethodCell.Equipment, aMethodCell.EquipmentVersion, lMethodEntity)
        End If
    End Sub

    ''' <summary>
    ''' Resolves an equipment entity by ID and version. It throws InvalidEqPrimaryKeys when either
    ''' key is missing and EquipmentNotFound when no row exists, logging both cases.
    ''' </summary>
    Friend Function GetEquipmentEntity(aEquipmentId As Decimal?, aEquipmentVersion As Decimal?) As RndvEq
        Dim lPkInfo = New With {.EquipmentId = aEquipmentId, .EquipmentVersion = aEquipmentVersion}

        If Not lPkInfo.EquipmentId.HasValue OrElse Not lPkInfo.EquipmentVersion.HasValue Then
            Log.ErrorFormat("The provided Equipment primary keys are invalid.")
            Throw New BusinessException(GetTranslatedException("InvalidEqPrimaryKeys"))
        End If

        ' Local holds only entities this context already tracks, including ones added but not yet
        ' saved. A lookup earlier in the same session therefore returns the same instance.
        ' SingleOrDefault throws if two tracked entities share the key.
        Dim lEquipment = Session.Context.RndvEq.Local.SingleOrDefault(Function(x) x.EQ = lPkInfo.EquipmentId.Value AndAlso x.VERSION = lPkInfo.EquipmentVersion.Value)

        If lEquipment Is Nothing Then
            lEquipment = Session.Context.RndvEq.FindFast(Session.Context, lPkInfo.EquipmentId.Value, lPkInfo.EquipmentVersion.Value)
            If lEquipment Is Nothing Then
                Log.ErrorFormat("Equipment {0} with Version {1} not found.", lPkInfo.EquipmentId.Value, lPkInfo.EquipmentVersion.Value)
                Throw New BusinessException(GetTranslatedException("EquipmentNotFound"))
            End If
        End If

        Return lEquipment
    End Function

    ''' <summary>
    ''' Sets the warning level to the highest WarningLevel among the DTO's interventions; for
    ''' example, levels 0, 2 and 1 give 2. The entity and the DTO are written only when the value
    ''' differs. An equipment without interventions keeps its current level.
    ''' </summary>
    Friend Sub ReevaluateEquipmentWarningLevel(aEquipment As EquipmentFullDTO) Implements RnD.BusinessLayer.Interfaces.Equipment.IEquipment.ReevaluateEquipmentWarningLevel
        Dim lEquipment = GetEquipmentEntity(aEquipment.ID, aEquipment.ObjectVersion)

        If aEquipment.Interventions IsNot Nothing AndAlso aEquipment.Interventions.Any() Then
            Dim lWarningLevel = aEquipment.Interventions.Max(Function(x) x.WarningLevel)

            If lEquipment.WARN_LEVEL <> lWarningLevel Then
                lEquipment.WARN_LEVEL = lWarningLevel
                aEquipment.WarningLevel = lWarningLevel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses between insert and update by looking up the ID and version again, because
    ''' UpdateEquipment may have just generated the ID.
    ''' </summary>
    Private Sub UpdateOrAddEquipmentRecord(aNewEquipment As EquipmentFullDTO, aOldEquipment As EquipmentFullDTO)
        Dim lNewEquipment = Session.Context.RndvEq.FindFast(Session.Context, aNewEquipment.ID, aNewEquipment.ObjectVersion)

        If lNewEquipment Is Nothing Then
            ' Clearing the old access rights here makes UpdateEquipment's access-rights step treat
            ' every current right as new, even when the equipment was not detected as new.
            aOldEquipment.AccessRights = New List(Of AccessRightDTO)

            'add
            InsertEquipment(aNewEquipment)
        Else
            ' Only the EquipmentHeaderDTO part of the DTO is mapped onto the tracked entity. WHAT
            ' is filled with ToString here, whereas an insert uses GetDescription.
            CustomMapper.Map(CType(aNewEquipment, EquipmentHeaderDTO), lNewEquipment)
            lNewEquipment.LAST_MODIFIED = DateTime.UtcNow
            lNewEquipment.TRANSFERRED = NullableBool.False
            lNewEquipment.WHAT = What.EquipmentUpdated.ToString
        End If
    End Sub

    Private Sub InsertEquipment(aNewEquipmentDto As EquipmentFullDTO)

        Dim lEquipment = New RndvEq

        ' The current lifecycle version is written into the DTO before mapping, so that it reaches
        ' the new entity.
        aNewEquipmentDto.LifeCycleVersion = Session.Cache.GetCurrentLifeCycleVersion(aNewEquipmentDto.LifeCycle, Session.Context)

        CustomMapper.Map(CType(aNewEquipmentDto, EquipmentHeaderDTO), lEquipment)

        Using lSession = SessionFactoryLocator.Factory.Create(Session)
            ' Short descriptions must be unique, ignoring case, across other EQ values; the check
            ' runs in a separate session that is disposed at End Using. For example, "Pump A"
            ' clashes with an existing "PUMP a" under another EQ, while another version with the
            ' same EQ is allowed.
            If lSession.Context.RndvEq.Where(Function(lEq) lEq.SHORT_DESC.ToLower = lEquipment.SHORT_DESC.ToLower AndAlso lEq.EQ <> lEquipment.EQ).Select(Function(lEq) lEq).Any() Then
                Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
            End If
        End Using

        lEquipment.LAST_MODIFIED = DateTime.UtcNow
        lEquipment.TRANSFERRED = NullableBool.False
        lEquipment.WHAT = What.EquipmentCreated.GetDescription()

        ' The entity is added only after the uniqueness check passes, so a duplicate leaves the
        ' context unchanged. The EquipmentCreated event then records its EQ and VERSION.
        Session.Context.RndvEq.AddFast(Session.Context, lEquipment)

        InsertEvent(lEquipment, EventType.EquipmentCreated, New CustomKeyValuePair(Of String, Object)("EQ", lEquipment.EQ), New CustomKeyValuePair(Of String, Object)("VERSION", lEquipment.VERSION))
    End Sub

    ''' <summary>
    '''Sets the default properties.
    ''' </summary>
    ''' <param name="aEquipmentEntity">The Equipment entity.</param>
    Private Sub SetDefaultProperties(ByRef aEquipmentEntity As RndvEq)
        ' Defaults come from the cached object settings for Equipment. The first transition of the
        ' default LC that starts from the fixed SS_FROM value gives the SS to use, and that SS row
        ' supplies ALLOW_MODIFY and ACTIVE. The active row of the default LC supplies LC_VERSION.
        With aEquipmentEntity
            Dim lRndvObjects = Session.Cache.GetRndvObjects(ObjectType.Equipment, Session.Context)
            Dim lSsTransition = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = lRndvObjects.DEF_LC AndAlso lSs.SS_FROM = 1000002D).Select(Function(lSs) lSs).FirstOrDefault()
            Dim lDefaultSiteStatus = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = lSsTransition.SS_TO).Select(Function(lFlags) lFlags).FirstOrDefault()
            Dim lDefaultLifeCycle = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = lRndvObjects.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault()

            ' VERSION 1 pairs with the ID 0 test in UpdateEquipment that detects a new equipment.
            ' CATEGORY takes the first category row, and WARN_LEVEL starts at 0.
            .VERSION = 1
            .AR = RnD.Common.Enums.AccessRight.Write
            .CATEGORY = Session.Context.RndvEqCat.FirstOrDefault.CATEGORY
            .WARN_LEVEL = 0
            .ALLOW_MODIFY = lDefaultSiteStatus.ALLOW_MODIFY
            .ACTIVE = lDefaultSiteStatus.ACTIVE
            .LC = lRndvObjects.DEF_LC
            .LC_VERSION = lDefaultLifeCycle.VERSION
            .LOG_HS = lRndvObjects.LOG_HS
            .SS = lSsTransition.SS_TO
        End With
    End Sub

    ''' <summary>
    ''' Usage is processed only when the session cache says this equipment is not yet used by this
    ''' method. Repeated saves of the same method add no further events or intervention handling.
    ''' </summary>
    Private Sub HandleEquipmentUsed(aEquipment As Decimal?, aEquipmentVersion As Decimal?, aMethod As RndvScMe)
        Dim lRndvEq = GetEquipmentEntity(aEquipment, aEquipmentVersion)

        If Not Session.Cache.IsEquipmentUsed(lRndvEq, aMethod) Then
            ' The intervention headers are handled before the warning level is recomputed, and
            ' both steps work on the same header list.
            Dim lIntervention = Interventions.GetHeaders(lRndvEq.EQ, lRndvEq.VERSION)

            Interventions.HandleInterventionsForEquipmentUsed(lIntervention)

            Dim lEquipment As New EquipmentFullDTO()
            CustomMapper.Map(lRndvEq, lEquipment)

            lEquipment.Interventions = lIntervention

            ' Looks up the equipment again by the mapped ID and version, then updates WARN_LEVEL
            ' when the maximum over the handled interventions differs.
            ReevaluateEquipmentWarningLevel(lEquipment)

            InsertEvent(lRndvEq, EventType.EquipmentUsed, _
                        New CustomKeyValuePair(Of String, Object)("EQ", lRndvEq.EQ), _
                        New CustomKeyValuePair(Of String, Object)("VERSION", lRndvEq.VERSION), _
                        New CustomKeyValuePair(Of String, Object)("SS_FROM", lRndvEq.SS))
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Local-then-FindFast lookup as GetEquipmentEntity, over the seven-part method
    ''' key. It throws MethodNotExists when neither source has the row.
    ''' </summary>
    Private Function GetMethodEntity(aSample As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal) As RndvScMe
        Dim lMethodPkInfo = New With {
            .SampleId = aSample,
            .ParameterGroup = aParameterGroup,
            .ParameterGroupNode = aParameterGroupNode,
            .Parameter = aParameter,
            .ParameterNode = aParameterNode,
            .Method = aMethod,
            .MethodNode = aMethodNode}

        Dim lMethod = Session.Context.RndvScMe.Local.FirstOrDefault(Function(x) x.SC = lMethodPkInfo.SampleId AndAlso
                                                                         x.PG = lMethodPkInfo.ParameterGroup AndAlso
                                                                         x.PGNODE = lMethodPkInfo.ParameterGroupNode AndAlso
                                                                         x.PA = lMethodPkInfo.Parameter AndAlso
                                                                         x.PANODE = lMethodPkInfo.ParameterNode AndAlso
                                                                         x.ME = lMethodPkInfo.Method AndAlso
                                                                         x.MENODE = lMethodPkInfo.MethodNode)
        If lMethod Is Nothing Then
            lMethod = Session.Context.RndvScMe.FindFast(Session.Context, lMethodPkInfo.SampleId, lMethodPkInfo.ParameterGroup, lMethodPkInfo.ParameterGroupNode,
                                                lMethodPkInfo.Parameter, lMethodPkInfo.ParameterNode, lMethodPkInfo.Method, lMethodPkInfo.MethodNode)
            If lMethod Is Nothing Then
                Log.ErrorFormat("Method not found.")
                Throw New BusinessException(GetTranslatedException("MethodNotExists"))
            End If
        End If

        Return lMethod
    End Function

    ''' <summary>
    ''' Returns True only when the method definition and version have equipment-type associations
    ''' and both Equipment and EquipmentVersion are set. In that case it also locks the equipment
    ''' version and rejects inactive equipment. Associations without any equipment log a warning and
    ''' add a history comment to the method. If only one of the two equipment keys is set, it
    ''' returns False silently.
    ''' </summary>
    Private Function ValidateMethod(aMethodToSave As MethodStub) As Boolean
        Dim lHasEquipmentTypes = Session.Context.RndvMtEqTp.Any(Function(aAssoctiation) aAssoctiation.MT = aMethodToSave.MethodDefinition.Value AndAlso
                                                                                aAssoctiation.VERSION = aMethodToSave.MethodDefinitionVersion.Value)

        If Not lHasEquipmentTypes Then
            Return False
        End If

        If lHasEquipmentTypes Then
            If aMethodToSave.Equipment Is Nothing AndAlso aMethodToSave.EquipmentVersion Is Nothing Then

                Dim lMethodDto = New MethodHeaderDTO
                CustomMapper.Map(aMethodToSave, lMethodDto)

                Log.WarnFormat("No Equipment assigned to Method {0} when saving the result.", aMethodToSave.ShortDescription)
                Comment.AddHistoryComment(lMethodDto, String.Format("No Equipment assigned to Method {0} when saving the result.", aMethodToSave.ShortDescription))

                Return False
            End If
        End If

        If aMethodToSave.Equipment IsNot Nothing AndAlso aMethodToSave.EquipmentVersion IsNot Nothing Then
            ' The lock name combines ID and version; for example, equipment 42 version 3 gives
            ' Eq:42-Version:3. ValidateMethodCell builds the same name, so method saves and cell
            ' saves on one equipment version take the same lock.
            Session.AcquireNamedLock(String.Format("Eq:{0}-Version:{1}", aMethodToSave.Equipment.Value, aMethodToSave.EquipmentVersion.Value), True)

            Dim lEquipment = GetHeader(aMethodToSave.Equipment.Value, aMethodToSave.EquipmentVersion.Value)
            If lEquipment.Active <> NullableBool.True Then
                Throw New BusinessException(String.Format(GetTranslatedException("EquipmentNotActive"), lEquipment.ShortDescription))
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' A cell counts only when it has a numeric value, a non-empty string value, and both equipment
    ''' keys. In every other case it returns False without locking.
    ''' </summary>
    Private Function ValidateMethodCell(aMethodCell As MethodCellStub, aIsCalibration As NullableBool) As Boolean
        If aMethodCell.ValueF IsNot Nothing AndAlso Not String.IsNullOrEmpty(aMethodCell.ValueS) AndAlso aMethodCell.Equipment IsNot Nothing AndAlso aMethodCell.EquipmentVersion IsNot Nothing Then
            Session.AcquireNamedLock(String.Format("Eq:{0}-Version:{1}", aMethodCell.Equipment.Value, aMethodCell.EquipmentVersion.Value), True)

            Dim lEquipment = GetHeader(aMethodCell.Equipment.Value, aMethodCell.EquipmentVersion.Value)

            ' For calibration methods, a cell whose sample belongs to an intervention of this same
            ' equipment ID and version returns False, so it is not counted as usage. This check
            ' comes before the active check, so such a cell does not throw for inactive equipment.
            If aIsCalibration = NullableBool.True Then
                Dim lInAssign = Interventions.GetInterventionFromInterventionSample(aMethodCell.SampleId.Value)

                If lInAssign IsNot Nothing AndAlso
                   lEquipment.ID.Equals(lInAssign.EquipmentId) AndAlso
                   lEquipment.ObjectVersion.Equals(lInAssign.Version) Then

                    Return False
                End If
            End If

            If lEquipment.Active <> NullableBool.True Then
                Throw New BusinessException(String.Format(GetTranslatedException("EquipmentNotActive"), lEquipment.ShortDescription))
            End If

            Return True
        End If

        Return False
    End Function
#End Region

#Region "Managers"

    ''' <summary>
    ''' Each manager below is created on first access with this object's Session and reused
    ''' afterwards, so they all share one context.
    ''' </summary>
    Private mEquipmentAccessRights As EquipmentAccessRights
    Private ReadOnly Property AccessRights() As EquipmentAccessRights
        Get
            If mEquipmentAccessRights Is Nothing Then
                mEquipmentAccessRights = New EquipmentAccessRights(Session)
            End If

            Return mEquipmentAccessRights
        End Get
    End Property

    Private mEquipmentAttributes As EquipmentAttributes
    Private ReadOnly Property Attributes() As EquipmentAttributes
        Get
            If mEquipmentAttributes Is Nothing Then
                mEquipmentAttributes = New EquipmentAttributes(Session)
            End If

            Return mEquipmentAttributes
        End Get
    End Property

    Private mEquipmentTypes As EquipmentTypeEquipments
    Private ReadOnly Property EquipmentTypes() As EquipmentTypeEquipments
        Get
            If mEquipmentTypes Is Nothing Then
                mEquipmentTypes = New EquipmentTypeEquipments(Session)
            End If

            Return mEquipmentTypes
        End Get
    End Property

    Private mEquipmentInterventions As EquipmentInterventions
    Private ReadOnly Property Interventions() As EquipmentInterventions
        Get
            If mEquipmentInterventions Is Nothing Then
                mEquipmentInterventions = New EquipmentInterventions(Session)
            End If

            Return mEquipmentInterventions
        End Get
    End Property

    Private mEquipmentConstants As EquipmentConstants
    Private ReadOnly Property Constants() As EquipmentConstants
        Get
            If mEquipmentConstants Is Nothing Then
                mEquipmentConstants = New EquipmentConstants(Session)
            End If

            Return mEquipmentConstants
        End Get
    End Property

    Private mEquipmentDetailedProperties As EquipmentDetailedProperties
    Private ReadOnly Property EquipmentDetailedProperties() As EquipmentDetailedProperties
        Get
            If mEquipmentDetailedProperties Is Nothing Then
                mEquipmentDetailedProperties = New EquipmentDetailedProperties(Session)
            End If

            Return mEquipmentDetailedProperties
        End Get
    End Property

    Private mEquipmentEquipments As EquipmentEquipments
    Private ReadOnly Property EquipmentEquipments() As EquipmentEquipments
        Get
            If mEquipmentEquipments Is Nothing Then
                mEquipmentEquipments = New EquipmentEquipments(Session)
            End If

            Return mEquipmentEquipments
        End Get
    End Property

    Private mMeasurementRanges As EquipmentMeasurementRanges
    Private ReadOnly Property MeasurementRanges() As EquipmentMeasurementRanges
        Get
            If mMeasurementRanges Is Nothing Then
                mMeasurementRanges = New EquipmentMeasurementRanges(Session)
            End If

            Return mMeasurementRanges
        End Get
    End Property

    ''' <summary>
    ''' Used by ValidateMethod to write history comments onto methods.
    ''' </summary>
    Private mComment As Comment.Comment
    Private ReadOnly Property Comment() As Comment.Comment
        Get
            If mComment Is Nothing Then
                mComment = New Comment.Comment(Session)
            End If

            Return mComment
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the SOP document link. UpdateEquipment, GetFull and both GetEquipments
    ''' overloads use it.
    ''' </summary>
    Private mSopDocumentAssigner As EquipmentSOPDocument
    Private ReadOnly Property SopDocumentAssigner() As EquipmentSOPDocument
        Get
            If mSopDocumentAssigner Is Nothing Then
                mSopDocumentAssigner = New EquipmentSOPDocument(Session)
            End If

            Return mSopDocumentAssigner
        End Get
    End Property
#End Region
End Class
End Namespace
