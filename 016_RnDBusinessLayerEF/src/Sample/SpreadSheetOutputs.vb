Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.Enums

Namespace Sample
    ''' <summary>
    ''' Builds one output stub per filled worksheet row when the object is constructed, and then
    ''' only hands them out through enumeration. Derived classes decide which column holds the
    ''' identifier and whether it names a parameter or a method.
    ''' </summary>
    Friend MustInherit Class SpreadSheetOutputs
        Implements IEnumerable(Of MethodCellOutputStub)

        Protected MethodCell As MethodCellStub
        Protected MethodCellDefinition As RndvMtCell
        Protected Session As ISession(Of RnDConnection)
        Protected HasMoreRows As Boolean
        Protected MethodCellOutputs As New List(Of MethodCellOutputStub)

        ''' <summary>
        ''' Gets the referenced object ID.
        ''' </summary>
        ''' <param name="aShortDescription">Cell value.</param>
        ''' <returns>PP or MT.</returns>
        Protected MustOverride Function GetReferencedObjectID(ByVal aShortDescription As String) As Decimal?

        ''' <summary>
        ''' Gets the identifier column.
        ''' </summary>
        ''' <returns>Column.</returns>
        Protected MustOverride Function GetIdentifierColumn() As Decimal?

        ''' <summary>
        ''' Sets the save target.
        ''' </summary>
        ''' <param name="aValue">Value.</param>
        ''' <param name="aMethodCellOutputStub">Method cell output stub.</param>
        Protected MustOverride Sub SetSaveTarget(ByVal aValue As Decimal, ByVal aMethodCellOutputStub As MethodCellOutputStub)

        ''' <summary>
        ''' Creates the outputs.
        ''' </summary>
        ''' <param name="aSession">Session.</param>
        Sub New(ByVal aMethodCell As MethodCellStub, ByVal lMethodCellDefinition As RndvMtCell, ByVal aSession As ISession(Of RnDConnection))
            MethodCell = aMethodCell
            MethodCellDefinition = lMethodCellDefinition
            Session = aSession
            ' CreateOutputStubs runs inside the base constructor and calls the overrides before
            ' any derived constructor body runs, so the overrides may rely only on the fields
            ' assigned just above. Keep those assignments first.
            CreateOutputStubs()
        End Sub

        ''' <summary>
        ''' Creates the stubs for all rows in the worksheet.
        ''' </summary>
        Private Sub CreateOutputStubs()
            Dim spreadSheet As SpreadSheetDTO = MethodCell.SpreadSheet
            ' Only the first worksheet is read, and First throws if the spreadsheet has no sheets.
            Dim sheet As WorkSheetDTO = spreadSheet.Sheets.First
            Dim i As Integer

            ' A header row occupies ID 0, so reading starts at ID 1. Any setting other than "1"
            ' starts at ID 0.
            If MethodCellDefinition.SAVE_COLUMN_HASHEADER = "1" Then
                i = 1
            Else
                i = 0
            End If

            HasMoreRows = True

            Do
                ' Rows are found by ID, not by position, so row IDs must run without gaps. The
                ' first missing ID ends the scan, and any rows after it are ignored.
                Dim row As SheetRowDTO = sheet.Rows.FirstOrDefault(Function(x) x.ID = i)

                If Not row Is Nothing Then
                    AddStubForRow(row)
                Else
                    HasMoreRows = False  'oops, no more rows
                End If

                i = i + 1
            Loop Until Not HasMoreRows

            ' These IDs are copied after the scan for every output. spreadSheet.ID must have a
            ' value whenever at least one output exists.
            For Each item In MethodCellOutputs
                item.SpreadSheetId = spreadSheet.ID.Value
                item.SpreadsheetWorksheetId = sheet.ID
                item.Reanalysis = MethodCell.Reanalysis
            Next
        End Sub

        ''' <summary>
        ''' Adds the stubs for a given row.
        ''' </summary>
        ''' <param name="lRow">Row.</param>
        Private Sub AddStubForRow(ByVal lRow As SheetRowDTO)
            Dim lIdentifierCell As SheetCellDTO = GetCellFromRow(lRow, GetIdentifierColumn) 'the column where umbrella puts the number or the object type
            Dim lUnit As SheetCellDTO
            Dim lValue As SheetCellDTO

            If CellHasValue(lIdentifierCell) Then
                lUnit = GetCellFromRow(lRow, MethodCellDefinition.SAVE_UNIT_COLUMN)
                lValue = GetCellFromRow(lRow, MethodCellDefinition.SAVE_RESULT_COLUMN)

                ' When no object matches the short description, the stub is still added, only
                ' without a save target.
                Dim lObjectID As Decimal? = GetReferencedObjectID(GetTrimmedValue(lIdentifierCell))
                Dim lMethodCellOutputStub As New MethodCellOutputStub(MethodCell)

                If lObjectID.HasValue Then
                    SetSaveTarget(lObjectID.Value, lMethodCellOutputStub)
                End If

                With lMethodCellOutputStub
                    .SpreadSheetOutputRow = lRow.ID
                    ' SAVE_RESULT_COLUMN must have a value once any row has an identifier, or
                    ' .Value throws here.
                    .SpreadSheetOutputColumn = MethodCellDefinition.SAVE_RESULT_COLUMN.Value

                    ' The value is kept untrimmed. A blank or whitespace-only cell leaves
                    ' SpreasheetCellValue at its default.
                    If CellHasValue(lValue) Then
                        .SpreasheetCellValue = lValue.Value
                    End If

                    If CellHasValue(lUnit) Then
                        .Unit = GetTrimmedValue(lUnit)
                    Else
                        ' With no unit in the row, the method cell's own unit is used.
                        .Unit = MethodCell.Unit
                    End If
                End With

                SetStandardOutputStubProperties(lMethodCellOutputStub)
                MethodCellOutputs.Add(lMethodCellOutputStub)
            ElseIf Not CellHasValue(lIdentifierCell) Then
                ' The first row with an empty identifier cell ends the scan, even if later rows
                ' are filled. If the identifier column is not set, this happens on the first row
                ' and no outputs are produced.
                HasMoreRows = False  'no more numbers, therefore the sheet is deemed empty
            End If
        End Sub

        ''' <summary>
        ''' Sets the standard output stub properties.
        ''' </summary>
        ''' <param name="aMethodCellOutputStub">The method cell output stub.</param>
        Private Sub SetStandardOutputStubProperties(ByVal aMethodCellOutputStub As MethodCellOutputStub)

            With aMethodCellOutputStub
                .SaveId = MethodCellDefinition.SAVE_ID
                .SaveParameterProfileVersion = -1
                .SaveParameterDefinitionVersion = -1
                .SaveMethodDefinitionVersion = -1
                .CreateNew = MethodCellDefinition.CREATE_NEW
                .SaveType = MethodCellDefinition.SAVE_TP
            End With
        End Sub

        ''' <summary>
        ''' Gets the trimmed value.
        ''' </summary>
        ''' <param name="aCellDTO">Cell.</param>
        ''' <returns>Trimmed value.</returns>
        Private Function GetTrimmedValue(ByVal aCellDTO As SheetCellDTO) As String

            ' Only called after CellHasValue has returned true, so Value is not Nothing here.
            Return aCellDTO.Value.Trim
        End Function

        ''' <summary>
        ''' Gets the cell from the row.
        ''' </summary>
        ''' <param name="aRow">The row.</param>
        ''' <param name="lColumnNr"> The column nr.</param>
        ''' <returns>The cell.</returns>
        Private Function GetCellFromRow(ByVal aRow As SheetRowDTO, lColumnNr As Decimal?) As SheetCellDTO
            Dim lCell As SheetCellDTO

            If lColumnNr.HasValue Then
                ' If several cells share the column ID, the first one wins.
                lCell = aRow.Cells.FirstOrDefault(Function(x) x.ID = lColumnNr.Value)
            Else
                lCell = Nothing
            End If

            Return lCell
        End Function


        ''' <summary>
        ''' Cells have value.
        ''' </summary>
        ''' <param name="aCellDTO">Value.</param>
        ''' <returns>True or false.</returns>
        Private Function CellHasValue(ByVal aCellDTO As SheetCellDTO) As Boolean

            If Not aCellDTO Is Nothing Then
                ' Cells holding only whitespace count as empty. This is what stops the scan in
                ' AddStubForRow.
                Return Not String.IsNullOrWhiteSpace(aCellDTO.Value)
            Else
                Return False
            End If
        End Function

        Public Function GetEnumerator() As IEnumerator(Of MethodCellOutputStub) Implements IEnumerable(Of MethodCellOutputStub).GetEnumerator
            Return MethodCellOutputs.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return MethodCellOutputs.GetEnumerator()
        End Function
    End Class

    Friend Class ParameterOutputStubs

        Inherits SpreadSheetOutputs

        ''' <summary>
        ''' Create Spreadsheet method cell stuff
        ''' </summary>
        ''' <param name="aSession">Session.</param>
        Sub New(ByVal aMethodCell As MethodCellStub, ByVal lMethodCellDefinition As RndvMtCell, ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aMethodCell, lMethodCellDefinition, aSession)
        End Sub

        ''' <summary>
        ''' Gets the identifier column.
        ''' </summary>
        ''' <returns>Column.</returns>
        Protected Overrides Function GetIdentifierColumn() As Decimal?
            Return MethodCellDefinition.SAVE_PR_COLUMN
        End Function

        ''' <summary>
        ''' Sets the save target.
        ''' </summary>
        ''' <param name="aValue">Value.</param>
        ''' <param name="aMethodCellOutputStub">Method cell output stub.</param>
        Protected Overrides Sub SetSaveTarget(ByVal aValue As Decimal, ByVal aMethodCellOutputStub As MethodCellOutputStub)

            With aMethodCellOutputStub
                ' A missing SAVE_PP is saved as group 0.
                .SaveParameterGroup = If(MethodCellDefinition.SAVE_PP Is Nothing, 0, MethodCellDefinition.SAVE_PP.Value)
                .SaveParameter = aValue
            End With
        End Sub

        ''' <summary>
        ''' Gets the referenced object ID.
        ''' </summary>
        ''' <param name="aShortDescription">Cell value.</param>
        ''' <returns>PP or MT.</returns>
        Protected Overrides Function GetReferencedObjectID(ByVal aShortDescription As String) As Decimal?
            ' The short description is compared after trimming. If several parameters share it,
            ' FirstOrDefault without an ordering picks any one of them.
            Dim lParameter As RndvPr = Session.Context.RndvPr.Where(Function(x) x.SHORT_DESC = aShortDescription).FirstOrDefault

            If Not lParameter Is Nothing Then
                Return lParameter.PR
            Else
                Return Nothing
            End If
        End Function
    End Class

    Friend Class MethodOutputStubs

        Inherits SpreadSheetOutputs

        ''' <summary>
        ''' Create Spreadsheet method cell stuff
        ''' </summary>
        ''' <param name="aSession">Session.</param>
        Sub New(ByVal aMethodCell As MethodCellStub, ByVal lMethodCellDefinition As RndvMtCell, ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aMethodCell, lMethodCellDefinition, aSession)
        End Sub

        ''' <summary>
        ''' Gets the identifier column.
        ''' </summary>
        ''' <returns>Column.</returns>
        Protected Overrides Function GetIdentifierColumn() As Decimal?
            Return MethodCellDefinition.SAVE_MT_COLUMN
        End Function

        ''' <summary>
        ''' Sets the save target.
        ''' </summary>
        ''' <param name="aValue">Value.</param>
        ''' <param name="aMethodCellOutputStub">Method cell output stub.</param>
        Protected Overrides Sub SetSaveTarget(ByVal aValue As Decimal, ByVal aMethodCellOutputStub As MethodCellOutputStub)

            With aMethodCellOutputStub
                .SaveParameterGroup = If(MethodCellDefinition.SAVE_PP Is Nothing, 0, MethodCellDefinition.SAVE_PP.Value)
                ' SAVE_PP and SAVE_PR come from the definition and default to 0. Only the method
                ' itself comes from the row.
                .SaveParameter = If(MethodCellDefinition.SAVE_PR Is Nothing, 0, MethodCellDefinition.SAVE_PR.Value)
                .SaveMethod = aValue
            End With
        End Sub

        ''' <summary>
        ''' Gets the referenced object ID.
        ''' </summary>
        ''' <param name="aShortDescription">Cell value.</param>
        ''' <returns>PP or MT.</returns>
        Protected Overrides Function GetReferencedObjectID(ByVal aShortDescription As String) As Decimal?
            ' If several methods share the short description, FirstOrDefault without an ordering
            ' picks any one of them.
            Dim lMethod As RndvMt = Session.Context.RndvMt.Where(Function(x) x.SHORT_DESC = aShortDescription).FirstOrDefault

            If Not lMethod Is Nothing Then
                Return lMethod.MT
            Else
                Return Nothing
            End If
        End Function
    End Class
End Namespace
