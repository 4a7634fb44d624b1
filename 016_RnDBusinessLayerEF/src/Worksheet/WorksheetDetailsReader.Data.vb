' Builds one page of a worksheet's detail grid. The page holds the worksheet rows in the requested
' row-number window. Each row is filled with its sample's properties, attributes and info fields,
' and rows that carry a method also get that method's properties, attributes and selected cells.
' GetWorksheetDetailsData reads the page's sample and method assignments once, derives the key
' lists from them, and hands the same rows list to each Fill step. FillMethodCellValues splits the
' page's methods into those whose row points at a stored re-analysis and the rest, reads cells for
' each group through a separate reader, and adds the merged cells to the rows assigned that
' method. IsSameMethod is the method key comparison that step relies on.
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Linq.Expressions
Imports RnD.Common.Extensions
Imports RnD.BusinessLayer.EF.DataReader.Data

Namespace Worksheet
    Partial Friend Class WorksheetDetailsReader
        Inherits SessionObject

        ''' <summary>
        ''' Returns the rows whose ROWNR is above aSkip and at most aSkip + aTake, so with aSkip 0
        ''' the first page starts at row number 1. TotalRows comes from the worksheet's MAX_ROWS,
        ''' not from the rows found, so a caller can page through the whole worksheet. The column
        ''' definitions are split by ObjectType, and each group goes to its own Fill step; a type
        ''' with no columns still gets its step called with an empty list.
        ''' </summary>
        Friend Function GetWorksheetDetailsData(ByVal aWorksheetId As Decimal, ByVal aSkip As Integer, ByVal aTake As Integer, ByVal aColumnDefinitions As List(Of WorksheetDetailsColumnDefinition)) As WorksheetDetailsData
            ' The reloaded worksheet is used only for its MAX_ROWS; Convert.ToInt32 below fails if
            ' that count exceeds the Integer range.
            Dim reloadedWorksheet = Session.Context.RndvWs.FindFast(Session.Context, aWorksheetId)
            Dim worksheetDetailsData As New WorksheetDetailsData() With {
                .Rows = New List(Of WorksheetDetailsData.WorksheetDetailsRow),
                .TotalRows = Convert.ToInt32(reloadedWorksheet.MAX_ROWS),
                .HasCalculatedMethodCells = False}

            ' Inclusive upper bound of the page window: aSkip 20 and aTake 10 give 30, so rows 21
            ' to 30 are read.
            Dim wsScRowNumberLimit As Integer = aSkip + aTake
            Dim rtrndvWsScs As List(Of RnD.Model.EF.RndvWsSc)
            ' Sample assignments of the page; when there are none, the empty row list is returned
            ' with TotalRows still set.
            rtrndvWsScs = (From x In Session.Context.RndvWsSc
                        Where x.WS = aWorksheetId AndAlso
                            x.ROWNR > aSkip AndAlso
                            x.ROWNR <= wsScRowNumberLimit
                        Select x).ToList
            If rtrndvWsScs.Any Then
                Dim rtrndvWsScMes As List(Of RnD.Model.EF.RndvWsScMe)
                ' Method assignments in the same row window; these decide which rows get a
                ' ParameterId and MethodId, and later their method properties, attributes and
                ' cells.
                rtrndvWsScMes = (From x In Session.Context.RndvWsScMe
                            Where x.WS = aWorksheetId AndAlso
                                x.ROWNR > aSkip AndAlso
                                x.ROWNR <= wsScRowNumberLimit
                            Select x).ToList

                ' Each row carries the keys of its sample and of its method.
                For Each lWsSc In rtrndvWsScs
                    ' Each row is reached by its ROWNR through GetRow on the shared list, the same
                    ' lookup the method cell step uses when it adds cells.
                    GetRow(lWsSc.ROWNR, worksheetDetailsData.Rows).SampleId = lWsSc.SC
                Next
                ' Method rows are applied after the sample rows, so on a row present in both, the
                ' method's SC replaces the sample set just above.
                For Each lWsScMe In rtrndvWsScMes
                    Dim lRow = GetRow(lWsScMe.ROWNR, worksheetDetailsData.Rows)
                    lRow.SampleId = lWsScMe.SC
                    lRow.ParameterId = lWsScMe.PA
                    lRow.MethodId = lWsScMe.ME
                Next

                ' Distinct sample ids of the page, so a sample placed on several rows is read
                ' once; Value is taken below, so each SC here is expected to have a value.
                Dim sampleIds As IEnumerable(Of Decimal?) = (From x In rtrndvWsScs
                                                            Select x.SC).Distinct
                Dim rtrndvScKeys As List(Of SampleKeys) = sampleIds.Select(Function(x) New SampleKeys With
                                                                                         {
                                                                                            .SampleId = x.Value}).ToList
                ' Kept as a query rather than a list: it runs when the info field keys are built
                ' below, with the sample ids passed into the database filter.
                Dim rtrndvScIis = From x In Session.Context.RndvScIi
                                Where sampleIds.Contains(x.SC)

                Dim rtrndvScIiKeys As List(Of SampleInfoFieldKeys) = (From x In rtrndvScIis
                                                                    Select (New SampleInfoFieldKeys With
                                                                                {.SampleId = x.SC,
                                                                                 .InfoCardId = x.IC,
                                                                                 .InfoCardNode = x.ICNODE,
                                                                                 .InfoFieldId = x.II})).ToList
                ' Holds one key per method row of the page, carrying its REANALYSIS number; an
                ' empty list skips both method steps below.
                Dim reanalyzedMethods As List(Of ReanalyzedMethodKeys) = (From x In rtrndvWsScMes
                                                            Select (New ReanalyzedMethodKeys With
                                                                                {.SampleId = x.SC,
                                                                                .ParameterGroupId = x.PG,
                                                                                .ParameterGroupNode = x.PGNODE,
                                                                                .ParameterId = x.PA,
                                                                                .ParameterNode = x.PANODE,
                                                                                .MethodId = x.ME,
                                                                                .MethodNode = x.MENODE,
                                                                                .Reanalysis = x.REANALYSIS})).ToList

                ' Method cells are ensured only when some column asks for a worksheet cell, and
                ' this happens before the cell values are read at the end.
                If aColumnDefinitions.Any(Function(x) x.ObjectType = ObjectType.WorksheetCell) Then
                    EnsureMethodCellsOfMethods(reanalyzedMethods)
                End If

                ' Each Fill step gets only the columns of its own ObjectType, so a new column type
                ' needs a matching filter here.
                FillSampleProperties(aWorksheetId, worksheetDetailsData.Rows, rtrndvWsScs, rtrndvScKeys, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.Sample).ToList)
                FillSampleAttributes(worksheetDetailsData.Rows, rtrndvWsScs, rtrndvScKeys, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.AttributeDefinition).ToList)

                FillSampleInfoFields(worksheetDetailsData.Rows, rtrndvWsScs, rtrndvScIiKeys, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.InfoField).ToList)

                If (reanalyzedMethods.Any) Then
                    FillSampleMethodProperties(worksheetDetailsData.Rows, rtrndvWsScs, rtrndvWsScMes, aWorksheetId, aSkip, wsScRowNumberLimit, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.MethodProperty).ToList)
                    FillSampleMethodAttributes(worksheetDetailsData.Rows, rtrndvWsScMes, reanalyzedMethods, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.AttributeDefinitionMethod).ToList)
                End If

                Dim hasCalculatedMethodCells As Boolean = False
                ' Runs even when the page has no method rows; it returns at once when there are no
                ' methods or no cell columns, leaving the flag False.
                FillMethodCellValues(worksheetDetailsData.Rows, rtrndvWsScMes, aWorksheetId, aSkip, wsScRowNumberLimit, (From x In aColumnDefinitions
                                    Where x.ObjectType = ObjectType.WorksheetCell).ToList, hasCalculatedMethodCells)

                ' The flag is only raised here and never cleared, so the default False stands when
                ' no calculated cell is found.
                If (hasCalculatedMethodCells) Then worksheetDetailsData.HasCalculatedMethodCells = True

            End If

            Return worksheetDetailsData
        End Function

        ''' <summary>
        ''' Fills the method cells that the worksheet-cell columns name (by cell short description)
        ''' into the rows of the page's methods: each cell's own properties, its method's automatic
        ''' recalculation flag and definition version, its input, and the value list of its
        ''' configuration. A re-analysed method shows the values of its re-analysis. The output flag
        ''' is raised when one of the cells is a calculated field.
        ''' </summary>
        Private Sub FillMethodCellValues(ByVal aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow),
                                         ByVal aAssignedMethods As List(Of RndvWsScMe),
                                         ByVal aWorksheetId As Decimal,
                                         ByVal aSkipRows As Integer,
                                         ByVal aLastRow As Integer,
                                         ByVal aMethodCellColumns As List(Of WorksheetDetailsColumnDefinition),
                                         ByRef aHasCalculatedMethodCells As Boolean)
            ' There is nothing to show without cell columns or without methods on the page, so the
            ' caller's flag is left as it was.
            If Not aMethodCellColumns.Any() OrElse Not aAssignedMethods.Any() Then
                Return
            End If

            ' Cells are selected by short description: each column's ObjectDefinitionTextId names
            ' one, and Distinct collapses duplicates, so a cell shown in several columns is
            ' matched once.
            Dim lCellDescriptions As List(Of String) = aMethodCellColumns.Select(Function(x) x.ObjectDefinitionTextId).Distinct().ToList()
            ' The three value forms are kept apart because a re-analysis supplies them itself,
            ' while the other cell properties come from the method's cell.
            Dim lValueProperties As New List(Of String) From {mCellValueStringProperty, mCellValueDoubleProperty, mCellValueRawProperty}
            ' Combines every property a column asks for with those always needed: the short
            ' description used for matching re-analysed cells, the cell type checked for
            ' calculated fields, and the display and equipment data. Distinct keeps a property
            ' that a column also names from being read twice.
            Dim lCellProperties As List(Of String) = aMethodCellColumns.Select(Function(x) x.PropertyName).
                Concat({mCellShortDescriptionProperty, mCellTypeProperty, mCellIsProtectedProperty, mCellHiddenProperty, mCellFormatProperty,
                        mCellCommentRequired, mCellRadioButtonGroupName, mMethodCellUsedEquipmentId, mMethodCellUsedEquipmentVersion}).
                Concat(lValueProperties).Distinct().ToList()
            Dim lMethodProperties As New List(Of String) From {mMethodAutoRecalcProperty, mMethodDefinitionVersionProperty}

            ' The methods of the page whose row shows a re-analysis.
            Dim lReanalyzedMethods As List(Of RndvWsScMe) = (From wsscme In Session.Context.RndvWsScMe
                                                              Join rscme In Session.Context.RndvRScMe
                                                              On New With {wsscme.SC, wsscme.PG, wsscme.PGNODE, wsscme.PA, wsscme.PANODE, wsscme.ME, wsscme.MENODE, wsscme.REANALYSIS} Equals New With {rscme.SC, rscme.PG, rscme.PGNODE, rscme.PA, rscme.PANODE, rscme.ME, rscme.MENODE, rscme.REANALYSIS}
                                                              Where wsscme.WS = aWorksheetId AndAlso wsscme.ROWNR > aSkipRows AndAlso wsscme.ROWNR <= aLastRow
                                                              Select wsscme).ToList()
            ' A method row counts as current unless a stored re-analysis matches it on row number,
            ' full method key and REANALYSIS. Example: rows 21 and 22 hold one method with
            ' REANALYSIS 0 and 1; if only a record for re-analysis 1 exists, row 21 stays current
            ' and row 22 is read from the re-analysis.
            Dim lCurrentMethods As List(Of RndvWsScMe) = aAssignedMethods.Where(Function(x) Not lReanalyzedMethods.Any(Function(y) y.ROWNR = x.ROWNR AndAlso IsSameMethod(y, x.SC, x.PG, x.PGNODE, x.PA, x.PANODE, x.ME, x.MENODE) AndAlso y.REANALYSIS = x.REANALYSIS)).ToList()

            Dim lCells As New List(Of MethodCellProperties)
            If lCurrentMethods.Any() Then
                ' The reader leaves the cell out of the key filter, so each method's key reads all
                ' its cells; those the columns name are kept.
                Dim lMethodKeys = lCurrentMethods.Select(Function(x) New MethodCellKeys With {.SampleId = x.SC, .ParameterGroupId = x.PG, .ParameterGroupNode = x.PGNODE, .ParameterId = x.PA, .ParameterNode = x.PANODE, .MethodId = x.ME, .MethodNode = x.MENODE}).ToList()
                ' The first dictionary entry lists the cell's own properties plus the re-analysis
                ' property. The other entries, keyed by entity set name, add the method's flags
                ' and the cell input.
                lCells.AddRange(MethodCellPropertyReader.ReadProperties(lCellDescriptions, lMethodKeys,
                                                                        New Dictionary(Of String, List(Of String)) From {
                                                                            {"", lCellProperties.Concat({mCellReanalysisProperty}).ToList()},
                                                                            {mMethodEntitySetName, lMethodProperties},
                                                                            {mMethodCellInputEntitySetName, mMethodCellInputProperties}}))
            End If

            If lReanalyzedMethods.Any() Then
                ' A re-analysis holds the cell values; the rest comes from the method's cells.
                Dim lReanalyzedCellKeys As New List(Of ReanalyzedMethodCellKeys)
                ' Runs one database query per re-analysed method, reading the keys of all its
                ' re-analysis cells, cell id included.
                For Each lMethod In lReanalyzedMethods
                    lReanalyzedCellKeys.AddRange(Session.Context.RndvRScMeCell.Where(Function(x) x.SC = lMethod.SC AndAlso x.PG = lMethod.PG AndAlso x.PGNODE = lMethod.PGNODE AndAlso x.PA = lMethod.PA AndAlso x.PANODE = lMethod.PANODE AndAlso x.ME = lMethod.ME AndAlso x.MENODE = lMethod.MENODE AndAlso x.REANALYSIS = lMethod.REANALYSIS).
                                                 Select(Function(x) New ReanalyzedMethodCellKeys With {.SampleId = x.SC, .ParameterGroupId = x.PG, .ParameterGroupNode = x.PGNODE, .ParameterId = x.PA, .ParameterNode = x.PANODE, .MethodId = x.ME, .MethodNode = x.MENODE, .CellId = x.CELL, .Reanalysis = x.REANALYSIS}).ToList())
                Next
                If lReanalyzedCellKeys.Any() Then
                    ' Here the first entry reads only the value properties, from the re-analysis
                    ' cell. The remaining cell properties come from the cell entity set, and the
                    ' method properties are read as before. Except keeps the values from being
                    ' taken from the method's cell.
                    Dim lReanalyzedCells = ReanalyzedMethodCellPropertyReader.ReadProperties(lReanalyzedCellKeys,
                                                                                             New Dictionary(Of String, List(Of String)) From {
                                                                                                 {"", lValueProperties},
                                                                                                 {mCellEntitySetName, lCellProperties.Except(lValueProperties).ToList()},
                                                                                                 {mMethodEntitySetName, lMethodProperties}})
                    ' Re-analysis cells are read for every cell of the method, so only those whose
                    ' short description a column names are kept.
                    For Each lReanalyzedCell In lReanalyzedCells.Where(Function(x) lCellDescriptions.Contains(Convert.ToString(x.Items(mCellShortDescriptionProperty))))
                        ' This reader is not asked for the re-analysis property, so it is set from
                        ' the key here; both groups of cells then carry it under the same name.
                        lReanalyzedCell.Items(mCellReanalysisProperty) = lReanalyzedCell.Keys.Reanalysis
                        lCells.Add(New MethodCellProperties With {.Items = lReanalyzedCell.Items, .Keys = lReanalyzedCell.Keys})
                    Next
                End If
            End If

            ' Runs once on the merged list, after both groups are read and before the cells are
            ' added to rows.
            FillInValuesFromConfigurational(lCells)

            For Each lCell In lCells
                ' The cell type is read as a string and converted before the comparison; a single
                ' calculated cell anywhere on the page raises the flag.
                If Global.RnD.Model.EF.Enums.EdmFunctions.ConvertCellType(Convert.ToString(lCell.Items(mCellTypeProperty))) = CellType.CalculatedField Then
                    aHasCalculatedMethodCells = True
                End If
                Dim lKeys = lCell.Keys
                ' A method assigned to several rows shows its cells on each of them.
                For Each lAssignedMethod In aAssignedMethods.Where(Function(x) IsSameMethod(x, lKeys.SampleId, lKeys.ParameterGroupId, lKeys.ParameterGroupNode, lKeys.ParameterId, lKeys.ParameterNode, lKeys.MethodId, lKeys.MethodNode))
                    ' Matching uses only the seven method keys, not the row number or REANALYSIS,
                    ' so each cell is added to every page row assigned that method.
                    GetRow(lAssignedMethod.ROWNR, aWorksheetDetailsRows).MethodCellProperties.Add(lCell)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Compares a method assignment with a method by sample, parameter group, parameter and
        ''' method ids and their node numbers; the row number and re-analysis number are not
        ''' compared.
        ''' </summary>
        Private Shared Function IsSameMethod(aMethod As RndvWsScMe, aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal,
                                             aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal) As Boolean
            Return aMethod.SC = aSampleId AndAlso aMethod.PG = aParameterGroupId AndAlso aMethod.PGNODE = aParameterGroupNode AndAlso
                   aMethod.PA = aParameterId AndAlso aMethod.PANODE = aParameterNode AndAlso aMethod.ME = aMethodId AndAlso aMethod.MENODE = aMethodNode
        End Function

    End Class
End Namespace
