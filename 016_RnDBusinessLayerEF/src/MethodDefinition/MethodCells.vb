' Loads and saves the cells of a method definition. GetHeaders reads the stored RndvMtCell rows
' for a method id and version. It turns each row into a DTO and adds its value list or SQL text,
' translations, equipment types, spreadsheet, layout and linked documents. Update normalises
' sequences, compares the new list with the old one, and calls Save only when they differ. Save
' stamps the parent keys on each new cell, then adds or updates it, and finally deletes the old
' cells that are left over along with their dependent rows. Helper managers are created lazily on
' the same session, so every change goes through one context.
Imports System.Reflection
Imports Ninject.Infrastructure.Language
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Cost_Centers
Imports RnD.BusinessLayer.EF.Documents
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SpreadSheet
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Ninject.Extensions
Imports RnD.Common.Utilities
Imports RnD.Languages
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity

Namespace MethodDefinition
    Public Class MethodCells
        Inherits BusinessObject
        Implements IMethodCells

        ''' <summary>
        ''' Backing fields for the lazily created managers in the Managers region. Each is built on
        ''' this object's session on first use and then reused.
        ''' </summary>
        Private mValueList As MethodCellValueList
        Private mMethodCellEquipmentTypes As MethodCellEquipmentTypes
        Private mMethodCellSpreadSheet As BusinessLayer.EF.SpreadSheet.MethodCellSpreadSheet
        Private mDocument As Document
        Private mAssignedDocument As AssignedDocument(Of RndvMtCellDc, RndvMtCell)

        ''' <summary>
        ''' The session passed to BusinessObject supplies the Context that every query in this class
        ''' uses.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Builds one DTO for each stored cell of the given method id and version, and returns an
        ''' empty list when no row matches. Each row is mapped with CustomMapper and then completed
        ''' in order: lookup data, translations, and equipment types keyed by the mapped Method,
        ''' Version and CellId. Spreadsheet cells also get their spreadsheet, and linked-document
        ''' cells get layout and documents.
        ''' </summary>
        Friend Function GetHeaders(ByVal aMethodCellId As Decimal, ByVal aMethodCellVersion As Decimal) As List(Of MethodDefinitionMethodCellDTO) _
            Implements BusinessLayer.Interfaces.IMethodCells.GetHeaders
            Dim lResult As New List(Of MethodDefinitionMethodCellDTO)
            Dim lCells As List(Of RndvMtCell) = Me.Session.Context.RndvMtCell.Where(Function(x) x.MT = aMethodCellId _
                                                               AndAlso x.VERSION = aMethodCellVersion).ToList

            For Each lItem As RndvMtCell In lCells
                Dim lMethodDefinitionMethodCell As New MethodDefinitionMethodCellDTO
                CustomMapper.Map(lItem, lMethodDefinitionMethodCell)

                ' List lookups get their value list filled from the entity. Every other lookup
                ' pointer gets the SQL text instead, so only one of the two is filled here.
                If lMethodDefinitionMethodCell.LookUpPtr = LookUpPtrMTCELL.List Then
                    lMethodDefinitionMethodCell.ValueList = Me.ValueList.FillValueList(lItem, Me.ValueList.GetValueListType(lMethodDefinitionMethodCell.LookUpPtr), Nothing, lMethodDefinitionMethodCell.Format, True, False)
                Else
                    lMethodDefinitionMethodCell.SqlValue = ValueList.GetSqlStatement(lItem)
                End If

                ' Properties and translations are read before the linked-document branch below,
                ' which then filters them.
                lMethodDefinitionMethodCell.LocalizableProperties = Me.MultiLanguage.GetProperties(lMethodDefinitionMethodCell)
                lMethodDefinitionMethodCell.Translations = Me.MultiLanguage.GetTranslations(lMethodDefinitionMethodCell)
                lMethodDefinitionMethodCell.EquipmentTypes = Me.MethodCellEquipmentTypes.GetHeaders(lMethodDefinitionMethodCell.Method, lMethodDefinitionMethodCell.Version, lMethodDefinitionMethodCell.CellId)

                If lMethodDefinitionMethodCell.CellType = CellType.SpreadSheet Then
                    lMethodDefinitionMethodCell.SpreadSheet = Me.MethodCellSpreadSheet.GetSpreadSheet(lItem)
                End If

                If lMethodDefinitionMethodCell.CellType = CellType.LinkedDoc Then
                    ' A stored LY wins. When that column is null the preference-based default
                    ' layout is used, so every linked-document cell leaves here with a LayoutId.
                    lMethodDefinitionMethodCell.LayoutId = If(lItem.LY IsNot Nothing, lItem.LY, GetDefaultLayoutIdForDocumentListViewMtCell)
                    ' LayoutId is never null at this point, so the layout details are read for
                    ' exactly that id.
                    lMethodDefinitionMethodCell.LayoutDetails = GetLayoutDetailsForDocumentListViewMtCell(lMethodDefinitionMethodCell.LayoutId)

                    ' We should remove key values which are of type code
                    lMethodDefinitionMethodCell.LocalizableProperties = lMethodDefinitionMethodCell.LocalizableProperties.Where(Function(x) x.Key <> "VALUE_S").ToList
                    ' The same VALUE_S key is dropped from every translation, so translations keep
                    ' matching the filtered property list.
                    For Each lTranslationDTO In lMethodDefinitionMethodCell.Translations
                        ' We should remove key values which are of type code
                        lTranslationDTO.LocalizedProperties = lTranslationDTO.LocalizedProperties.Where(Function(x) x.Key <> "VALUE_S").ToList

                    Next
                    ' Fills DocumentHeaders by looking the cell up again in the context.
                    AttachDocuments(lMethodDefinitionMethodCell)
                End If
                lResult.Add(lMethodDefinitionMethodCell)
            Next
            Return lResult

        End Function

        ''' <summary>
        ''' Entry point for saving a method's cells. aParentId and aParentVersion become the Method
        ''' and Version of every new cell in Save. When the whole new list equals the old one, no
        ''' entity is touched. The old list is handed to Save, which removes matched items from it.
        ''' </summary>
        Friend Sub Update(ByVal aNewMethodCells As IList(Of MethodDefinitionMethodCellDTO), _
                                   aOldMethodCells As List(Of MethodDefinitionMethodCellDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)

            ' Runs before the comparison, so any change it makes to the new cells is itself seen
            ' as a difference below.
            Common.SequenceCalculator.VerifyAndUpdateSequences(aNewMethodCells.ToEnumerable, True)

            ' Compares the two complete lists with the shared comparer configuration, not cell by
            ' cell.
            Dim lComparisonResult = Utilities.CompareObjectsUtils.GetObjectComparer().Compare(aNewMethodCells, aOldMethodCells)
            If lComparisonResult.Differences.Any Then
                Me.Save(aNewMethodCells, aOldMethodCells, aParentId, aParentVersion)
            End If

        End Sub

        ''' <summary>
        ''' Re-reads the stored cell, then passes the new and old value lists, the new SQL text and
        ''' the lookup type to MethodCellValueList.Update. A null list on either side is replaced by
        ''' an empty ValueList, so the update always gets two collections.
        ''' </summary>
        Friend Sub UpdateValueListEntries(aNewMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO, _
                                          aOldMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO)

            ' A/Q Trimming
            Dim lItemFromDatabase As RndvMtCell = Me.Session.Context.RndvMtCell.FindFast(Me.Session.Context, _
                                                                                         aNewMethodDefinitionMethodCell.Method, _
                                                                                         aNewMethodDefinitionMethodCell.Version, _
                                                                                         aNewMethodDefinitionMethodCell.CellId)


            Dim lIsTrimmedNew As Boolean = (Not String.IsNullOrWhiteSpace(aNewMethodDefinitionMethodCell.Format) AndAlso aNewMethodDefinitionMethodCell.Format.StartsWith(Format.NonLocalizableFixedLengthText.GetDescription))
            Dim lIsTrimmedOld As Boolean = (String.IsNullOrWhiteSpace(aOldMethodDefinitionMethodCell.Format) OrElse Not aOldMethodDefinitionMethodCell.Format.StartsWith(Format.NonLocalizableFixedLengthText.GetDescription))

            ' lIsTrimmed ends up True only when the new format starts with the
            ' NonLocalizableFixedLengthText description and the old format is blank or does not.
            ' For example, an old blank format and a new one with that prefix give True, while
            ' both having the prefix give False.
            Dim lIsTrimmed As Boolean = False
            If lIsTrimmedNew Then
                If lIsTrimmedOld Then
                    lIsTrimmed = True
                End If
            End If

            ' The lookup type comes from the new DTO's LookUpPtr, so the new state decides whether
            ' the list or the SQL side is written.
            Me.ValueList.Update(If(aNewMethodDefinitionMethodCell.ValueList IsNot Nothing, aNewMethodDefinitionMethodCell.ValueList, New ValueList(Of ValueListBaseDTO)), _
                                If(aOldMethodDefinitionMethodCell.ValueList IsNot Nothing, aOldMethodDefinitionMethodCell.ValueList, New ValueList(Of ValueListBaseDTO)), _
                                aNewMethodDefinitionMethodCell.SqlValue, lItemFromDatabase, Me.ValueList.GetValueListType(aNewMethodDefinitionMethodCell.LookUpPtr), lIsTrimmed)
        End Sub

        ''' <summary>
        ''' Reads the preference named dclistViewLy with SEQ 2 and converts its PREF_VALUE to
        ''' Decimal. The query runs again on every call.
        ''' </summary>
        Friend Function GetDefaultLayoutIdForDocumentListViewMtCell() As Decimal _
            Implements BusinessLayer.Interfaces.IMethodCells.GetDefaultLayoutIdForDocumentListViewMtCell
            Return Convert.ToDecimal((From lPref In Me.Session.Context.RndvPref
                                      Where lPref.PREF_NAME = "dclistViewLy" AndAlso lPref.SEQ = 2
                                      Select lPref).FirstOrDefault.PREF_VALUE)
        End Function

        ''' <summary>
        ''' Resolves layout details for the given id, or for the preference default when the id is
        ''' Nothing.
        ''' </summary>
        Friend Function GetLayoutDetailsForDocumentListViewMtCell(aLayoutId As Decimal?) As IEnumerable(Of LayoutDetailDTO)
            If aLayoutId Is Nothing Then
                Return Me.Layout.GetLayoutDetailsBasedOnId(GetDefaultLayoutIdForDocumentListViewMtCell)
            Else
                Return Me.Layout.GetLayoutDetailsBasedOnId(aLayoutId.Value)
            End If
        End Function

        ''' <summary>
        ''' Applies the difference between the new and old document headers of a cell to its stored
        ''' row through AssignedDocument. A null old DTO or header list counts as empty, so in that
        ''' case every new header is treated as added. lWhats tells AssignedDocument which What
        ''' value to use for added, updated and removed documents.
        ''' </summary>
        Friend Sub UpdateMethodCellDocuments(ByVal aNewMethodCellDto As MethodDefinitionMethodCellDTO, ByVal aOldMethodCellDto As MethodDefinitionMethodCellDTO) _
            Implements BusinessLayer.Interfaces.IMethodCells.UpdateMethodCellDocuments
            Dim lItemFromDatabase As RndvMtCell = Me.Session.Context.RndvMtCell.FindFast(Me.Session.Context, aNewMethodCellDto.Method, aNewMethodCellDto.Version, aNewMethodCellDto.CellId)
            Dim lOldDocumentHeaders As List(Of DocumentHeaderDTO) = If(aOldMethodCellDto IsNot Nothing AndAlso aOldMethodCellDto.DocumentHeaders IsNot Nothing, aOldMethodCellDto.DocumentHeaders, New List(Of DocumentHeaderDTO))

            Dim lWhats As New Dictionary(Of DocumentsWhatType, What)() From {
                                       {DocumentsWhatType.DocumentsAdded, What.MethodCellDocument},
                                       {DocumentsWhatType.DocumentsUpdated, What.MethodCellDocumentVersion},
                                       {DocumentsWhatType.DocumentsRemoved, What.MethodCellDocumentFile}
                                   }

            ' A cell still in the Added state was created earlier in this same context, for
            ' example by AddMethodCell, and it gets a different What value for added documents.
            If Me.Session.Context.Entry(lItemFromDatabase).State = EntityState.Added Then
                lWhats(DocumentsWhatType.DocumentsAdded) = What.StabilityStudySubstanceDocument
            End If

            AssignedDocument.UpdateAssignedDocuments(aNewMethodCellDto.DocumentHeaders, lOldDocumentHeaders, lItemFromDatabase, lWhats, Nothing)
        End Sub


        ''' <summary>
        ''' Persists the new cell list against the old one. It relies on a fixed order: stamp parent
        ''' keys, match and add or update each new cell, then delete whatever old cells were not
        ''' matched. The check for duplicate Cell values runs before any cell is added, updated or
        ''' removed.
        ''' </summary>
        Private Sub Save(ByVal aNewMethodCells As ICollection(Of MethodDefinitionMethodCellDTO), _
                         ByVal aOldMethodCells As ICollection(Of MethodDefinitionMethodCellDTO), _
                         ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)


            ' When there are new cells but no old ones, the spreadsheet manager is given all new
            ' cells first.
            If (aNewMethodCells.Count > 0 AndAlso aOldMethodCells.Count = 0) Then
                MethodCellSpreadSheet.OnCreateNewVersionOrCopy(aNewMethodCells.ToList)
            End If


            ' check soon to be added methodcell CELL for duplicates
            ' SHORT_DESCRIPTION is stored here ...
            Dim lCellsId = aNewMethodCells.Select(Function(x) x.Cell)
            ' Example: three new cells with Cell values A, B, A give a count of 3 against 2
            ' distinct values, so the save stops with a translated BusinessException.
            If lCellsId.Count <> lCellsId.Distinct.Count Then
                Throw New BusinessException(GetTranslatedException("MethodDuplicateMethodCellShortDesc"))
            End If


            ' Parent keys are stamped before matching, so old cells are matched using the parent's
            ' id and version rather than whatever the DTO carried.
            For Each lNewMethodDefinitionMethodCell In aNewMethodCells
                lNewMethodDefinitionMethodCell.Method = aParentId
                lNewMethodDefinitionMethodCell.Version = aParentVersion

                ' Find matching oldItem
                Dim lOldMethodDefinitionMethodCell = aOldMethodCells.FirstOrDefault(Function(aX) aX.Method.Value = lNewMethodDefinitionMethodCell.Method.Value _
                                                                                     AndAlso aX.Version.Value = lNewMethodDefinitionMethodCell.Version.Value _
                                                                                     AndAlso aX.CellId.Value = lNewMethodDefinitionMethodCell.CellId.Value)
                ' A Nothing result means the cell has no stored row yet, and AddOrUpdate will add
                ' it.
                Dim lItemFromDatabase As RndvMtCell = Me.Session.Context.RndvMtCell.FindFast(Me.Session.Context, lNewMethodDefinitionMethodCell.Method, _
                                                                                             lNewMethodDefinitionMethodCell.Version, _
                                                                                             lNewMethodDefinitionMethodCell.CellId)

                If lOldMethodDefinitionMethodCell IsNot Nothing Then
                    ' Removing each matched DTO leaves in aOldMethodCells only the cells absent
                    ' from the new list, which the deletion step below relies on. This changes the
                    ' caller's collection.
                    aOldMethodCells.Remove(lOldMethodDefinitionMethodCell)
                End If

                AddOrUpdate(lNewMethodDefinitionMethodCell, lOldMethodDefinitionMethodCell, lItemFromDatabase)
            Next


            ' Remove those that are not existing in the aNewMethodCells
            Dim lItemsToRemove = aOldMethodCells.Select(Function(lOldMethodCell) Me.Session.Context.RndvMtCell.FindFast(Me.Session.Context, _
                                                                                              lOldMethodCell.Method, _
                                                                                              lOldMethodCell.Version, _
                                                                                              lOldMethodCell.CellId)).Where(Function(lItemFromDatabase) lItemFromDatabase IsNot Nothing)


            For Each lRndvMtCell As RndvMtCell In lItemsToRemove
                ' WHAT is set before Remove, so the row is tagged as a method-cell deletion.
                lRndvMtCell.WHAT = What.MethodCellDeletion.ToString()

                ' Dependent rows are removed together with the cell: the spreadsheet for
                ' spreadsheet cells, and the RndvMtCellDc links for linked-document cells.
                If lRndvMtCell.CELL_TP = CellType.SpreadSheet Then
                    Me.MethodCellSpreadSheet.Remove(lRndvMtCell.SpreadSheet.SingleOrDefault)
                End If

                If lRndvMtCell.CELL_TP = CellType.LinkedDoc Then
                    If lRndvMtCell.RndvMtCellDc IsNot Nothing Then
                        Session.Context.RndvMtCellDc.RemoveRange(lRndvMtCell.RndvMtCellDc)
                    End If
                End If
                Session.Context.RndvMtCell.Remove(lRndvMtCell)

                ' The lookup type and value list come from the remaining old DTO, not from the
                ' entity being removed.
                Dim lMethodCell As MethodDefinitionMethodCellDTO = (From lCell In aOldMethodCells
                                                                    Where lCell.Method = lRndvMtCell.MT AndAlso _
                                                                                lCell.Version = lRndvMtCell.VERSION AndAlso _
                                                                                lCell.CellId = lRndvMtCell.CELL
                                                                    Select lCell).FirstOrDefault

                If lMethodCell.LookUpPtr = LookUpPtrMTCELL.List Then
                    If lMethodCell.ValueList IsNot Nothing Then
                        For Each lValueListBaseDTO As ValueListBaseDTO In lMethodCell.ValueList
                            ' Each value-list entry becomes an entity built from the DTO with the
                            ' cell's keys. It is marked Deleted and tagged, then passed to
                            ' RemoveFast without being loaded first.
                            Dim lRndvMtCellList As New RndvMtCellList()
                            CustomMapper.Map(lValueListBaseDTO, lRndvMtCellList)

                            lRndvMtCellList.MT = lRndvMtCell.MT
                            lRndvMtCellList.VERSION = lRndvMtCell.VERSION
                            lRndvMtCellList.CELL = lRndvMtCell.CELL
                            Session.Context.Entry(lRndvMtCellList).State = EntityState.Deleted
                            lRndvMtCellList.WHAT = What.MethodCellValueListValueDeletion.ToString()

                            Me.Session.Context.RndvMtCellList.RemoveFast(Me.Session.Context, lRndvMtCellList)
                        Next
                    End If
                Else
                    If lMethodCell.LookUpPtr = LookUpPtrMTCELL.Sql Then
                        ' For SQL lookups a single entity keyed by MT, VERSION and CELL is built
                        ' and deleted the same way.
                        Dim lRndvMtCellSql As New RndvMtCellSql()
                        lRndvMtCellSql.MT = lRndvMtCell.MT
                        lRndvMtCellSql.VERSION = lRndvMtCell.VERSION
                        lRndvMtCellSql.CELL = lRndvMtCell.CELL
                        Session.Context.Entry(lRndvMtCellSql).State = EntityState.Deleted
                        lRndvMtCellSql.WHAT = What.MethodCellValueListValueDeletion.ToString()

                        Me.Session.Context.RndvMtCellSql.RemoveFast(Me.Session.Context, lRndvMtCellSql)
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Adds the cell when no stored row exists and updates it otherwise. The old DTO may be
        ''' Nothing. Translations are updated in both cases, and spreadsheet or document handling
        ''' follows according to the cell type.
        ''' </summary>
        Private Sub AddOrUpdate(ByVal aNewMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO, ByVal aOldMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO, ByVal aItemFromDb As RndvMtCell)

            If aItemFromDb Is Nothing Then
                AddMethodCell(aNewMethodDefinitionMethodCell)
            Else
                UpdateMethodCell(aNewMethodDefinitionMethodCell, aOldMethodDefinitionMethodCell, aItemFromDb)
            End If

            Me.MultiLanguage.UpdateTranslations(aNewMethodDefinitionMethodCell)

            If aNewMethodDefinitionMethodCell.CellType = CellType.SpreadSheet Then
                ' Method and Version were stamped from the parent in Save, so CDec converts the
                ' parent's values.
                Me.MethodCellSpreadSheet.AddOrUpdate(aNewMethodDefinitionMethodCell, CDec(aNewMethodDefinitionMethodCell.Method), CDec(aNewMethodDefinitionMethodCell.Version))
            End If

            If aNewMethodDefinitionMethodCell.CellType = CellType.LinkedDoc Then
                Me.UpdateMethodCellDocuments(aNewMethodDefinitionMethodCell, aOldMethodDefinitionMethodCell)
            End If

        End Sub

        ''' <summary>
        ''' Compares the new DTO with the old one, or with a DTO mapped from the stored row when no
        ''' old DTO is given. Differences are written onto the entity only when the two differ. The
        ''' value list and equipment type updates at the end run in every case.
        ''' </summary>
        Private Sub UpdateMethodCell(ByVal aNewMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO, ByVal aOldMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO, ByVal aItemFromDb As RndvMtCell)
            Dim lObjectComparer As KellermanSoftware.CompareNetObjects.CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(MethodDefinitionMethodCellDTO))
            Dim lOldTp As New MethodDefinitionMethodCellDTO

            ' To save same query to Session.Context, we will pass MethodDefinitionMethodCellDTO in UpdateMethodCell method if we have already DTO loaded from DB (just mapping)
            If (aOldMethodDefinitionMethodCell IsNot Nothing) Then
                lOldTp = aOldMethodDefinitionMethodCell
            Else
                CustomMapper.Map(aItemFromDb, lOldTp)
            End If

            Dim lComparison = lObjectComparer.Compare(aNewMethodDefinitionMethodCell, lOldTp)
            If lComparison.Differences.Any Then


                ' Temp business object for comparison, because DIFFERENCE_ONLY
                ' should not be stored in DB (plus Text property is not mapped)

                ' Map difference to DB entity else discard it
                Dim lTemporaryMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO = New MethodDefinitionMethodCellDTO
                ' Because the temporary DTO starts from the stored values, fields the comparison
                ' did not flag keep their database values when mapped back.
                CustomMapper.Map(aItemFromDb, lTemporaryMethodDefinitionMethodCell)
                lComparison.SetObjectDifferenceOnly(lTemporaryMethodDefinitionMethodCell)

                CustomMapper.Map(lTemporaryMethodDefinitionMethodCell, aItemFromDb)

                ' LayoutId is written only for linked-document cells and only when given, so a
                ' null keeps the stored layout.
                If lTemporaryMethodDefinitionMethodCell.CellType = CellType.LinkedDoc Then
                    If aNewMethodDefinitionMethodCell.LayoutId IsNot Nothing Then
                        aItemFromDb.LY = aNewMethodDefinitionMethodCell.LayoutId
                    End If
                End If

                ' Yes sets CP to -1, as AddMethodCell does; any other value leaves CP as mapped.
                If aNewMethodDefinitionMethodCell.UseParentParameterAsComponent = ThreeState.Yes Then
                    aItemFromDb.CP = -1
                End If

                aItemFromDb.WHAT = What.MethodCellUpdated.ToString
                Me.Session.Context.Entry(aItemFromDb).CurrentValues.SetValues(aItemFromDb)
            End If

            ' lOldTp supplies the old value list, the old equipment types and the keys for the
            ' equipment update, whichever source it came from.
            Me.UpdateValueListEntries(aNewMethodDefinitionMethodCell, lOldTp)
            Me.MethodCellEquipmentTypes.Update(If(aNewMethodDefinitionMethodCell.EquipmentTypes IsNot Nothing, aNewMethodDefinitionMethodCell.EquipmentTypes, New List(Of EquipmentTypeLinkDTO)), If(lOldTp.EquipmentTypes IsNot Nothing, lOldTp.EquipmentTypes.ToList, New List(Of EquipmentTypeLinkDTO)), lOldTp.Method, lOldTp.Version, lOldTp.CellId)
        End Sub

        ''' <summary>
        ''' Creates a new cell entity from the DTO. Undefined hidden, protected and mandatory flags
        ''' become No, and a missing sequence becomes 0. It then adds the entity and creates its
        ''' value list and equipment types against empty old lists, so every entry counts as new.
        ''' </summary>
        Private Sub AddMethodCell(ByVal aNewMethodDefinitionMethodCell As MethodDefinitionMethodCellDTO)

            Dim lItemToAdd As New RndvMtCell()
            CustomMapper.Map(aNewMethodDefinitionMethodCell, lItemToAdd)
            lItemToAdd.HIDDEN = If(aNewMethodDefinitionMethodCell.IsHidden = ThreeState.Undefined, ThreeState.No, aNewMethodDefinitionMethodCell.IsHidden)
            lItemToAdd.IS_PROTECTED = If(aNewMethodDefinitionMethodCell.IsProtected = ThreeState.Undefined Or aNewMethodDefinitionMethodCell.IsProtected = ThreeState.Undefined, ThreeState.No, aNewMethodDefinitionMethodCell.IsProtected)
            lItemToAdd.MANDATORY = If(aNewMethodDefinitionMethodCell.IsMandatory = ThreeState.Undefined Or aNewMethodDefinitionMethodCell.IsMandatory = ThreeState.Undefined, ThreeState.No, aNewMethodDefinitionMethodCell.IsMandatory)

            If aNewMethodDefinitionMethodCell.UseParentParameterAsComponent = ThreeState.Yes Then
                lItemToAdd.CP = -1
            End If

            lItemToAdd.SEQ = If(aNewMethodDefinitionMethodCell.Sequence.HasValue, aNewMethodDefinitionMethodCell.Sequence.Value, 0)
            lItemToAdd.WHAT = What.MethodCelAdded.ToString

            ' For example, an EditMask cell is always stored with the
            ' NonLocalizableFixedLengthText description as its format, whatever Format the DTO
            ' had. UpdateValueListEntries later checks for this prefix.
            If lItemToAdd.CELL_TP = CellType.EditMask OrElse lItemToAdd.CELL_TP = CellType.ReadonlyFilteredTextBox Then
                lItemToAdd.FORMAT = Format.NonLocalizableFixedLengthText.GetDescription
            End If

            ' The entity is added before the value list and equipment types are written, and
            ' lItemToAdd is then passed on to the value-list update.
            Me.Session.Context.RndvMtCell.AddFast(Me.Session.Context, lItemToAdd)

            ' No old entries exist for a new cell, and trimming is always off here.
            Me.ValueList.Update(If(aNewMethodDefinitionMethodCell.ValueList IsNot Nothing, aNewMethodDefinitionMethodCell.ValueList, New List(Of ValueListBaseDTO)), New List(Of ValueListBaseDTO), aNewMethodDefinitionMethodCell.SqlValue, lItemToAdd, Me.ValueList.GetValueListType(aNewMethodDefinitionMethodCell.LookUpPtr), False)
            Me.MethodCellEquipmentTypes.Update(If(aNewMethodDefinitionMethodCell.EquipmentTypes IsNot Nothing, aNewMethodDefinitionMethodCell.EquipmentTypes, New List(Of EquipmentTypeLinkDTO)), New List(Of EquipmentTypeLinkDTO)(), aNewMethodDefinitionMethodCell.Method, aNewMethodDefinitionMethodCell.Version, aNewMethodDefinitionMethodCell.CellId)
        End Sub

        ''' <summary>
        ''' Reads the cell's RndvMtCellDc links and fetches each document version through Document,
        ''' skipping any that return Nothing. Each document is mapped to a header, and the headers
        ''' are sorted by Description. With no stored row or no links, DocumentHeaders becomes an
        ''' empty list rather than Nothing.
        ''' </summary>
        Private Sub AttachDocuments(ByRef aMethodCell As MethodDefinitionMethodCellDTO)
            ' Attach the assigned documents to DTO
            Dim lItemFromDatabase As RndvMtCell = Me.Session.Context.RndvMtCell.FindFast(Me.Session.Context, aMethodCell.Method, aMethodCell.Version, aMethodCell.CellId)
            Dim lAssignedDocumentHeaders As New List(Of DocumentHeaderDTO)
            If lItemFromDatabase IsNot Nothing AndAlso lItemFromDatabase.RndvMtCellDc IsNot Nothing Then
                For Each lAssignedDocument As RndvMtCellDc In lItemFromDatabase.RndvMtCellDc
                    Dim lAssignedDocumentDTO As DocumentDTO = Document.GetAssignedDocument(lAssignedDocument.DC, lAssignedDocument.DC_VERSION)
                    If lAssignedDocumentDTO IsNot Nothing Then
                        Dim lDocumentHeader As DocumentHeaderDTO = AutoMapper.Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(lAssignedDocumentDTO)
                        lAssignedDocumentHeaders.Add(lDocumentHeader)
                    End If
                Next
            End If
            aMethodCell.DocumentHeaders = lAssignedDocumentHeaders.OrderBy(Function(x) x.Description).ToList


        End Sub

#Region "Managers"

        ''' <summary>
        ''' Each manager property creates its manager on first access with this object's session and
        ''' caches it in the matching field. Later calls reuse that same instance.
        ''' </summary>
        Private ReadOnly Property ValueList As MethodCellValueList
            Get
                If mValueList Is Nothing Then
                    mValueList = New MethodCellValueList(Session)
                End If
                Return mValueList
            End Get
        End Property

        Private ReadOnly Property MethodCellEquipmentTypes As MethodCellEquipmentTypes
            Get
                If mMethodCellEquipmentTypes Is Nothing Then
                    mMethodCellEquipmentTypes = New MethodCellEquipmentTypes(Session)
                End If
                Return mMethodCellEquipmentTypes
            End Get
        End Property

        Private ReadOnly Property MethodCellSpreadSheet As BusinessLayer.EF.SpreadSheet.MethodCellSpreadSheet
            Get
                If mMethodCellSpreadSheet Is Nothing Then
                    mMethodCellSpreadSheet = New BusinessLayer.EF.SpreadSheet.MethodCellSpreadSheet(Session)
                End If
                Return mMethodCellSpreadSheet
            End Get
        End Property

        Private ReadOnly Property Document As Document
            Get
                If mDocument Is Nothing Then
                    mDocument = New Document(Session)
                End If

                Return mDocument
            End Get
        End Property

        Private ReadOnly Property AssignedDocument As AssignedDocument(Of RndvMtCellDc, RndvMtCell)
            Get
                If mAssignedDocument Is Nothing Then
                    mAssignedDocument = New AssignedDocument(Of RndvMtCellDc, RndvMtCell)(Session)
                End If
                Return mAssignedDocument
            End Get
        End Property
#End Region

    End Class
End Namespace
