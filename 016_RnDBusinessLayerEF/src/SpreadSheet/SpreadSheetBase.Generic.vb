' Converts spreadsheets between DTO trees and stored entities for an owner that links to one
' spreadsheet, and also removes a spreadsheet, merges one worksheet into another spreadsheet, and
' stages cell writes in a DTO. AddOrUpdateInternal looks up the stored spreadsheet by the DTO's ID
' and either adds the whole tree or updates it in place. The field mUpdateBasedOnChangeTracking is
' shared by UpdateWorkSheets, UpdateWorkSheetRow and UpdateWorkSheetCell, and it decides whether
' every sheet, row and cell is written or only those named in Custom.Changes. SetCellInternal and
' SetCellsInternal put cells into the DTO's first sheet and record their row and column IDs in
' that same Changes dictionary, keyed by the lowercased sheet name, which a later update reads.
' Derived classes adapt the behaviour by overriding GetCellName, GetCells, MapSheetCell,
' UpdateCustomContent, GetSpreadSheetDTO and GetSpreadSheetCellDTO.
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports KellermanSoftware.CompareNetObjects

Namespace SpreadSheet
    Partial Public MustInherit Class SpreadSheetBase(Of TParent As IHasSpreadSheet(Of TSpreadSheet, TSsLink), TSsLink As ISpreadSheetEntityLink(Of TSpreadSheet), TSpreadSheet As {ISpreadSheetEntity(Of TSsWs, TSpreadSheetName), New}, TSsWs As {ISpreadSheetWorkSheetEntity(Of TSpreadSheet, TWsCol, TWsRow), New}, TWsCol As {ISpreadSheetColumn(Of TSsWs), New}, TWsRow As {ISpreadSheetRow(Of TSsWs), New}, TWsCell As {ISpreadSheetCell(Of TWsRow), New}, TWsCellValidation As {ISpreadSheetCellValidation, New}, TSpreadSheetName As {ISpreadSheetName, New})
        Inherits SpreadSheetBase
        ''' <summary>
        ''' The session is handed to the base class, and Remove later reaches the Entity Framework
        ''' context through Session.Context.
        ''' </summary>
        Public Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "SpreadSheetUtilities"

        ''' <summary>
        ''' The instance is created on the first read of SpreadSheetUtilities and reused after that;
        ''' SetCellInternal and SetCellsInternal use it to check and parse cell names.
        ''' </summary>
        Private mSpreadSheetUtilities As ISpreadSheetUtilities = Nothing
        Public ReadOnly Property SpreadSheetUtilities As ISpreadSheetUtilities
            Get
                If mSpreadSheetUtilities Is Nothing Then
                    mSpreadSheetUtilities = New Common.SpreadSheetUtilities()
                End If
                Return mSpreadSheetUtilities
            End Get
        End Property

#End Region

#Region "GetCustom/GetCustomDTO"
        ''' <summary>
        ''' This is a hook that receives the mapped spreadsheet entity together with the DTO's
        ''' Custom part. The base version does nothing; AddSpreadSheet calls it only when Custom is
        ''' not Nothing.
        ''' </summary>
        Protected Overridable Sub UpdateCustomContent(aSs As TSpreadSheet, aCustom As SpreadSheetCustomDTO)
        End Sub

#End Region

#Region "Cells"
        ''' <summary>
        ''' The base version returns an empty string, so SetHistory replaces %CELL_NAME% with empty
        ''' text unless a derived class supplies the name.
        ''' </summary>
        Protected Overridable Function GetCellName(aCell As TWsCell) As String
            Return String.Empty
        End Function

        ''' <summary>
        ''' AddWorkSheetCellDto passes a fresh TWsCell and UpdateWorkSheetCell passes the stored
        ''' cell; the entity the mapper returns is the one used afterwards.
        ''' </summary>
        Protected Overridable Function MapSheetCell(aCell As SheetCellDTO, Optional aCellEntity As TWsCell = Nothing) As TWsCell
            Return SpreadSheetMapper.Map(aCell, aCellEntity)
        End Function

        ''' <summary>
        ''' The base version returns an empty list, so MergeWorkSheet copies and pairs no cells
        ''' unless this is overridden. aLocal chooses tracked or stored entities, in the same way as
        ''' the Local flags of MergeWorkSheet.
        ''' </summary>
        Protected Overridable Function GetCells(aId As Decimal, aLocal As Boolean) As List(Of TWsCell)
            Return New List(Of TWsCell)
        End Function

        Protected Sub AddOrUpdateInternal(aSpreadSheet As SpreadSheetDTO, aParentLink As TSsLink, Optional aWs As List(Of TSsWs) = Nothing)
            Dim vSsEntity As TSpreadSheet

            vSsEntity = GetSpreadSheetEntity(aSpreadSheet.ID)
            If vSsEntity Is Nothing Then
                AddSpreadSheet(aSpreadSheet, aParentLink)
            Else
                ' The tracking flag is set for this update only and put back afterwards, because
                ' the nested update methods read the field rather than a parameter. SkipChanges =
                ' True switches tracking off, so everything in the DTO is written; False limits
                ' writes to what Custom.Changes names.
                Dim vSaveMode As Boolean = mUpdateBasedOnChangeTracking
                mUpdateBasedOnChangeTracking = Not aSpreadSheet.Custom.SkipChanges
                UpdateSpreadSheet(aSpreadSheet, vSsEntity, aParentLink, aWs)
                mUpdateBasedOnChangeTracking = vSaveMode
            End If

        End Sub

        ''' <summary>
        ''' Removes a spreadsheet link together with the spreadsheet it points to: every worksheet
        ''' with its columns, rows, cells and validations, and the names. A link of Nothing does
        ''' nothing.
        ''' </summary>
        Friend Sub Remove(aParentLink As TSsLink)
            If aParentLink Is Nothing Then Return

            Dim vSsEntity As TSpreadSheet = aParentLink.RndvSpreadSheet
            ' AddSpreadSheet gives the link the spreadsheet's ID, so the link ID can find the
            ' spreadsheet when the navigation property is not loaded.
            If vSsEntity Is Nothing Then vSsEntity = GetSpreadSheetEntity(aParentLink.ID)
            ' ObjectContext.GetObjectType maps a possible Entity Framework proxy type back to the
            ' entity type, so Context.Set returns the set the link belongs to.
            Session.Context.Set(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aParentLink.GetType())).Remove(aParentLink)
            If vSsEntity Is Nothing Then Return

            ' Children are removed before the spreadsheet entity. For each row, the cells are
            ' removed first (with False, so that call does not also drop the row) and then the row
            ' itself. ToList copies each navigation collection so removals do not disturb the
            ' loop.
            For Each vWs As TSsWs In GetFullWorkSheets(vSsEntity.ID)
                For Each vRow As TWsRow In vWs.RndvSpreadSheetRow.ToList()
                    ' The pairs carry only the cell and its ID; their Validation part is left
                    ' Nothing here.
                    Dim vCells = GetSpreadSheetCells(vRow).Select(Function(c) New SheetCellValidationPair(Of TWsCell, TWsCellValidation) With {.Cell = c, .CellId = c.ID}).ToList()
                    RemoveWorkSheetRowOrCells(vRow, vCells, False)
                    RemoveWorkSheetRow(vRow)
                Next
                For Each vCol As TWsCol In vWs.RndvSpreadSheetCol.ToList()
                    RemoveWorkSheetColumn(vCol)
                Next
                RemoveWorkSheetEntity(vWs)
            Next
            For Each vName As TSpreadSheetName In vSsEntity.RndvSpreadSheetName.ToList()
                RemoveName(vName)
            Next
            Session.Context.Set(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(vSsEntity.GetType())).Remove(vSsEntity)
        End Sub

        Friend Function GetSpreadSheet(aParent As TParent) As SpreadSheetDTO
            ' SingleOrDefault returns Nothing when the owner has no link and throws when it has
            ' more than one.
            Dim vLink = aParent.SpreadSheet.SingleOrDefault
            If vLink Is Nothing Then
                Return Nothing
            Else
                Dim vResult As SpreadSheetDTO = Nothing
                Dim vHasDependentFormulas As Boolean = False
                ' The flag starts as False and is passed ByRef through the worksheet, row and cell
                ' readers; the first formula that matches GET_FORMULA_PATTERN sets it to True.
                vResult = GetSpreadSheetDTO(vLink.RndvSpreadSheet, vHasDependentFormulas)
                vResult.HasDependentFormulas = vHasDependentFormulas
                Return vResult
            End If
        End Function

        ''' <summary>
        ''' The DTO is built names first, then worksheets; each worksheet holds its columns and then
        ''' its rows, and each row holds its cells.
        ''' </summary>
        Protected Overridable Function GetSpreadSheetDTO(aSsEntity As TSpreadSheet, ByRef aHasDependentFormulas As Boolean) As SpreadSheetDTO
            Dim vSs = SpreadSheetMapper.Map(aSsEntity)

            For Each vsName As TSpreadSheetName In aSsEntity.RndvSpreadSheetName
                vSs.Names.Add(SpreadSheetMapper.Map(Of TSpreadSheetName)(vsName))
            Next

            For Each vSheet As TSsWs In aSsEntity.RndvSpreadSheetWs
                Dim vSheetDto = GetSpreadSheetWsDTO(vSheet, aHasDependentFormulas)
                vSs.Sheets.Add(vSheetDto)
            Next

            Return vSs
        End Function

        ''' <summary>
        ''' Columns are mapped directly, while rows go through GetSpreadSheetRowDTO so that their
        ''' cells and validations are included.
        ''' </summary>
        Protected Function GetSpreadSheetWsDTO(aSsWorkSpace As TSsWs, ByRef aHasDependentFormulas As Boolean) As WorkSheetDTO
            Dim vSheet = SpreadSheetMapper.Map(aSsWorkSpace)
            For Each vColumn As TWsCol In aSsWorkSpace.RndvSpreadSheetCol
                vSheet.Columns.Add(SpreadSheetMapper.Map(vColumn))
            Next

            For Each vRow As TWsRow In aSsWorkSpace.RndvSpreadSheetRow
                vSheet.Rows.Add(GetSpreadSheetRowDTO(vRow, aHasDependentFormulas))
            Next

            Return vSheet
        End Function

        Protected Function GetSpreadSheetRowDTO(aRow As TWsRow, ByRef aHasDependentFormulas As Boolean) As SheetRowDTO
            Dim vRow = SpreadSheetMapper.Map(aRow)
            ' The row's validations are read once and matched to its cells by ID.
            Dim vValidations = GetValidationEntities(aRow.SS_ID, aRow.WS_ID, aRow.ID)
            For Each vCell As TWsCell In GetSpreadSheetCells(aRow)
                vRow.Cells.Add(GetSpreadSheetCellDTO(vCell, vValidations, aHasDependentFormulas))
            Next
            Return vRow
        End Function

        ''' <summary>
        ''' Only MergeWorkSheet uses this, for a destination cell that already exists: the source's
        ''' properties are copied onto it and it is marked as updated for the history.
        ''' </summary>
        Private Function MapSheetCellProperties(aCell As TWsCell, aDestCell As TWsCell) As TWsCell
            aDestCell = SpreadSheetMapper.MapProperties(aCell, aDestCell)
            SetCellHistory(aDestCell)
            Return aDestCell
        End Function

        ''' <summary>
        ''' Marks a cell about to be added for the history as SpreadSheetCellAdded; the description
        ''' names the field or cell that holds the spreadsheet (GetCellName).
        ''' </summary>
        Protected Function AddHistory(aCell As TWsCell) As TWsCell
            SetHistory(aCell, Global.RnD.Common.Enums.What.SpreadSheetCellAdded)
            Return aCell
        End Function

        ''' <summary>
        ''' Marks a stored cell whose content was written for the history as SpreadSheetCellUpdated.
        ''' </summary>
        Private Sub SetCellHistory(aCell As TWsCell)
            SetHistory(aCell, Global.RnD.Common.Enums.What.SpreadSheetCellUpdated)
        End Sub

        Private Sub SetHistory(aCell As TWsCell, aWhat As Global.RnD.Common.Enums.What)
            ' WHAT stores the enum name, and the description is the resource string that has the
            ' same key. If no resource exists for a What value, GetString returns Nothing and the
            ' Replace call fails.
            aCell.WHAT = aWhat.ToString()
            aCell.WHAT_DESCRIPTION = My.Resources.HistoryStrings.ResourceManager.GetString(aWhat.ToString()).Replace("%CELL_NAME%", GetCellName(aCell))
        End Sub

        Protected Overridable Function GetSpreadSheetCellDTO(aSsCell As TWsCell, aValidations As IReadOnlyList(Of TWsCellValidation), ByRef aHasDependentFormulas As Boolean) As SheetCellDTO
            Dim vCell = SpreadSheetMapper.Map(aSsCell)
            ' A validation belongs to the cell whose ID it shares, because AddWorkSheetCellDto and
            ' UpdateWorkSheetCell set Validation.ID to the cell ID.
            Dim vValidation As TWsCellValidation = aValidations.FirstOrDefault(Function(x) x.ID = vCell.ID)
            If vValidation IsNot Nothing Then
                vCell.Validation = SpreadSheetMapper.Map(vValidation)
            End If
            ' Once one cell has set the flag to True, later cells skip the regex test. For
            ' example, if the second cell of a sheet matches, no further cell in the spreadsheet
            ' is checked.
            If Not String.IsNullOrEmpty(vCell.Formula) AndAlso aHasDependentFormulas = False Then
                aHasDependentFormulas = GET_FORMULA_PATTERN.IsMatch(vCell.Formula)
            End If
            Return vCell
        End Function

#Region "Private methods"

#Region "AddSpreadSheet"
        ''' <summary>
        ''' Stores a spreadsheet that is not stored yet, with its sheets and names, under the owner's
        ''' link. A spreadsheet without an ID takes the next value of its entity's sequence, and the
        ''' link, sheets, columns, rows, cells and names carry that ID.
        ''' </summary>
        Private Sub AddSpreadSheet(aSpreadSheet As SpreadSheetDTO, aParentLink As TSsLink)
            ' The ID is written back to the DTO, so the caller sees the ID that was assigned.
            If Not aSpreadSheet.ID.HasValue Then
                aSpreadSheet.ID = SequenceGenerator.GetSequence(Of TSpreadSheet)()
            End If
            ' The link and the spreadsheet share this ID; Remove relies on that to find the
            ' spreadsheet from the link.
            aParentLink.ID = aSpreadSheet.ID.Value

            Dim vSsEntity As TSpreadSheet = SpreadSheetMapper.Map(Of TSpreadSheet)(aSpreadSheet)
            If aSpreadSheet.Custom IsNot Nothing Then
                UpdateCustomContent(vSsEntity, aSpreadSheet.Custom)
            End If
            ' This call goes to the entity overload, which stores the mapped spreadsheet before
            ' its children are added.
            AddSpreadSheet(vSsEntity)
            ' The link goes in before the cells, so GetCellName finds it for their history.
            AddSpreadSheetLinkUnique(aParentLink)

            ' Sheets or Names set to Nothing are skipped, which leaves the new spreadsheet without
            ' them.
            If aSpreadSheet.Sheets IsNot Nothing Then
                For Each vWs As WorkSheetDTO In aSpreadSheet.Sheets
                    AddWorkSheetDto(vWs, aParentLink)
                Next
            End If
            If aSpreadSheet.Names IsNot Nothing Then
                AddSpreadSheetNames(aSpreadSheet.Names, aParentLink)
            End If
        End Sub

        Private Sub AddNameDto(aName As SpreadsheetNameDTO, aParentLink As TSsLink)
            ' The name takes the spreadsheet ID from the link, because the DTO may not carry one
            ' yet.
            aName.SpreadSheetID = aParentLink.ID
            AddName(SpreadSheetMapper.Map(Of TSpreadSheetName)(aName))
        End Sub

        ''' <summary>
        ''' A new worksheet of the spreadsheet of aParentLink; its columns and rows (with their cells)
        ''' are attached to it and stored with it.
        ''' </summary>
        Private Sub AddWorkSheetDto(aWs As WorkSheetDTO, aParentLink As TSsLink)
            ' The spreadsheet ID is set on the DTO before mapping, and AddWorkSheetColDto and
            ' AddWorkSheetRowDto copy it from there onto the columns and rows.
            aWs.SpreadSheetID = aParentLink.ID
            Dim vNewWs As TSsWs = SpreadSheetMapper.Map(Of TSsWs)(aWs)
            If aWs.Columns IsNot Nothing Then
                For Each vCol As SheetColumnDTO In aWs.Columns
                    AddWorkSheetColDto(vCol, aWs, vNewWs)
                Next
            End If
            If aWs.Rows IsNot Nothing Then
                For Each vRow As SheetRowDTO In aWs.Rows
                    AddWorkSheetRowDto(vRow, aWs, aParentLink, vNewWs)
                Next
            End If
            ' The worksheet is added after its children are attached to its navigation
            ' collections, so they are stored together with it.
            AddWorkSheet(vNewWs)
        End Sub

        Private Sub AddSpreadSheetNames(aNames As ICollection(Of SpreadsheetNameDTO), aParentLink As TSsLink)
            For Each n In aNames
                AddNameDto(n, aParentLink)
            Next

        End Sub

        ''' <summary>
        ''' When aSsWs is given (a new worksheet), the column is attached to its collection; when it
        ''' is Nothing (UpdateWorkSheetColumn on a stored worksheet), the column is added on its
        ''' own.
        ''' </summary>
        Private Sub AddWorkSheetColDto(aCol As SheetColumnDTO, aWs As WorkSheetDTO, Optional aSsWs As TSsWs = Nothing)
            aCol.SpreadSheetID = aWs.SpreadSheetID
            aCol.WorkSheetID = aWs.ID
            Dim vNewCol As TWsCol = SpreadSheetMapper.Map(Of TWsCol)(aCol)
            If aSsWs IsNot Nothing Then
                aSsWs.RndvSpreadSheetCol.Add(vNewCol)
            Else
                AddWorkSheetColumn(vNewCol)
            End If
        End Sub


        Private Sub AddWorkSheetRowDto(aRow As SheetRowDTO, aWs As WorkSheetDTO, aParentLink As TSsLink, Optional aSsWs As TSsWs = Nothing)
            aRow.SpreadSheetID = aWs.SpreadSheetID
            aRow.WorkSheetID = aWs.ID
            Dim vNewRow = SpreadSheetMapper.Map(Of TWsRow)(aRow)

            If aRow.Cells IsNot Nothing Then
                For Each vCell As SheetCellDTO In aRow.Cells
                    ' Empty cells are not stored at all, but the row itself is still added even
                    ' when none of its cells remain.
                    If Not IsEmpty(vCell) Then
                        AddWorkSheetCellDto(vCell, aRow, aParentLink, vNewRow)
                    End If
                Next
            End If
            ' This follows the same rule as columns: the row is attached to a new worksheet, or
            ' added directly when the worksheet is already stored.
            If aSsWs IsNot Nothing Then
                aSsWs.RndvSpreadSheetRow.Add(vNewRow)
            Else
                AddWorkSheetRow(vNewRow)
            End If
        End Sub

        Private Sub AddWorkSheetCellDto(aCell As SheetCellDTO, aRow As SheetRowDTO, aParentLink As TSsLink, Optional aWsRow As TWsRow = Nothing)
            ' The cell's keys come from the row DTO, which has already received the spreadsheet
            ' and worksheet IDs from its caller.
            aCell.SpreadSheetID = aRow.SpreadSheetID
            aCell.WorkSheetID = aRow.WorkSheetID
            aCell.SheetRowID = aRow.ID
            Dim vNewCell As TWsCell = MapSheetCell(aCell, New TWsCell())
            SetParentLinkKeys(vNewCell, aParentLink)
            If aCell.Validation IsNot Nothing Then
                aCell.Validation.SpreadSheetID = aRow.SpreadSheetID
                aCell.Validation.WorkSheetID = aRow.WorkSheetID
                aCell.Validation.SheetRowID = aRow.ID
                ' The validation is keyed by the same spreadsheet, worksheet, row and cell IDs as
                ' its cell, which is how GetSpreadSheetCellDTO and UpdateWorkSheetRow find it
                ' again.
                aCell.Validation.ID = aCell.ID
                Dim vCellValidation As TWsCellValidation = SpreadSheetMapper.Map(Of TWsCellValidation)(aCell.Validation)
                AddCellValidation(vCellValidation)
            End If
            ' aWsRow is Nothing when UpdateWorkSheetCell adds a cell to a row that is already
            ' stored.
            AddWorkSheetCell(vNewCell, aWsRow, True)
        End Sub

#End Region

#Region "UpdateSpreadSheet"

        ''' <summary>
        ''' Writes the DTO onto the stored spreadsheet: its own columns, names and worksheets
        ''' (aWs, or the stored ones when Nothing). Stored worksheets the DTO no longer holds are
        ''' removed.
        ''' </summary>
        Private Sub UpdateSpreadSheet(aSpreadSheet As SpreadSheetDTO, aSsEntity As TSpreadSheet, aParentLink As TSsLink, aWs As List(Of TSsWs))
            ' The DTO's fields are mapped onto the tracked entity instead of onto a new one.
            SpreadSheetMapper.Map(Of TSpreadSheet)(aSpreadSheet, aSsEntity)
            UpdateCustomContent(aSsEntity, aSpreadSheet.Custom)

            If aSpreadSheet.Names IsNot Nothing Then
                UpdateNames(aSpreadSheet.Names, aSsEntity, aParentLink)
            End If

            If aSpreadSheet.Sheets IsNot Nothing Then
                ' ToList makes a new list even when aWs is given, so taking out matched sheets
                ' does not change the caller's list.
                Dim vWorkSheets As List(Of TSsWs) = If(aWs, GetFullWorkSheets(aSsEntity.ID)).ToList()
                For Each vWs As WorkSheetDTO In aSpreadSheet.Sheets
                    ' Every DTO sheet takes the stored spreadsheet's ID before matching, so sheets
                    ' that are added later carry it.
                    vWs.SpreadSheetID = aSsEntity.ID
                Next
                ' Under tracking, a matched sheet that has no entry in Changes is left exactly as
                ' it is stored.
                UpdateWorkSheets(vWorkSheets, aSpreadSheet.Sheets, aSpreadSheet.Custom.Changes, aParentLink)
                ' What is left was matched by no DTO sheet.
                For Each vWs As TSsWs In vWorkSheets
                    RemoveWorkSheetEntity(vWs)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Names are matched by name: a matched one takes the DTO's value, a new one is added and a
        ''' stored one the DTO no longer holds is removed.
        ''' </summary>
        Private Sub UpdateNames(aNames As List(Of SpreadsheetNameDTO), aSsEntity As TSpreadSheet, aParentLink As TSsLink)
            ' The copy holds the names that have not been matched yet. Each match is taken out of
            ' it, so only the stale names remain for the loop below.
            Dim vNames As List(Of TSpreadSheetName) = aSsEntity.RndvSpreadSheetName.ToList()
            For Each vName As SpreadsheetNameDTO In aNames
                Dim vExisting As TSpreadSheetName = vNames.FirstOrDefault(Function(n) n.Name = vName.Name)
                If vExisting Is Nothing Then
                    AddNameDto(vName, aParentLink)
                Else
                    vNames.Remove(vExisting)
                    vExisting.Value = vName.Value
                End If
            Next
            For Each vName As TSpreadSheetName In vNames
                RemoveName(vName)
            Next
        End Sub

        ''' <summary>
        ''' Only the worksheet's own fields are mapped here; its columns and rows are handled by
        ''' UpdateWorkSheets.
        ''' </summary>
        Private Sub UpdateWorkSheetLayout(aWs As WorkSheetDTO, aSsWs As TSsWs)
            SpreadSheetMapper.Map(Of TSsWs)(aWs, aSsWs)
        End Sub

        ''' <summary>
        ''' A row is matched by index. A new row is added with its cells; a matched one is taken out of
        ''' aRows and, unless change tracking leaves it out, takes the DTO's height and cells. Stored
        ''' cells the DTO row no longer holds (or holds empty) are removed, and the row with them when
        ''' none is left.
        ''' </summary>
        Private Sub UpdateWorkSheetRow(aWs As WorkSheetDTO, aRow As SheetRowDTO, aRows As List(Of TWsRow), aChanges As SpreadSheetChangeTracker, aParentLink As TSsLink)
            ' The keys are set before the row is matched or added, so a row added from here
            ' carries the right spreadsheet and worksheet IDs.
            aRow.SpreadSheetID = aWs.SpreadSheetID
            aRow.WorkSheetID = aWs.ID
            ' Row IDs are row numbers, as AddCellsToRows assigns them; a duplicate ID in aRows
            ' makes SingleOrDefault throw.
            Dim vExistingRow As TWsRow = aRows.SingleOrDefault(Function(r) r.ID = aRow.ID)
            If vExistingRow Is Nothing Then
                AddWorkSheetRowDto(aRow, aWs, aParentLink)
                Return
            End If
            ' Taken out before the tracking check, so a row left out is not deleted as unmatched.
            aRows.Remove(vExistingRow)

            ' vChange holds the cell IDs (column numbers) that Changes.Rows lists for this row.
            Dim vChange As List(Of Decimal) = Nothing
            Dim vAlteredColumnStart As Decimal? = Nothing
            If aChanges IsNot Nothing Then
                vAlteredColumnStart = aChanges.AlteredColumnStart
                If aChanges.Rows IsNot Nothing Then aChanges.Rows.TryGetValue(aRow.ID, vChange)
            End If
            ' Under tracking, a row is written only when it is listed in the changes, at or past
            ' AlteredRowStart, or has cells at or past AlteredColumnStart.
            If mUpdateBasedOnChangeTracking AndAlso vChange Is Nothing AndAlso Not vAlteredColumnStart.HasValue AndAlso
                (aChanges Is Nothing OrElse Not aChanges.AlteredRowStart.HasValue OrElse aRow.ID < aChanges.AlteredRowStart.Value) Then
                ' Example: with tracking on, AlteredRowStart = 10 and no AlteredColumnStart, row 4
                ' is skipped when it is not listed in Rows, while row 12 continues and is written
                ' whole.
                Return
            End If
            ' A row past AlteredRowStart is written whole.
            If aChanges IsNot Nothing AndAlso aChanges.AlteredRowStart.HasValue AndAlso aRow.ID >= aChanges.AlteredRowStart.Value Then
                ' A start of zero makes every cell ID count as altered, so every cell of the row
                ' is written and every leftover stored cell can be removed.
                vAlteredColumnStart = Decimal.Zero
            End If

            SpreadSheetMapper.Map(Of TWsRow)(aRow, vExistingRow)

            Dim vValidations = GetValidationEntities(vExistingRow.SS_ID, vExistingRow.WS_ID, vExistingRow.ID)
            ' Each stored cell is paired with its validation once, so UpdateWorkSheetCell can
            ' update or remove the validation without reading it again.
            Dim vRowCells = GetSpreadSheetCells(vExistingRow).Select(Function(c) New SheetCellValidationPair(Of TWsCell, TWsCellValidation) With {
                                                                        .Cell = c,
                                                                        .CellId = c.ID,
                                                                        .Validation = vValidations.FirstOrDefault(Function(v) v.ID = c.ID)}).ToList()
            If aRow.Cells IsNot Nothing Then
                For Each vCell As SheetCellDTO In aRow.Cells
                    UpdateWorkSheetCell(aRow, vCell, vRowCells, vAlteredColumnStart, vChange, aParentLink)
                Next
            End If

            ' Under tracking only the cells the changes name are removed.
            If mUpdateBasedOnChangeTracking Then
                ' Example: with AlteredColumnStart = 3 and vChange = {1}, unmatched stored cells
                ' 1, 3 and 4 are removed, while cell 2 stays.
                vRowCells = vRowCells.Where(Function(p) (vAlteredColumnStart.HasValue AndAlso p.CellId >= vAlteredColumnStart.Value) OrElse
                                                        (vChange IsNot Nothing AndAlso vChange.Contains(p.CellId))).ToList()
            End If
            If vRowCells.Count > 0 Then
                ' When the DTO row has no non-empty cell, True is passed so the row can be removed
                ' together with the cells.
                Dim vRowEmpty As Boolean = aRow.Cells Is Nothing OrElse aRow.Cells.All(Function(c) IsEmpty(c))
                RemoveWorkSheetRowOrCells(vExistingRow, vRowCells, vRowEmpty)
            End If
        End Sub


        Private Sub UpdateWorkSheets(aSsWs As List(Of TSsWs), aSsWsDto As List(Of WorkSheetDTO), aChanges As Dictionary(Of String, SpreadSheetChangeTracker), aParentLink As TSsLink)
            For Each vDtoWs In aSsWsDto
                ' A sheet is matched by ID, and also by name when the DTO name has text; a blank
                ' or missing name matches on ID alone.
                Dim vExistingWs As TSsWs = aSsWs.SingleOrDefault(Function(ws) ws.ID = vDtoWs.ID AndAlso (String.IsNullOrEmpty(vDtoWs.Name?.Trim) OrElse vDtoWs.Name = ws.NAME))
                If vExistingWs Is Nothing Then
                    AddWorkSheetDto(vDtoWs, aParentLink)
                Else
                    ' A matched sheet is taken out here, so whatever is left at the end is removed
                    ' by UpdateSpreadSheet.
                    aSsWs.Remove(vExistingWs)
                    Dim vChanges As SpreadSheetChangeTracker = Nothing
                    ' AndAlso binds tighter than OrElse. Without tracking, the lookup is skipped
                    ' and vChanges stays Nothing, so UpdateWorkSheetRow writes every row. With
                    ' tracking, the sheet is written only when Changes has an entry under the
                    ' lowercased name, which is the key AddCellsToSheet uses.
                    If (Not mUpdateBasedOnChangeTracking) OrElse (aChanges IsNot Nothing) AndAlso (vDtoWs.Name IsNot Nothing) AndAlso (aChanges.TryGetValue(vDtoWs.Name.ToLower, vChanges)) Then

                        UpdateWorkSheetLayout(vDtoWs, vExistingWs)

                        Dim vColumns = vExistingWs.RndvSpreadSheetCol.ToList
                        For Each vCol As SheetColumnDTO In vDtoWs.Columns
                            UpdateWorkSheetColumn(vDtoWs, vCol, vColumns)
                        Next

                        Dim vRows = vExistingWs.RndvSpreadSheetRow.ToList
                        For Each vRow As SheetRowDTO In vDtoWs.Rows
                            UpdateWorkSheetRow(vDtoWs, vRow, vRows, vChanges, aParentLink)
                        Next

                        ' Remove any 
                        For Each vRow As TWsRow In vRows
                            ' Rows and columns still in these lists matched no DTO entry, so they
                            ' are removed.
                            RemoveWorkSheetRow(vRow)
                        Next
                        For Each vCol As TWsCol In vColumns
                            RemoveWorkSheetColumn(vCol)
                        Next
                    End If
                End If
            Next
        End Sub

        Private Sub UpdateWorkSheetColumn(aWs As WorkSheetDTO, aCol As SheetColumnDTO, aColumns As List(Of TWsCol))
            aCol.SpreadSheetID = aWs.SpreadSheetID
            aCol.WorkSheetID = aWs.ID
            ' Columns are matched by ID. A new column is added directly, because aSsWs is not
            ' passed.
            Dim vExistingCol = aColumns.SingleOrDefault(Function(c) c.ID = aCol.ID)
            If vExistingCol Is Nothing Then
                AddWorkSheetColDto(aCol, aWs)
            Else
                SpreadSheetMapper.Map(Of TWsCol)(aCol, vExistingCol)
                ' A matched column is taken out of aColumns, so UpdateWorkSheets removes only the
                ' columns that were not matched.
                aColumns.Remove(vExistingCol)
            End If
        End Sub

        Private Sub UpdateWorkSheetCell(aRow As SheetRowDTO, aCell As SheetCellDTO, aRowCells As List(Of SheetCellValidationPair(Of TWsCell, TWsCellValidation)), aAlteredColumnStart As Decimal?, aChange As IList(Of Decimal), aParentLink As TSsLink)
            aCell.SpreadSheetID = aRow.SpreadSheetID
            aCell.WorkSheetID = aRow.WorkSheetID
            aCell.SheetRowID = aRow.ID
            Dim vCellEmpty = IsEmpty(aCell)
            ' A non-empty cell with no stored pair is added. An empty cell does nothing here; its
            ' stored pair, if any, stays in aRowCells and can be removed by UpdateWorkSheetRow.
            Dim vCellPair = aRowCells.SingleOrDefault(Function(x) x.CellId = aCell.ID)
            If (vCellEmpty) OrElse ((Not vCellEmpty) AndAlso (vCellPair Is Nothing)) Then
                If (Not vCellEmpty) Then
                    AddWorkSheetCellDto(aCell, aRow, aParentLink)
                End If
            Else
                aRowCells.Remove(vCellPair)
                ' Example: with tracking on, no AlteredColumnStart and aChange = {2, 5}, cell 5 is
                ' written, while cell 3 is taken out of aRowCells but left unchanged and not
                ' removed.
                If mUpdateBasedOnChangeTracking AndAlso ((Not aAlteredColumnStart.HasValue) OrElse (aCell.ID < aAlteredColumnStart.Value)) AndAlso (aChange Is Nothing OrElse (aChange.IndexOf(aCell.ID).Equals(-1))) Then
                    Return
                End If

                Dim vValidation = vCellPair.Validation
                If aCell.Validation IsNot Nothing Then
                    aCell.Validation.SpreadSheetID = aRow.SpreadSheetID
                    aCell.Validation.WorkSheetID = aRow.WorkSheetID
                    aCell.Validation.SheetRowID = aRow.ID
                    aCell.Validation.ID = aCell.ID
                    ' The mapper writes onto the stored validation when there is one; otherwise it
                    ' makes a new entity, which is then added.
                    Dim vCellValidation As TWsCellValidation = SpreadSheetMapper.Map(Of TWsCellValidation)(aCell.Validation, vValidation)
                    If vValidation Is Nothing Then
                        AddCellValidation(vCellValidation)
                    End If
                Else
                    ' A DTO cell without a validation removes the stored one, so validations
                    ' follow the DTO.
                    If vValidation IsNot Nothing Then
                        RemoveCellValidation(vValidation)
                    End If
                End If

                ' The content is mapped onto the stored cell, and the returned entity is marked as
                ' updated for the history.
                SetCellHistory(MapSheetCell(aCell, vCellPair.Cell))

            End If
        End Sub
#End Region

#Region "MergeSpreadSheet"

        ''' <summary>
        ''' Copies one worksheet of a source spreadsheet into the spreadsheet of aDestination (its
        ''' worksheet of the same ID, aDestWs, or a new one when Nothing). Columns, rows, cells and
        ''' validations are paired by ID: a missing one is added, a paired one takes the source's
        ''' layout and content, and what only the destination holds stays. The Local flags choose
        ''' tracked entities instead of stored ones on each side.
        ''' </summary>
        Protected Sub MergeWorkSheet(aDestination As TSsLink, aSourceWs As TSsWs, aDestWs As TSsWs, aSourceLocal As Boolean, aDestLocal As Boolean)
            ' A new worksheet is made when aDestWs is Nothing; it takes the destination link's ID
            ' as its spreadsheet ID and is added before its children.
            Dim vNewWs As Boolean = aDestWs Is Nothing
            aDestWs = SpreadSheetMapper.Map(Of TSsWs)(aSourceWs, aDestWs)
            If vNewWs Then
                aDestWs.SS_ID = aDestination.ID
                AddWorkSheet(aDestWs)
            End If

            ' A new worksheet has nothing stored yet, so the destination lists start empty instead
            ' of being queried.
            Dim vDestColumns As List(Of TWsCol) = If(vNewWs, New List(Of TWsCol), GetColumns(aDestination.ID, aDestLocal).Where(Function(c) c.WS_ID = aDestWs.ID).ToList())
            ' Source columns are read from the source spreadsheet and filtered to the source
            ' worksheet's ID.
            For Each vCol As TWsCol In GetColumns(aSourceWs.SS_ID, aSourceLocal).Where(Function(c) c.WS_ID = aSourceWs.ID)
                Dim vDestCol As TWsCol = vDestColumns.FirstOrDefault(Function(c) c.ID = vCol.ID)
                If vDestCol Is Nothing Then
                    vDestCol = SpreadSheetMapper.Map(Of TWsCol)(vCol)
                    vDestCol.SS_ID = aDestination.ID
                    AddWorkSheetColumn(vDestCol)
                Else
                    SpreadSheetMapper.Map(Of TWsCol)(vCol, vDestCol)
                End If
            Next

            Dim vDestRows As List(Of TWsRow) = If(vNewWs, New List(Of TWsRow), GetRows(aDestination.ID, aDestLocal).Where(Function(r) r.WS_ID = aDestWs.ID).ToList())
            ' The cells of both worksheets are read once and then matched row by row below,
            ' instead of being queried for each row.
            Dim vSourceCells As List(Of TWsCell) = GetCells(aSourceWs.SS_ID, aSourceLocal).Where(Function(c) c.WS_ID = aSourceWs.ID).ToList()
            Dim vDestCells As List(Of TWsCell) = If(vNewWs, New List(Of TWsCell), GetCells(aDestination.ID, aDestLocal).Where(Function(c) c.WS_ID = aDestWs.ID).ToList())
            For Each vRow As TWsRow In GetRows(aSourceWs.SS_ID, aSourceLocal).Where(Function(r) r.WS_ID = aSourceWs.ID)
                Dim vDestRow As TWsRow = vDestRows.FirstOrDefault(Function(r) r.ID = vRow.ID)
                Dim vNewRow As Boolean = vDestRow Is Nothing
                If vNewRow Then
                    vDestRow = SpreadSheetMapper.Map(Of TWsRow)(vRow)
                    vDestRow.SS_ID = aDestination.ID
                    AddWorkSheetRow(vDestRow)
                Else
                    SpreadSheetMapper.Map(Of TWsRow)(vRow, vDestRow)
                End If

                For Each vCell As TWsCell In vSourceCells.Where(Function(c) c.ROW_ID = vRow.ID)
                    ' A destination cell pairs with a source cell only when both the row ID and
                    ' the cell ID match.
                    Dim vDestCell As TWsCell = vDestCells.FirstOrDefault(Function(c) c.ROW_ID = vRow.ID AndAlso c.ID = vCell.ID)
                    If vDestCell Is Nothing Then
                        ' The copy is a new entity with its keys set explicitly to the
                        ' destination, and it is stored under the destination row.
                        vDestCell = SpreadSheetMapper.MapProperties(Of TWsCell)(vCell)
                        vDestCell.SS_ID = aDestination.ID
                        vDestCell.WS_ID = aDestWs.ID
                        vDestCell.ROW_ID = vRow.ID
                        SetParentLinkKeys(vDestCell, aDestination)
                        AddWorkSheetCell(vDestCell, vDestRow, True)
                    Else
                        MapSheetCellProperties(vCell, vDestCell)
                    End If
                Next

                ' A new row has no stored validations, so the list starts empty.
                Dim vDestValidations As List(Of TWsCellValidation) = If(vNewRow, New List(Of TWsCellValidation), GetValidationEntities(aDestination.ID, aDestWs.ID, vRow.ID))
                For Each vValidation As TWsCellValidation In GetValidationEntities(aSourceWs.SS_ID, aSourceWs.ID, vRow.ID)
                    ' The validation goes through a DTO so that its SpreadSheetID can be switched
                    ' to the destination before it is mapped back.
                    Dim vValidationDto = SpreadSheetMapper.Map(vValidation)
                    vValidationDto.SpreadSheetID = aDestination.ID
                    Dim vDestValidation As TWsCellValidation = vDestValidations.FirstOrDefault(Function(v) v.ID = vValidation.ID)
                    If vDestValidation Is Nothing Then
                        AddCellValidation(SpreadSheetMapper.Map(Of TWsCellValidation)(vValidationDto))
                    Else
                        SpreadSheetMapper.Map(Of TWsCellValidation)(vValidationDto, vDestValidation)
                    End If
                Next
            Next
        End Sub

#End Region

#Region "SetSpreadSheetCells"

        Private Sub AddCellsToSheet(aSpreadSheet As SpreadSheetDTO, aSheet As WorkSheetDTO, aCells As List(Of List(Of SheetCellDTO)), aFromRow As Integer, aFromColumn As Integer, aToRow As Integer, aToColumn As Integer)
            ' Custom and Changes are created when missing, so the later update can read the
            ' tracker this sheet receives.
            If aSpreadSheet.Custom Is Nothing Then
                aSpreadSheet.Custom = New SpreadSheetCustomDTO With {.Changes = New Dictionary(Of String, SpreadSheetChangeTracker)}
            ElseIf aSpreadSheet.Custom.Changes Is Nothing Then
                aSpreadSheet.Custom.Changes = New Dictionary(Of String, SpreadSheetChangeTracker)
            End If
            Dim vChange As SpreadSheetChangeTracker
            ' There is one tracker per sheet, keyed by the lowercased name, which is the key
            ' UpdateWorkSheets looks up.
            If aSpreadSheet.Custom.Changes.ContainsKey(aSheet.Name.ToLower) Then
                vChange = aSpreadSheet.Custom.Changes(aSheet.Name.ToLower)
            Else
                vChange = New SpreadSheetChangeTracker()
                aSpreadSheet.Custom.Changes.Add(aSheet.Name.ToLower, vChange)
            End If

            If vChange.Rows Is Nothing Then
                vChange.Rows = New Dictionary(Of Decimal, List(Of Decimal))
            End If

            AddCellsToRows(aSheet, vChange, aCells, aFromRow, aFromColumn, aToRow, aToColumn)

        End Sub

        Private Sub AddCellsToRows(aSheet As WorkSheetDTO, aChanges As SpreadSheetChangeTracker, aCells As List(Of List(Of SheetCellDTO)), aFromRow As Integer, aFromColumn As Integer, aToRow As Integer, aToColumn As Integer)
            ' Example: columns 2 to 4 give the list [2, 3, 4], which is recorded as the changed
            ' cell IDs of each row in the range.
            Dim vColumns = Enumerable.Range(aFromColumn, aToColumn - aFromColumn + 1).Select(Function(i) New Decimal(i)).ToList
            Dim vCellCnt = 0
            ' aCells(i) goes to row aFromRow + i, and the loop stops early when there are fewer
            ' lists than rows.
            For vRowNum = aFromRow To aToRow
                If vCellCnt >= aCells.Count Then Exit For
                Dim vRowCells As List(Of SheetCellDTO) = aCells(vCellCnt)
                If aChanges.Rows.ContainsKey(New Decimal(vRowNum)) Then
                    ' The list for a row that is already tracked is merged as a set union; for
                    ' example, {1, 2} and {2, 3} become {1, 2, 3}.
                    Dim vChangeCells As New HashSet(Of Decimal)(aChanges.Rows(New Decimal(vRowNum)))
                    vChangeCells.UnionWith(vColumns)
                    aChanges.Rows(New Decimal(vRowNum)) = vChangeCells.ToList
                Else
                    aChanges.Rows.Add(New Decimal(vRowNum), vColumns)
                End If
                ' A row's cells take consecutive IDs from aFromColumn; for example, three cells
                ' starting at column 2 get IDs 2, 3 and 4.
                Dim vCellId As Decimal = vColumns.First
                For Each vCell In vRowCells
                    vCell.ID = vCellId
                    vCell.SpreadSheetID = aSheet.SpreadSheetID
                    vCell.WorkSheetID = aSheet.ID
                    vCell.SheetRowID = vRowNum
                    vCellId = vCellId + Decimal.One
                Next
                ' A DTO row is matched by its ID, which is the row number. A missing row is
                ' created with the new cells; a row that exists gets them merged.
                Dim vRow = aSheet.Rows.SingleOrDefault(Function(r) r.ID = New Decimal(vRowNum))
                If vRow Is Nothing Then
                    aSheet.Rows.Add(New SheetRowDTO() With {.ID = New Decimal(vRowNum), .SpreadSheetID = aSheet.SpreadSheetID, .WorkSheetID = aSheet.ID, .Cells = vRowCells})
                Else
                    vRow.ID = New Decimal(vRowNum)
                    vRow.SpreadSheetID = aSheet.SpreadSheetID
                    vRow.WorkSheetID = aSheet.ID
                    For Each vCell In vRowCells
                        Dim vExistingCell = vRow.Cells.SingleOrDefault(Function(c) c.ID = vCell.ID)
                        If vExistingCell Is Nothing Then
                            vRow.Cells.Add(vCell)
                        Else
                            ' For a cell ID that already exists in the DTO row, the comparison
                            ' result between the new and the existing cell is applied to
                            ' vExistingCell through SetObjectDifferenceOnly.
                            CompareObjectsUtils.GetObjectComparer(GetType(SheetCellDTO)).Compare(vCell, vExistingCell).SetObjectDifferenceOnly(vExistingCell)
                        End If
                    Next
                End If
                vCellCnt = vCellCnt + 1
            Next
        End Sub

        Protected Sub SetCellInternal(aSpreadSheet As SpreadSheetDTO, aCellName As String, aCell As SheetCellDTO)
            Dim vSheet = aSpreadSheet.Sheets.FirstOrDefault
            ' An invalid cell name, or a DTO without a sheet, leaves everything unchanged. The
            ' cell is written as a range of one cell on the first sheet only.
            If SpreadSheetUtilities.IsValidCell(aCellName) Then
                Dim vMatch = CELL_ID_PATTERN.Match(aCellName)
                Dim vRowNum = SpreadSheetUtilities.GetRowNumber(vMatch)
                Dim vColNum = SpreadSheetUtilities.GetColumnNumber(vMatch)
                If vSheet IsNot Nothing Then
                    Dim vCells As New List(Of List(Of SheetCellDTO)) From {New List(Of SheetCellDTO) From {aCell}}
                    AddCellsToSheet(aSpreadSheet, vSheet, vCells, vRowNum, vColNum, vRowNum, vColNum)
                End If
            End If
        End Sub

        Protected Sub SetCellsInternal(aSpreadSheet As SpreadSheetDTO, aCellRangeName As String, aCells As List(Of List(Of SheetCellDTO)))
            Dim vSheet = aSpreadSheet.Sheets.FirstOrDefault
            ' The range must be exactly two valid cell names separated by ':'. Min and Max order
            ' the corners, so "C3:A1" is handled the same as "A1:C3".
            Dim vCellRange = aCellRangeName.Split(CChar(":"))
            If vCellRange.Length = 2 AndAlso SpreadSheetUtilities.IsValidCell(vCellRange.First) AndAlso SpreadSheetUtilities.IsValidCell(vCellRange.Last) Then
                Dim vMatch = CELL_ID_PATTERN.Match(vCellRange.First)
                Dim vRowNumStart = SpreadSheetUtilities.GetRowNumber(vMatch)
                Dim vColNumStart = SpreadSheetUtilities.GetColumnNumber(vMatch)
                vMatch = CELL_ID_PATTERN.Match(vCellRange.Last)
                Dim vRowNumEnd = SpreadSheetUtilities.GetRowNumber(vMatch)
                Dim vColNumEnd = SpreadSheetUtilities.GetColumnNumber(vMatch)
                If vSheet IsNot Nothing Then
                    AddCellsToSheet(aSpreadSheet, vSheet, aCells, Math.Min(vRowNumStart, vRowNumEnd), Math.Min(vColNumStart, vColNumEnd), Math.Max(vRowNumStart, vRowNumEnd), Math.Max(vColNumStart, vColNumEnd))
                End If
            End If
        End Sub

#End Region

#End Region

#End Region


    End Class


End Namespace
