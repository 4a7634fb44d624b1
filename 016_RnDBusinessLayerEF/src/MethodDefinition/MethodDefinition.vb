' Reads, creates, versions and edits method definitions stored as RndvMt rows, working through the
' Entity Framework context of the session given to the constructor. GetFull builds a full DTO from
' the header view. It then fills the child collections through helper objects that are created
' lazily and share that same session. CreateNewVersion loads a full DTO, inserts a header under
' the next version number, and replays each child collection as additions against empty old lists.
' UpdateMethodDefinition compares a new DTO with its old one using CompareLogic. It rejects edits
' to a non-modifiable version unless they change translations only, and otherwise lets each helper
' apply its own differences. No method here calls SaveChanges itself; inserts and edits are only
' staged on the shared context.
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp
Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace MethodDefinition

    ''' <summary>
    ''' Business object for one session. Every helper property below is built with this object's
    ''' session, so everything they stage goes into one context.
    ''' </summary>
    Public Class MethodDefinition
        Inherits Base.BusinessObject
        Implements IMethodDefinition

#Region "Declarations"
        Private Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(RnD.BusinessLayer.EF.AccessRight.AccessRightsManager))
#End Region

#Region "Ctor"
        ''' <summary>
        ''' Friend, so only code in this assembly can construct it. The session passed here is the
        ''' one each lazily created child helper later receives.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "CRUD Operations"

#Region "Read"

        ''' <summary>
        ''' Gets full information about specific Method Definition including all chilren
        ''' </summary>
        ''' <param name="aMethodDefinitionId">ID of method definition which must be returned</param>
        ''' <param name="aMethodDefinitionVersion">Version of required Method Definition </param>
        ''' <returns>Method Definition DTO object with full information (all children)</returns>
        Friend Function GetFull(aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal) As MethodDefinitionFullDTO Implements IMethodDefinition.GetFull

            ' Reads the header row for this exact id and version and projects it with
            ' RndvMt_FullDto. FirstOrDefault gives Nothing when that pair does not exist, and
            ' CreateNewVersion treats that as an error.
            Dim lResult = (From lUvmt In Session.Context.RndvMt
                           Where lUvmt.MT = aMethodDefinitionId AndAlso lUvmt.VERSION = aMethodDefinitionVersion).Select(CustomMapper.RndvMt_FullDto).FirstOrDefault()

            ' Children are loaded only when the header exists, so an unknown id or version returns
            ' Nothing rather than a half-filled DTO.
            If lResult IsNot Nothing Then
                lResult.AccessRights = AccessRights.GetHeaders(aMethodDefinitionId, aMethodDefinitionVersion)
                lResult.Attributes = Me.Attributes.GetHeaders(aMethodDefinitionId, aMethodDefinitionVersion)
                ' Measurement ranges are read straight from the view rather than through the
                ' MeasurementRanges helper. ToList materializes them, so they are already loaded
                ' before the DTO leaves this method.
                lResult.MeasurementRanges = (From x In Session.Context.RndvMtMr
                                             Where x.MT = aMethodDefinitionId AndAlso x.VERSION = aMethodDefinitionVersion).Select(CustomMapper.RndvMtMr_Dto).ToList
                ' Cells are ordered by Sequence and then exposed as IQueryable. The translation
                ' checks further down pair cells by key, not by position, so this order only
                ' matters to consumers of the DTO.
                lResult.MethodCells = MethodCells.GetHeaders(aMethodDefinitionId, aMethodDefinitionVersion).OrderBy(Function(aX As MethodDefinitionMethodCellDTO) aX.Sequence).AsQueryable
                lResult.AssignedDocument = SopDocumentAssigner.GetSOPDocument(aMethodDefinitionId, aMethodDefinitionVersion)
                ' Translations and localizable properties are obtained by passing the DTO that was
                ' already populated above, so these calls must stay after the header projection.
                lResult.Translations = Me.MultiLanguage.GetTranslations(lResult)
                lResult.LocalizableProperties = Me.MultiLanguage.GetProperties(lResult)

                lResult.EquipmentTypes = MethodDefinitionEquipmentTypes.GetHeaders(aMethodDefinitionId, aMethodDefinitionVersion)

                ' Callers get an empty list instead of Nothing when the helper returns no
                ' equipment types.
                lResult.EquipmentTypes = If(lResult.EquipmentTypes Is Nothing, New List(Of EquipmentTypeLinkDTO), lResult.EquipmentTypes)

                lResult.Competences = Competences.GetHeaders(aMethodDefinitionId, aMethodDefinitionVersion)

                ' Depends only on EffectiveFrom, so it must run after the header projection has
                ' filled that date.
                lResult.IsCreatedAfterFixRendering = IsObjectCreatedAfterFixRendering(lResult.EffectiveFrom)
            End If

            Return lResult
        End Function

#End Region

#Region "Create"

        ''' <summary>
        ''' Create new version of existing method definition
        ''' </summary>
        ''' <param name="aMethodDefinitionId">method definition id</param>
        ''' <param name="aMethodDefinitionVersion">method definition version</param>
        ''' <returns>new version of method definition if no exception is thrown</returns>
        Friend Function CreateNewVersion(aMethodDefinitionId As Decimal?, aMethodDefinitionVersion As Decimal?) As MethodDefinitionFullDTO Implements IMethodDefinition.CreateNewVersion
            ' Both arguments are nullable but are dereferenced with .Value, so passing Nothing for
            ' either raises InvalidOperationException before any lookup takes place.
            Dim lMethodDefinition As MethodDefinitionFullDTO = GetFull(aMethodDefinitionId.Value, aMethodDefinitionVersion.Value)

            ' The source version must exist; otherwise a translated error is thrown and nothing
            ' has been staged yet.
            If lMethodDefinition Is Nothing Then Throw New Exception(GetTranslatedException("GetMethodDefinition"))

            ' The copy does not carry over the validity window of its source version.
            lMethodDefinition.EffectiveFrom = Nothing
            lMethodDefinition.EffectiveTill = Nothing

            ' The source version number is kept so InsertMethodDefinition can record it in the
            ' audit description as the base version.
            Dim lCurrentVersion As Decimal? = lMethodDefinition.ObjectVersion
            ' The new number comes from VersionValidator for the whole id rather than from the
            ' source version plus one. It can therefore be more than one above the source, and the
            ' translation copy further down depends on that gap.
            lMethodDefinition.ObjectVersion = VersionValidator.GetNextPossibleVersion(Of Global.RnD.Model.EF.RndvMt)(aMethodDefinitionId.Value)

            ' A result below 2 cannot follow an existing version, so it is reported as a failure
            ' to determine the maximum version.
            If lMethodDefinition.ObjectVersion < 2 Then Throw New Exception(GetTranslatedException("GetMaxVersionMethodDefinition"))

            ' Inserts the new header with status 1000003 and an audit entry naming the base
            ' version. The children below are attached to this new id and version, so the insert
            ' must come first.
            Me.InsertMethodDefinition(lMethodDefinition, lCurrentVersion)

            ' create access rights
            AccessRights.Update(lMethodDefinition.AccessRights.ToList(), New List(Of AccessRightDTO), lMethodDefinition.ObjectId, lMethodDefinition.ObjectVersion)

            ' create attributes
            Dim lMethodDefinitionVersion As Global.RnD.Model.EF.RndvMt = Session.Context.RndvMt.FindFast(Session.Context, lMethodDefinition.ObjectId, lMethodDefinition.ObjectVersion)

            ' The new header entity is fetched first because the attribute and measurement range
            ' helpers take the entity, while the other helpers take id and version. Each child
            ' collection is passed as the new list against an empty old list, so every loaded
            ' child counts as an addition for the new version.
            Me.Attributes.Update(lMethodDefinition.Attributes.ToList(), New List(Of AttributeDTO), lMethodDefinitionVersion)

            ' copy method cells
            Me.MethodCells.Update(lMethodDefinition.MethodCells.ToList(), New List(Of MethodDefinitionMethodCellDTO), lMethodDefinition.ObjectId, lMethodDefinition.ObjectVersion)

            ' copy measurement ranges
            Me.MeasurementRanges.UpdateMeasurementRanges(lMethodDefinition.MeasurementRanges.ToList(), New List(Of MeasurementRangesDTO), lMethodDefinitionVersion)

            ' Equipment types are guarded against Nothing here as well, even though GetFull
            ' already substitutes an empty list.
            Me.MethodDefinitionEquipmentTypes.Update(If(lMethodDefinition.EquipmentTypes IsNot Nothing, lMethodDefinition.EquipmentTypes.ToList, New List(Of EquipmentTypeLinkDTO)), New List(Of EquipmentTypeLinkDTO), lMethodDefinition.ObjectId, lMethodDefinition.ObjectVersion)

            ' ObjectId and ObjectVersion hold values at this point, since they came from GetFull
            ' and VersionValidator. The source's SOP document is assigned to the new version.
            SopDocumentAssigner.UpdateSOPDocument(lMethodDefinition.ObjectId.Value, lMethodDefinition.ObjectVersion.Value, lMethodDefinition.AssignedDocument)

            ' Competences are copied the same way, as additions against an empty old list.
            Competences.Update(lMethodDefinition.Competences.ToList, New List(Of CompetenceFullDTO), lMethodDefinition.ObjectId, lMethodDefinition.ObjectVersion)

            ' Standard-property translations are copied only when the new number is more than one
            ' above the source. For example, source 2 and new 3 give a difference of 1, so nothing
            ' is copied. Source 2 and new 5 give 3, so the RndvMtLang rows of version 2 are added
            ' for version 5.
            If (lMethodDefinition.ObjectVersion - aMethodDefinitionVersion) > 1 Then
                AddTranslationsToStandardProperties(aMethodDefinitionId, aMethodDefinitionVersion, lMethodDefinition.ObjectVersion)
            End If

            ' The returned DTO carries the new version number but still holds the children and
            ' translations as they were loaded from the source.
            Return lMethodDefinition
        End Function

#End Region

#Region "Update"

        ''' <summary>
        ''' Get object for editing
        ''' </summary>
        Friend Function GetEditableVersion(aId As Decimal?) As MethodDefinitionFullDTO Implements IMethodDefinition.GetEditableVersion
            ' Looks for the version of this id whose ALLOW_MODIFY is 2 and whose ACTIVE is False.
            ' SingleOrDefault throws if more than one version matches and gives Nothing if none
            ' does.
            Dim lEditableVersion As Global.RnD.Model.EF.RndvMt = Session.Context.RndvMt.SingleOrDefault(Function(x) x.MT = aId.Value AndAlso x.ALLOW_MODIFY = 2 AndAlso x.ACTIVE = NullableBool.False)
            If lEditableVersion IsNot Nothing Then
                Dim lResult As New MethodDefinitionFullDTO
                ' Only header fields are mapped, through the MethodDefinitionHeaderDTO cast, so
                ' the returned full DTO has no children loaded.
                CustomMapper.Map(lEditableVersion, DirectCast(lResult, MethodDefinitionHeaderDTO))

                Return lResult

            End If
            ' Nothing means the id has no version matching those flags.
            Return Nothing
        End Function

        ''' <summary>
        ''' Contains checks if Method Definition has any Method Cells
        ''' </summary>
        ''' <returns>
        ''' True if passed Method Definition has at least one Method Cells 
        ''' or for cells with attribute column groups: 
        ''' if any cell for passed Method Definition has attribute assigned.
        ''' Otherwise false
        ''' </returns>
        ''' <param name="aMethodDefinition">Method Definition which will be checked for method cells</param>
        Public Function HasMethodCells(aMethodDefinition As MethodDefinitionFullDTO, aCellIdentifiers As List(Of String)) As Boolean Implements IMethodDefinition.HasMethodCells
            Dim lResult As Boolean = False
            Dim lAttributeCellPrefix As String
            Dim lAttributeCellCode As String

            Dim lCellIdentifiers As New List(Of String)

            ' Only identifiers that begin with the name TypeHelpers returns for the MethodCells
            ' property, followed by '@', are used. Identifiers without that prefix are ignored. If
            ' that name is MethodCells, then 'MethodCells@ pH ' yields the code 'pH' after
            ' trimming.
            For Each lCellIdentifier In aCellIdentifiers
                lAttributeCellPrefix = TypeHelpers.GetPropertyName(Function() aMethodDefinition.MethodCells) & "@"
                If lCellIdentifier.StartsWith(lAttributeCellPrefix) Then
                    lAttributeCellCode = lCellIdentifier.Substring(lAttributeCellPrefix.Length).Trim
                    lCellIdentifiers.Add(lAttributeCellCode)
                End If
            Next

            ' Codes are matched against ColumnGroup first and, only if none matches, against Cell.
            ' An empty identifier list, or one with no prefixed identifiers, gives False.
            lResult = aMethodDefinition.MethodCells.Where(Function(ix) lCellIdentifiers.Contains(ix.ColumnGroup)).Count > 0
            If Not lResult Then
                lResult = aMethodDefinition.MethodCells.Where(Function(ix) lCellIdentifiers.Contains(ix.Cell)).Count > 0
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Applies aNewMethodDefinition onto the stored version identified by aOldMethodDefinition.
        ''' Header differences are written first, and then each child collection is handed to its
        ''' helper as a new list and an old list.
        ''' </summary>
        Friend Sub UpdateMethodDefinition(aNewMethodDefinition As MethodDefinitionFullDTO, aOldMethodDefinition As MethodDefinitionFullDTO) Implements IMethodDefinition.UpdateMethodDefinition
            Dim lIsObjectCreatedWithThisVersion = False

            ' The comparer is configured for the full DTO type. Its result decides whether the
            ' header record is written and which header fields change.
            Dim lCurrentComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(MethodDefinitionFullDTO))

            ' Version 1 with ObjectId 0 marks an object that has never been saved. It receives a
            ' sequence id, and the flag then forces every old child list to be empty. Either
            ' .Value throws if its value is Nothing.
            If aNewMethodDefinition.ObjectVersion.Value = 1 Then
                If aNewMethodDefinition.ObjectId.Value = 0 Then
                    aNewMethodDefinition.ObjectId = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvMt)
                    lIsObjectCreatedWithThisVersion = True
                End If
            End If

            If Not lIsObjectCreatedWithThisVersion Then
                ' Loads the stored ALLOW_MODIFY and access right of the old version into
                ' HasComputedAllowModify, whose AllowModify is tested next.
                Dim lEditableVersion = (From lMt In Me.Session.Context.RndvMt
                                        Where CType(lMt.MT, Decimal?) = aOldMethodDefinition.ObjectId AndAlso lMt.VERSION = aOldMethodDefinition.ObjectVersion
                                        Select New HasComputedAllowModify With {.StatusAllowModify = lMt.ALLOW_MODIFY, .AccessRight = lMt.AR}).SingleOrDefault

                ' When the old version is not found, the modifiability check is skipped and the
                ' full update path runs.
                If lEditableVersion IsNot Nothing Then
                    If lEditableVersion.AllowModify <> AllowModify.Yes Then
                        If lEditableVersion.AccessRight = Global.RnD.Common.Enums.AccessRight.Write Then
                            ' A version that cannot be modified may still accept translation-only
                            ' edits when the access right is Write. All three helpers run before
                            ' the test, so every kind of translation change is applied, not only
                            ' the first one found. If any of them changed something, the method
                            ' returns without touching the header or the children.
                            Dim lIsUpdatedStandardTranslation = Me.UpdateTranslationsFor_Method_IfNeeded(aNewMethodDefinition, aOldMethodDefinition)
                            Dim lIsUpdatedMethodCellTranslation = Me.UpdateTranslationsFor_MethodCells_IfNeeded(aNewMethodDefinition, aOldMethodDefinition)
                            Dim lIsUpdatedMethodCellValueListTranslation = Me.UpdateTranslationsFor_MethodCellsValueList_Needed(aNewMethodDefinition, aOldMethodDefinition)

                            If lIsUpdatedStandardTranslation OrElse lIsUpdatedMethodCellTranslation OrElse lIsUpdatedMethodCellValueListTranslation Then
                                Return
                            End If

                            ' Reached when nothing in the translations changed, so the edit must
                            ' have touched non-translation data on a read-only version.
                            Throw New BusinessException(GetTranslatedException("ReadOnlyItem")) 'MethodDefinition is not editable for current user or read only
                        Else
                            Throw New BusinessException(GetTranslatedException("ReadOnlyItem")) 'MethodDefinition is not editable for current user or read only
                        End If
                    End If
                End If
            End If

            ' Differences are computed over the whole DTOs. The header is written or inserted only
            ' when some exist, so an unchanged header causes no write.
            Dim lDifferences = lCurrentComparer.Compare(aNewMethodDefinition, aOldMethodDefinition)

            If lDifferences.Differences.Any Then
                Me.UpdateMethodDefinitionRecord(aNewMethodDefinition, lDifferences, aOldMethodDefinition)
            End If

            ' create access rights
            AccessRights.Update(If(aNewMethodDefinition.AccessRights IsNot Nothing, aNewMethodDefinition.AccessRights, New List(Of AccessRightDTO)),
                                If(aOldMethodDefinition.AccessRights IsNot Nothing AndAlso Not lIsObjectCreatedWithThisVersion, aOldMethodDefinition.AccessRights, New List(Of AccessRightDTO)),
                                aNewMethodDefinition.ObjectId, aNewMethodDefinition.ObjectVersion)

            ' create attributes
            Dim lMethodDefinitionVersion As Global.RnD.Model.EF.RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aNewMethodDefinition.ObjectId, aNewMethodDefinition.ObjectVersion)

            ' Each helper receives the new and old lists with Nothing replaced by empty lists. For
            ' a newly created object the old list is forced empty, so every child is inserted
            ' rather than compared.
            Me.Attributes.Update(If(aNewMethodDefinition.Attributes IsNot Nothing, aNewMethodDefinition.Attributes.ToList, New List(Of AttributeDTO)),
                                 If(aOldMethodDefinition.Attributes IsNot Nothing AndAlso Not lIsObjectCreatedWithThisVersion, aOldMethodDefinition.Attributes.ToList, New List(Of AttributeDTO)),
                                 lMethodDefinitionVersion)

            ' copy method cells
            Me.MethodCells.Update(If(aNewMethodDefinition.MethodCells IsNot Nothing, aNewMethodDefinition.MethodCells.ToList, New List(Of MethodDefinitionMethodCellDTO)),
                                  If(aOldMethodDefinition.MethodCells IsNot Nothing AndAlso Not lIsObjectCreatedWithThisVersion, aOldMethodDefinition.MethodCells.ToList, New List(Of MethodDefinitionMethodCellDTO)),
                                  aNewMethodDefinition.ObjectId, aNewMethodDefinition.ObjectVersion)

            ' copy translations
            Me.MultiLanguage.UpdateTranslations(aNewMethodDefinition)

            ' copy measurement ranges
            Me.MeasurementRanges.UpdateMeasurementRanges(If(aNewMethodDefinition.MeasurementRanges IsNot Nothing, aNewMethodDefinition.MeasurementRanges.ToList, New List(Of MeasurementRangesDTO)),
                                                         If(aOldMethodDefinition.MeasurementRanges IsNot Nothing AndAlso Not lIsObjectCreatedWithThisVersion, aOldMethodDefinition.MeasurementRanges.ToList, New List(Of MeasurementRangesDTO)),
                                                         lMethodDefinitionVersion)

            ' Equipment types follow the same new-versus-old pattern, keyed by the new id and
            ' version.
            Me.MethodDefinitionEquipmentTypes.Update(If(aNewMethodDefinition.EquipmentTypes IsNot Nothing, aNewMethodDefinition.EquipmentTypes.ToList, New List(Of EquipmentTypeLinkDTO)),
                                                     If(aOldMethodDefinition.EquipmentTypes IsNot Nothing AndAlso Not lIsObjectCreatedWithThisVersion, aOldMethodDefinition.EquipmentTypes.ToList, New List(Of EquipmentTypeLinkDTO)),
                                                     aNewMethodDefinition.ObjectId, aNewMethodDefinition.ObjectVersion)

            ' Reads the SOP document link currently stored for the new id and version, to decide
            ' whether the assigner has to be called.
            Dim lSOPDocument = Session.Context.RndvMtDc.FirstOrDefault(Function(x) x.MT = aNewMethodDefinition.ObjectId.Value AndAlso x.VERSION = aNewMethodDefinition.ObjectVersion.Value)

            ' The assigner runs for a new object, when no document is given, when none is stored
            ' yet, or when the stored DC differs from the given ID. For example, stored DC 7 and
            ' given ID 7 skip the call, while stored 7 and given 9 reassign.
            If lIsObjectCreatedWithThisVersion OrElse aNewMethodDefinition.AssignedDocument Is Nothing OrElse lSOPDocument Is Nothing OrElse lSOPDocument.DC <> aNewMethodDefinition.AssignedDocument.ID Then
                SopDocumentAssigner.UpdateSOPDocument(aNewMethodDefinition.ObjectId.Value, aNewMethodDefinition.ObjectVersion.Value, aNewMethodDefinition.AssignedDocument)
            End If

            ' Competences are updated last, with the same null and new-object handling as the
            ' other children.
            Competences.Update(If(aNewMethodDefinition.Competences IsNot Nothing, aNewMethodDefinition.Competences.ToList, New List(Of CompetenceFullDTO)),
                               If(aOldMethodDefinition.Competences IsNot Nothing AndAlso Not lIsObjectCreatedWithThisVersion, aOldMethodDefinition.Competences.ToList, New List(Of CompetenceFullDTO)),
                               aNewMethodDefinition.ObjectId, aNewMethodDefinition.ObjectVersion)

        End Sub
#End Region


        ''' <summary>
        ''' Compares only the Translations collections. If they differ, the DTO's translations are
        ''' written through MultiLanguage and True is returned, which lets the caller accept a
        ''' translation-only edit on a read-only version.
        ''' </summary>
        Friend Function UpdateTranslationsFor_Method_IfNeeded(aNewMethodDefinition As MethodDefinitionFullDTO, aOldMethodDefinition As MethodDefinitionFullDTO) As Boolean
            Dim lResult As Boolean
            If CompareObjectsUtils.GetObjectComparer(GetType(MethodDefinitionFullDTO)).Compare(aNewMethodDefinition.Translations, aOldMethodDefinition.Translations).Differences.Any Then
                Me.MultiLanguage.UpdateTranslations(aNewMethodDefinition)
                lResult = True
            Else
                lResult = False
            End If

            Return lResult
        End Function


        ''' <summary>
        ''' Check is need update of MethodCells translations
        ''' </summary>
        Friend Function UpdateTranslationsFor_MethodCells_IfNeeded(aNewMethodDefinition As MethodDefinitionFullDTO, aOldMethodDefinition As MethodDefinitionFullDTO) As Boolean
            ' Cells are paired only when both lists have the same count. Otherwise the function
            ' returns Nothing, which as a Boolean is False, so a change in cell count is never
            ' reported as a translation-only edit.
            If aNewMethodDefinition.MethodCells.Count <> aOldMethodDefinition.MethodCells.Count Then Return Nothing

            Dim lResult As Boolean = False
            Dim lOldMethodCells As List(Of MethodDefinitionMethodCellDTO) = aOldMethodDefinition.MethodCells.ToList
            Dim lNewMethodCells As List(Of MethodDefinitionMethodCellDTO) = aNewMethodDefinition.MethodCells.ToList
            Dim lEntityComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(MethodDefinitionFullDTO))

            For Each lNewCell In lNewMethodCells
                ' Cells are paired by Method, Version and CellId rather than by position. Each
                ' .Value throws if its key is Nothing.
                Dim lOldCell = lOldMethodCells.FirstOrDefault(Function(findBy) findBy.Method.Value = lNewCell.Method.Value AndAlso findBy.Version.Value = lNewCell.Version.Value AndAlso findBy.CellId.Value = lNewCell.CellId.Value)

                ' A cell with no old counterpart has nothing to compare, so it is skipped.
                If lOldCell Is Nothing Then
                    Continue For
                End If

                ' Only the translations of the paired cells are compared, and only the changed
                ' cell's translations are written.
                If lEntityComparer.Compare(lNewCell.Translations, lOldCell.Translations).Differences.Any Then
                    Me.MultiLanguage.UpdateTranslations(lNewCell)

                    lResult = True
                End If
            Next

            Return lResult
        End Function


        ''' <summary>
        ''' Check is need update of MethodCells translations
        ''' </summary>
        Friend Function UpdateTranslationsFor_MethodCellsValueList_Needed(aNewMethodDefinition As MethodDefinitionFullDTO, aOldMethodDefinition As MethodDefinitionFullDTO) As Boolean
            ' The same count rule applies: differing counts give Nothing, which here means False.
            If aNewMethodDefinition.MethodCells.Count <> aOldMethodDefinition.MethodCells.Count Then Return Nothing

            Dim lResult As Boolean = False
            Dim lOldMethodCells As List(Of MethodDefinitionMethodCellDTO) = aOldMethodDefinition.MethodCells.ToList
            Dim lNewMethodCells As List(Of MethodDefinitionMethodCellDTO) = aNewMethodDefinition.MethodCells.ToList
            Dim lEntityComparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(MethodDefinitionFullDTO))

            ' Only new cells that have a value list are visited.
            For Each lNewCell In (From lCell In lNewMethodCells
                                  Where lCell.ValueList IsNot Nothing
                                  Select lCell)
                ' Single is used here, unlike in the cell translation check, so a new cell without
                ' exactly one old cell of the same key throws InvalidOperationException.
                Dim lOldCell = lOldMethodCells.Single(Function(x) x.Method.Value = lNewCell.Method.Value AndAlso x.Version.Value = lNewCell.Version.Value AndAlso x.CellId.Value = lNewCell.CellId.Value)

                ' A value list added to a cell that had none does not count as a value-list edit.
                If lOldCell.ValueList Is Nothing Then
                    Continue For
                End If

                ' Compares the Values of both lists and lets MethodCells write the entry changes
                ' for that cell.
                If lEntityComparer.Compare(lNewCell.ValueList.Values, lOldCell.ValueList.Values).Differences.Any Then
                    Me.MethodCells.UpdateValueListEntries(lNewCell, lOldCell)

                    lResult = True
                End If
            Next

            Return lResult
        End Function

#Region "Create CellParameters"

        ''' <summary>
        ''' Builds a default version 1 method definition DTO. It reads the default settings for the
        ''' MethodDefinition object type, follows the lifecycle transition out of status 1000002 to
        ''' pick the starting status and its flags, and maps the resulting header. The RndvMt entity
        ''' is not added to the context here, but its id is drawn from SequenceGenerator.
        ''' </summary>
        Friend Function CreateMethodDefinition() As MethodDefinitionFullDTO Implements IMethodDefinition.CreateMethodDefinition
            Dim lInstance = New MethodDefinitionFullDTO
            Dim lMethodDefinitionHeader = New Global.RnD.Model.EF.RndvMt

            ' The settings row for method definitions supplies DEF_LC and LOG_HS. If no row
            ' exists, the later accesses to lDefDc throw NullReferenceException.
            Dim lDefDc = (From lDef In Session.Context.RndvObjects
                          Where lDef.OBJECT = Global.RnD.Common.Enums.ObjectType.MethodDefinition
                          Select lDef).FirstOrDefault

            ' The default sample lifecycle comes from the Sample object type's settings. When that
            ' row is missing, SC_LC stays Nothing.
            Dim lDefaultLifeCycle = (From lDefLc In Session.Context.RndvObjects
                                     Where lDefLc.OBJECT = Global.RnD.Common.Enums.ObjectType.Sample).FirstOrDefault

            ' The transition from status 1000002 in the default lifecycle. Its SS_TO becomes the
            ' status of the new definition.
            Dim lLifeCycleSs = (From lSs In Session.Context.RndvLcTr
                                Where lSs.LC = lDefDc.DEF_LC AndAlso lSs.SS_FROM = 1000002
                                Select lSs).FirstOrDefault

            ' The flags of that target status supply ACTIVE and ALLOW_MODIFY.
            Dim lFlags = (From lSsFlags In Session.Context.RndvSs
                          Where lSsFlags.SS = lLifeCycleSs.SS_TO
                          Select lSsFlags).FirstOrDefault

            ' The active row of the default lifecycle supplies LC_VERSION and the lifecycle
            ' description.
            Dim lLifeCycle = (From lLc In Session.Context.RndvLc
                              Where lLc.LC = lDefDc.DEF_LC And lLc.ACTIVE = NullableBool.True
                              Select lLc).FirstOrDefault

            lMethodDefinitionHeader.MT = SequenceGenerator.GetSequence(Of Global.RnD.Model.EF.RndvMt)
            lMethodDefinitionHeader.ACTIVE = lFlags.ACTIVE
            lMethodDefinitionHeader.AR = Global.RnD.Common.Enums.AccessRight.Write
            lMethodDefinitionHeader.AUTORECALC = NullableBool.True
            lMethodDefinitionHeader.AUTO_CREATE_CELLS = NullableBool.True
            lMethodDefinitionHeader.ALLOW_MODIFY = lFlags.ALLOW_MODIFY
            lMethodDefinitionHeader.LC = lDefDc.DEF_LC
            lMethodDefinitionHeader.LC_VERSION = lLifeCycle.VERSION
            lMethodDefinitionHeader.LOG_HS = lDefDc.LOG_HS
            lMethodDefinitionHeader.SS = lLifeCycleSs.SS_TO
            lMethodDefinitionHeader.SC_LC = If(lDefaultLifeCycle Is Nothing, Nothing, lDefaultLifeCycle.DEF_LC)
            lMethodDefinitionHeader.VERSION = 1
            lMethodDefinitionHeader.INHERIT_AU = ThreeState.Yes
            lMethodDefinitionHeader.ME_RESULT_EDITABLE = NullableBool.True
            lMethodDefinitionHeader.CONFIRM_COMPLETE = NullableBool.False

            ' Only header fields are mapped. Access rights, attributes and equipment types are set
            ' below, while cells, measurement ranges and competences stay unset.
            CustomMapper.Map(lMethodDefinitionHeader, DirectCast(lInstance, MethodDefinitionHeaderDTO))

            lInstance.LifeCycleDescription = lLifeCycle.NAME

            ' A separate AccessRightsManager on the same session supplies the initial rights for
            ' the MethodDefinition object type.
            Dim lAccessRightsManager As New Global.RnD.BusinessLayer.EF.AccessRight.AccessRightsManager(Session)

            lInstance.AccessRights = lAccessRightsManager.GetInitialAccessRights(Global.RnD.Common.Enums.ObjectType.MethodDefinition)
            lInstance.Attributes = New List(Of AttributeDTO)
            lInstance.EquipmentTypes = New List(Of EquipmentTypeLinkDTO)

            Return lInstance
        End Function

#End Region

#Region "CRUD Operations"

        ''' <summary>
        ''' Writes header changes for the id and version in aMethodDefinition. If no entity exists
        ''' yet it is inserted; otherwise only the properties that differ are copied onto the
        ''' tracked entity.
        ''' </summary>
        Private Sub UpdateMethodDefinitionRecord(aMethodDefinition As MethodDefinitionFullDTO, aComparisonResult As ComparisonResult, aOldMethodDefinition As MethodDefinitionFullDTO)
            Dim lEntity = Session.Context.RndvMt.FindFast(Session.Context, aMethodDefinition.ObjectId, aMethodDefinition.ObjectVersion)

            If lEntity Is Nothing Then
                ' The caller's old DTO loses its access rights, so the later AccessRights.Update
                ' in UpdateMethodDefinition treats every right as new for the inserted version.
                aOldMethodDefinition.AccessRights = New List(Of AccessRightDTO)
                ' The same id means another version of this object, so it is a plain insert with
                ' no old DTO. A different id passes the old DTO so the audit records an edit
                ' against it.
                If aMethodDefinition.ObjectId = aOldMethodDefinition.ObjectId Then
                    InsertMethodDefinition(aMethodDefinition)
                Else
                    InsertMethodDefinition(aMethodDefinition, Nothing, aOldMethodDefinition)
                End If
            Else
                Dim lNewMethodDefinitionHeader = New MethodDefinitionFullDTO
                ' The entity is mapped to a header DTO, SetObjectDifferenceOnly overwrites only
                ' the differing properties on it, and it is mapped back. Unchanged columns
                ' therefore keep their stored values.
                CustomMapper.Map(lEntity, DirectCast(lNewMethodDefinitionHeader, MethodDefinitionHeaderDTO))
                aComparisonResult.SetObjectDifferenceOnly(lNewMethodDefinitionHeader)
                CustomMapper.Map(lNewMethodDefinitionHeader, lEntity)

                ' Compared against Difference.PropertyName, so it must match the DTO property name
                ' exactly, spelling included.
                Dim LifeCycleStatePropertyName As String = "SampleLifyCycleId"

                If aComparisonResult.Differences.Any(Function(x As Difference) x.PropertyName.Equals(LifeCycleStatePropertyName)) Then
                    ' When the sample lifecycle changed, its version column is set to the active
                    ' version of the newly chosen lifecycle.
                    Dim lObjectVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(aMethodDefinition.SampleLifyCycleId, -1D)
                    lEntity.SC_LC_VERSION = lObjectVersion
                End If

                ' Flags are normalized whether or not they differ. Undefined becomes False for
                ' AUTORECALC and CONFIRM_COMPLETE, and Undefined becomes Yes for INHERIT_AU.
                ' ME_RESULT_EDITABLE is True only when it is explicitly True.
                lEntity.AUTORECALC = If(aMethodDefinition.AutoRecalculate = NullableBool.Undefined, NullableBool.False, aMethodDefinition.AutoRecalculate)
                lEntity.CONFIRM_COMPLETE = If(aMethodDefinition.ConfirmComplete = NullableBool.Undefined, NullableBool.False, aMethodDefinition.ConfirmComplete)
                lEntity.INHERIT_AU = If(aMethodDefinition.InheritAttribute = ThreeState.Undefined, ThreeState.Yes, aMethodDefinition.InheritAttribute)
                lEntity.ME_RESULT_EDITABLE = If(aMethodDefinition.ResultEditable = NullableBool.True, NullableBool.True, NullableBool.False)
                ' Marks the row's audit action as an edit.
                lEntity.WHAT = What.METHODDEFINITION_EDIT.ToString()

                Session.Context.Entry(lEntity).CurrentValues.SetValues(lEntity)
            End If
        End Sub

        ''' <summary>
        ''' Builds a new RndvMt entity from the DTO and rejects a short description already used by
        ''' another id. It then applies status 1000003 with that status's flags, the defaults, the
        ''' lifecycle versions and the audit text, and adds the entity to the context.
        ''' </summary>
        Private Sub InsertMethodDefinition(aNewMethodDefinitionDto As MethodDefinitionFullDTO, Optional aBaseEntityVersion As Decimal? = Nothing, Optional aOldMethodDefinitionDto As MethodDefinitionFullDTO = Nothing)
            Dim lNewMethodDefinitionEntity = New Global.RnD.Model.EF.RndvMt

            Dim lOldMethodDefinitionEntity As New Global.RnD.Model.EF.RndvMt

            CustomMapper.Map(aNewMethodDefinitionDto, lNewMethodDefinitionEntity)

            ' The duplicate check runs in a separate session created from this one. It ignores
            ' case through ToLower and skips rows with the same MT, so versions of the same object
            ' may share a description.
            Using lSession = SessionFactoryLocator.Factory.Create(Me.Session)
                If (From lMt In lSession.Context.RndvMt
                    Where lMt.SHORT_DESC.ToLower() = lNewMethodDefinitionEntity.SHORT_DESC.ToLower() AndAlso lMt.MT <> lNewMethodDefinitionEntity.MT
                    Select lMt).Any Then
                    Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
                End If
            End Using

            ' Single throws if status 1000003 is missing or appears more than once.
            Dim lNewMethodDefinitionFlags = (From lSs In Session.Context.RndvSs
                                             Where lSs.SS = 1000003
                                             Select lSs).Single

            lNewMethodDefinitionEntity.ALLOW_MODIFY = lNewMethodDefinitionFlags.ALLOW_MODIFY
            lNewMethodDefinitionEntity.ACTIVE = lNewMethodDefinitionFlags.ACTIVE
            lNewMethodDefinitionEntity.SS = 1000003
            ' Flags left Undefined by the mapping are stored as False.
            lNewMethodDefinitionEntity.CALIBRATION = If(lNewMethodDefinitionEntity.CALIBRATION = NullableBool.Undefined, NullableBool.False, lNewMethodDefinitionEntity.CALIBRATION)
            lNewMethodDefinitionEntity.IS_TEMPLATE = lNewMethodDefinitionEntity.IS_TEMPLATE
            lNewMethodDefinitionEntity.AUTO_CREATE_CELLS = If(lNewMethodDefinitionEntity.AUTO_CREATE_CELLS = NullableBool.Undefined, NullableBool.False, lNewMethodDefinitionEntity.AUTO_CREATE_CELLS)
            lNewMethodDefinitionEntity.ME_RESULT_EDITABLE = If(lNewMethodDefinitionEntity.ME_RESULT_EDITABLE = NullableBool.True, NullableBool.True, NullableBool.False)
            lNewMethodDefinitionEntity.AUTORECALC = If(aNewMethodDefinitionDto.AutoRecalculate = NullableBool.Undefined, NullableBool.False, aNewMethodDefinitionDto.AutoRecalculate)
            lNewMethodDefinitionEntity.CONFIRM_COMPLETE = If(aNewMethodDefinitionDto.ConfirmComplete = NullableBool.Undefined, NullableBool.False, aNewMethodDefinitionDto.ConfirmComplete)
            ' A missing sample lifecycle defaults to 1000006.
            lNewMethodDefinitionEntity.SC_LC = If(lNewMethodDefinitionEntity.SC_LC.HasValue, lNewMethodDefinitionEntity.SC_LC, 1000006)

            ' Lifecycle versions are resolved only after SC_LC has its default, so the sample
            ' lifecycle version belongs to the final SC_LC.
            Dim lLivecyleVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(lNewMethodDefinitionEntity.LC, -1D)
            Dim lScLivecyleVersion = VersionValidator.GetActiveVersion(Of Global.RnD.Model.EF.RndvLc)(lNewMethodDefinitionEntity.SC_LC, -1D)

            lNewMethodDefinitionEntity.LC_VERSION = lLivecyleVersion
            lNewMethodDefinitionEntity.SC_LC_VERSION = lScLivecyleVersion

            lNewMethodDefinitionEntity.INHERIT_AU = If(aNewMethodDefinitionDto.InheritAttribute = ThreeState.Undefined, ThreeState.Yes, aNewMethodDefinitionDto.InheritAttribute)

            lNewMethodDefinitionEntity.WHAT = What.ME_NEW.ToString()

            ' Among the callers here, only CreateNewVersion passes a base version. The audit
            ' description then records it under the BaseEntityVersion key.
            If aBaseEntityVersion.HasValue Then
                Dim lData As New Dictionary(Of String, Object)
                lData.Add(WhatDescriptionProperties.BaseEntityVersion.GetDescription, aBaseEntityVersion)
                lNewMethodDefinitionEntity.SetAuditWhatDescription(What.METHODDEFINITION_NEW_VERSION_FROM.GetDescription, Session, Nothing, lData)
            End If

            ' With an old DTO, WHAT becomes ME_EDIT. The old header is mapped into a detached
            ' entity and passed together with the new one to SetAuditWhatDescription.
            If aOldMethodDefinitionDto Is Nothing Then
                lNewMethodDefinitionEntity.WHAT = What.ME_NEW.ToString()
            Else
                lNewMethodDefinitionEntity.WHAT = What.ME_EDIT.ToString()
                CustomMapper.Map(aOldMethodDefinitionDto, lOldMethodDefinitionEntity)
                lNewMethodDefinitionEntity.SetAuditWhatDescription(lNewMethodDefinitionEntity.WHAT, Session, lOldMethodDefinitionEntity, Nothing)
            End If

            ' Stages the insert on the shared context; no save happens in this method.
            Session.Context.RndvMt.AddFast(Session.Context, lNewMethodDefinitionEntity)
        End Sub

        ''' <summary>
        ''' Copies every RndvMtLang row of the parent version to the new version, keeping MT,
        ''' language, short description and description. A parent with no rows adds nothing.
        ''' </summary>
        Private Sub AddTranslationsToStandardProperties(aParentID As Decimal?, aParentVersion As Decimal?, aCurrentVersion As Decimal?)
            Dim lParentTranslations = (From x In Session.Context.RndvMtLang
                                       Where x.MT = aParentID.Value AndAlso x.VERSION = aParentVersion.Value)

            For Each lParentTranslation In lParentTranslations
                Dim lNewTranslation As New Global.RnD.Model.EF.RndvMtLang With {.MT = lParentTranslation.MT,
                                                                     .VERSION = aCurrentVersion.Value,
                                                                     .LANG_ID = lParentTranslation.LANG_ID,
                                                                     .SHORT_DESC = lParentTranslation.SHORT_DESC,
                                                                     .DESCRIPTION = lParentTranslation.DESCRIPTION}
                Session.Context.RndvMtLang.Add(lNewTranslation)
            Next

        End Sub

#End Region

#End Region

#Region "Properties"

        ''' <summary>
        ''' Each helper below is created on first access and then cached, bound to this object's
        ''' session, so all of its reads and staged writes use the same context.
        ''' </summary>
        Private mMethodDefinitionAccessRights As MethodDefinitionAccessRights
        Private ReadOnly Property AccessRights As MethodDefinitionAccessRights
            Get
                If mMethodDefinitionAccessRights Is Nothing Then
                    mMethodDefinitionAccessRights = New MethodDefinitionAccessRights(Session)
                End If
                Return mMethodDefinitionAccessRights
            End Get
        End Property

        Private mAttributes As MethodDefinitionAttributes
        Private ReadOnly Property Attributes As MethodDefinitionAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New MethodDefinitionAttributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

        ''' <summary>
        ''' MethodCells also performs the value-list entry updates used by the translation-only edit
        ''' path.
        ''' </summary>
        Private mMethodCells As MethodCells
        Private ReadOnly Property MethodCells As MethodCells
            Get
                If mMethodCells Is Nothing Then
                    mMethodCells = New MethodCells(Session)
                End If
                Return mMethodCells
            End Get
        End Property

        Private mMeasurementRanges As MethodDefinitionMeasurementRanges
        Private ReadOnly Property MeasurementRanges As MethodDefinitionMeasurementRanges
            Get
                If mMeasurementRanges Is Nothing Then
                    mMeasurementRanges = New MethodDefinitionMeasurementRanges(Session)
                End If
                Return mMeasurementRanges
            End Get
        End Property

        Private mMethodDefinitionEquipmentTypes As MethodDefinitionEquipmentTypes
        Private ReadOnly Property MethodDefinitionEquipmentTypes As MethodDefinitionEquipmentTypes
            Get
                If mMethodDefinitionEquipmentTypes Is Nothing Then
                    mMethodDefinitionEquipmentTypes = New MethodDefinitionEquipmentTypes(Session)
                End If
                Return mMethodDefinitionEquipmentTypes
            End Get
        End Property

        ''' <summary>
        ''' MethodSOPDocument both reads the assigned document in GetFull and sets it during
        ''' creation and update.
        ''' </summary>
        Private mSopDocumentAssigner As MethodSOPDocument
        Private ReadOnly Property SopDocumentAssigner As MethodSOPDocument
            Get
                If mSopDocumentAssigner Is Nothing Then
                    mSopDocumentAssigner = New MethodSOPDocument(Session)
                End If
                Return mSopDocumentAssigner
            End Get
        End Property

        Private mMethodDefinitionCompetences As MethodDefinitionCompetences
        Private ReadOnly Property Competences As MethodDefinitionCompetences
            Get
                If mMethodDefinitionCompetences Is Nothing Then
                    mMethodDefinitionCompetences = New MethodDefinitionCompetences(Session)
                End If
                Return mMethodDefinitionCompetences
            End Get
        End Property

#End Region

    End Class

End Namespace
