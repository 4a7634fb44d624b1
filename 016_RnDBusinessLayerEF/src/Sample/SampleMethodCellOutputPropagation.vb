' Writes a sample method cell's output settings into the sample-level output tables, with one path
' per kind of cell. Ordinary cells go through InsertMethodCellOutputs, which maps the cell
' definition onto a MethodCellOutputStub and adds one RndvScMeCellOutput row. Spreadsheet cells go
' through UpdateSpreadSheetOutputs, which first makes sure the stub knows its spreadsheet. It then
' loads the existing RndvScMeCellSpreadSheetCellOutput rows for that cell and reconciles them with
' the current output stubs by inserting, updating or deleting rows. Cells whose SAVE_TP is
' Undefined take neither path, and every helper is built from this object's session, so all rows
' go through the same Session.Context.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Equipment
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    Partial Public Class SampleMethodCellOutputPropagation
        Inherits BusinessObject

        ''' <summary>
        ''' Backing fields for the lazily created helpers below; each stays Nothing until its
        ''' property is first read.
        ''' </summary>
        Private mSampleMethodCells As SampleMethodCells
        Private mUnitConverter As UnitConverter
        Private mMethod As SampleParameterMethods
        Private mParameter As SampleParameters
        Private mValueList As BusinessLayer.EF.MethodDefinition.MethodCellValueList
        Private mConstants As EquipmentConstants
        Private mEquipment As Equipment.Equipment
        Private mTimeZone As TimeZone.TimeZone
        Private mSampleSpreadSheetMethodCell As SampleSpreadSheetMethodCell

        ''' <summary>
        ''' Each helper property follows the same pattern: on the first read it builds the helper
        ''' from this object's session, and later reads return that same cached instance.
        ''' </summary>
        Private ReadOnly Property SampleMethodCells As SampleMethodCells
            Get
                If mSampleMethodCells Is Nothing Then
                    mSampleMethodCells = New SampleMethodCells(Me.Session)
                End If
                Return mSampleMethodCells
            End Get
        End Property
        Private ReadOnly Property UnitConverter As UnitConverter
            Get
                If mUnitConverter Is Nothing Then
                    mUnitConverter = New UnitConverter(Me.Session)
                End If
                Return mUnitConverter
            End Get
        End Property

        Private ReadOnly Property Method As SampleParameterMethods
            Get
                If mMethod Is Nothing Then
                    mMethod = New SampleParameterMethods(Me.Session)
                End If
                Return mMethod
            End Get
        End Property

        Private ReadOnly Property Parameter As SampleParameters
            Get
                If mParameter Is Nothing Then
                    mParameter = New SampleParameters(Me.Session)
                End If
                Return mParameter
            End Get
        End Property

        Private ReadOnly Property ValueList As BusinessLayer.EF.MethodDefinition.MethodCellValueList
            Get
                If mValueList Is Nothing Then
                    mValueList = New BusinessLayer.EF.MethodDefinition.MethodCellValueList(Me.Session)
                End If
                Return mValueList
            End Get
        End Property


        Private ReadOnly Property Constant As EquipmentConstants
            Get
                If mConstants Is Nothing Then
                    mConstants = New EquipmentConstants(Me.Session)
                End If
                Return mConstants
            End Get
        End Property

        Private ReadOnly Property Equipment As Equipment.Equipment
            Get
                If mEquipment Is Nothing Then
                    mEquipment = New Equipment.Equipment(Me.Session)
                End If
                Return mEquipment
            End Get
        End Property
        Private ReadOnly Property TimeZone As TimeZone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New TimeZone.TimeZone(Me.Session)
                End If
                Return mTimeZone
            End Get
        End Property

        Private ReadOnly Property SpreadSheetMethodCell As SampleSpreadSheetMethodCell
            Get
                If mSampleSpreadSheetMethodCell Is Nothing Then
                    mSampleSpreadSheetMethodCell = New SampleSpreadSheetMethodCell(Me.Session)
                End If
                Return mSampleSpreadSheetMethodCell
            End Get
        End Property

        ''' <summary>
        ''' The session passed to the base class is the one every lazy helper and every context call
        ''' in this class uses.
        ''' </summary>
        Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Adds exactly one output row for a non-spreadsheet cell; spreadsheet cells are reconciled
        ''' by UpdateSpreadSheetOutputs.
        ''' </summary>
        Friend Sub InsertMethodCellOutputs(aMethodCellStub As MethodCellStub, aMethodCellDefinition As Global.RnD.Model.EF.RndvMtCell)
            ' Both conditions must hold: a cell with no save type produces no output, and a
            ' spreadsheet cell is left to the spreadsheet path, so each cell is written by at most
            ' one of the two methods.
            If Not aMethodCellDefinition.SAVE_TP = SaveType.Undefined AndAlso
                Not aMethodCellDefinition.CELL_TP = CellType.SpreadSheet Then
                Dim lMethodCellStub = New MethodCellOutputStub(aMethodCellStub)
                ' The stub starts from the method cell's key and then takes its save-target
                ' settings from the definition before the row is built.
                CustomMapper.Map(aMethodCellDefinition, lMethodCellStub)
                InsertMethodCellOutput(lMethodCellStub)
            End If
        End Sub

        ''' <summary>
        ''' Brings the stored spreadsheet output rows of one method cell in line with the outputs
        ''' its definition now yields, so calling it again with unchanged input only rewrites the
        ''' same values.
        ''' </summary>
        Friend Sub UpdateSpreadSheetOutputs(aMethodCellStub As MethodCellStub, aMethodCellDefinition As Global.RnD.Model.EF.RndvMtCell)
            If Not aMethodCellDefinition.SAVE_TP = SaveType.Undefined And
                aMethodCellDefinition.CELL_TP = CellType.SpreadSheet Then
                ' Must run before the query, which reads SpreadSheet.ID from the stub and would
                ' fail if the spreadsheet had not been resolved yet.
                EnsureSpreadSheetLoaded(aMethodCellStub)
                ' Loads every stored output row for this sample, parameter group, parameter and
                ' method with their nodes, limited to this spreadsheet; ToList gives a local
                ' worklist that the loop shrinks.
                Dim lSpreadSheetOutputCells = (From x In Me.Session.Context.RndvScMeCellSpreadSheetCellOutput
                                               Where x.SC = aMethodCellStub.SampleId.Value AndAlso
                                                     x.PG = aMethodCellStub.ParameterGroup.Value AndAlso
                                                     x.PGNODE = aMethodCellStub.ParameterGroupNode.Value AndAlso
                                                     x.PA = aMethodCellStub.Parameter.Value AndAlso
                                                     x.PANODE = aMethodCellStub.ParameterNode.Value AndAlso
                                                     x.ME = aMethodCellStub.Method.Value AndAlso
                                                     x.MENODE = aMethodCellStub.MethodNode.Value AndAlso
                                                     x.SS_ID = aMethodCellStub.SpreadSheet.ID.Value).ToList()
                For Each lStub In GetSpreadSheetCellOutputStubs(aMethodCellStub, aMethodCellDefinition)
                    ' A stored row matches a stub when worksheet, row and column all agree;
                    ' together with the keys already filtered above, these three identify a single
                    ' output cell.
                    Dim lOutputCell = lSpreadSheetOutputCells.Where(Function(y) y.WS_ID = lStub.SpreadsheetWorksheetId.Value AndAlso
                                                                                y.ROW_ID = lStub.SpreadSheetOutputRow.Value AndAlso
                                                                                y.ID = lStub.SpreadSheetOutputColumn.Value).FirstOrDefault()
                    If lOutputCell Is Nothing Then
                        InsertSpreadSheetCellOutput(lStub)
                    Else
                        ' An existing row keeps its key and only has its save settings, unit and
                        ' reanalysis overwritten.
                        MapSpreadsheetOutput(lStub, lOutputCell)
                    End If
                    ' Taking the handled row off the worklist means only unmatched rows are left
                    ' afterwards. When no row matched, lOutputCell is Nothing; List.Remove then
                    ' finds nothing and leaves the list unchanged.
                    lSpreadSheetOutputCells.Remove(lOutputCell)
                Next
                ' Rows still in the list no longer correspond to any current output stub, so they
                ' are deleted from the context.
                For Each lOutputCell In lSpreadSheetOutputCells
                    Me.Session.Context.RndvScMeCellSpreadSheetCellOutput.RemoveFast(Me.Session.Context, lOutputCell)
                Next
            End If
        End Sub

        Private Sub EnsureSpreadSheetLoaded(aMethodCell As MethodCellStub)
            If aMethodCell.SpreadSheet Is Nothing Then
                ' Looks up the sample method cell by its full key, sample through method node plus
                ' cell, and resolves its spreadsheet so the stub can be filtered by spreadsheet
                ' id.
                Dim lMethodCellDefinition = Me.Session.Context.RndvScMeCell.FindFast(Me.Session.Context,
                                                                                        aMethodCell.SampleId,
                                                                                        aMethodCell.ParameterGroup,
                                                                                        aMethodCell.ParameterGroupNode,
                                                                                        aMethodCell.Parameter,
                                                                                        aMethodCell.ParameterNode,
                                                                                        aMethodCell.Method,
                                                                                        aMethodCell.MethodNode,
                                                                                        aMethodCell.Cell)
                aMethodCell.SpreadSheet = SpreadSheetMethodCell.GetSpreadSheet(lMethodCellDefinition)
            End If
        End Sub

        ''' <summary>
        ''' Builds a new spreadsheet output row whose key comes from the stub's identifiers; calling
        ''' Value on any of these nullable fields throws if that field has no value.
        ''' </summary>
        Private Sub InsertSpreadSheetCellOutput(aCellStub As MethodCellOutputStub)
            Dim lOutputCell = New Global.RnD.Model.EF.RndvScMeCellSpreadSheetCellOutput
            With lOutputCell
                .SC = aCellStub.SampleId.Value
                .PG = aCellStub.ParameterGroup.Value
                .PGNODE = aCellStub.ParameterGroupNode.Value
                .PA = aCellStub.Parameter.Value
                .PANODE = aCellStub.ParameterNode.Value
                .ME = aCellStub.Method.Value
                .MENODE = aCellStub.MethodNode.Value
                .SS_ID = aCellStub.SpreadSheetId.Value
                .WS_ID = aCellStub.SpreadsheetWorksheetId.Value
                .ROW_ID = aCellStub.SpreadSheetOutputRow.Value
                .ID = aCellStub.SpreadSheetOutputColumn.Value
            End With
            ' The shared mapper fills the non-key columns, so new and updated rows get identical
            ' save settings.
            MapSpreadsheetOutput(aCellStub, lOutputCell)

            Me.Session.Context.RndvScMeCellSpreadSheetCellOutput.AddFast(Me.Session.Context, lOutputCell)
        End Sub

        ''' <summary>
        ''' Copies only the save-target, version, unit and reanalysis columns and never the key
        ''' columns, which is why the same routine serves both update and insert; it returns the
        ''' instance it was given.
        ''' </summary>
        Private Function MapSpreadsheetOutput(aCellStub As MethodCellOutputStub, aSpreadSheetOutputCell As Global.RnD.Model.EF.RndvScMeCellSpreadSheetCellOutput) As Global.RnD.Model.EF.RndvScMeCellSpreadSheetCellOutput
            aSpreadSheetOutputCell.SAVE_TP = aCellStub.SaveType
            aSpreadSheetOutputCell.SAVE_PG = aCellStub.SaveParameterGroup
            aSpreadSheetOutputCell.SAVE_PGNODE = aCellStub.SaveParameterGroupNode
            aSpreadSheetOutputCell.SAVE_PA = aCellStub.SaveParameter
            aSpreadSheetOutputCell.SAVE_PANODE = aCellStub.SaveParameterNode
            aSpreadSheetOutputCell.SAVE_ME = aCellStub.SaveMethod
            aSpreadSheetOutputCell.SAVE_MENODE = aCellStub.SaveMethodNode
            aSpreadSheetOutputCell.SAVE_ID = aCellStub.SaveId
            aSpreadSheetOutputCell.SAVE_IDNODE = aCellStub.SaveIdNode
            aSpreadSheetOutputCell.CREATE_NEW = aCellStub.CreateNew
            aSpreadSheetOutputCell.SAVE_REANALYSIS = aCellStub.SaveReanalysis
            aSpreadSheetOutputCell.SAVE_PP_VERSION = aCellStub.SaveParameterProfileVersion
            aSpreadSheetOutputCell.SAVE_PR_VERSION = aCellStub.SaveParameterDefinitionVersion
            aSpreadSheetOutputCell.SAVE_MT_VERSION = aCellStub.SaveMethodDefinitionVersion
            aSpreadSheetOutputCell.UNIT = aCellStub.Unit
            ' A stub with no reanalysis value is stored as 0; for example, Reanalysis = Nothing
            ' gives REANALYSIS = 0, while Reanalysis = 2 stays 2.
            aSpreadSheetOutputCell.REANALYSIS = If(aCellStub.Reanalysis, 0)
            Return aSpreadSheetOutputCell
        End Function

        ''' <summary>
        ''' Builds the row for a non-spreadsheet cell, keyed by the method path plus CELL and
        ''' REANALYSIS; unlike the spreadsheet row, no UNIT is set here.
        ''' </summary>
        Private Sub InsertMethodCellOutput(lMethodCellStub As MethodCellOutputStub)
            Dim lMethodCellOutput As New Global.RnD.Model.EF.RndvScMeCellOutput
            lMethodCellOutput.SC = lMethodCellStub.SampleId.Value
            lMethodCellOutput.PG = lMethodCellStub.ParameterGroup.Value
            lMethodCellOutput.PGNODE = lMethodCellStub.ParameterGroupNode.Value
            lMethodCellOutput.PA = lMethodCellStub.Parameter.Value
            lMethodCellOutput.PANODE = lMethodCellStub.ParameterNode.Value
            lMethodCellOutput.ME = lMethodCellStub.Method.Value
            lMethodCellOutput.MENODE = lMethodCellStub.MethodNode.Value
            ' A missing reanalysis value becomes 0, the same default the spreadsheet path uses.
            lMethodCellOutput.REANALYSIS = If(lMethodCellStub.Reanalysis, 0)
            lMethodCellOutput.CELL = lMethodCellStub.Cell.Value
            lMethodCellOutput.SAVE_TP = lMethodCellStub.SaveType
            lMethodCellOutput.SAVE_PG = lMethodCellStub.SaveParameterGroup
            lMethodCellOutput.SAVE_PGNODE = lMethodCellStub.SaveParameterGroupNode
            lMethodCellOutput.SAVE_PA = lMethodCellStub.SaveParameter
            lMethodCellOutput.SAVE_PANODE = lMethodCellStub.SaveParameterNode
            lMethodCellOutput.SAVE_ME = lMethodCellStub.SaveMethod
            lMethodCellOutput.SAVE_MENODE = lMethodCellStub.SaveMethodNode
            lMethodCellOutput.SAVE_ID = lMethodCellStub.SaveId
            lMethodCellOutput.SAVE_IDNODE = lMethodCellStub.SaveIdNode
            lMethodCellOutput.CREATE_NEW = lMethodCellStub.CreateNew
            lMethodCellOutput.SAVE_REANALYSIS = lMethodCellStub.SaveReanalysis
            lMethodCellOutput.SAVE_PP_VERSION = lMethodCellStub.SaveParameterProfileVersion
            lMethodCellOutput.SAVE_PR_VERSION = lMethodCellStub.SaveParameterDefinitionVersion
            lMethodCellOutput.SAVE_MT_VERSION = lMethodCellStub.SaveMethodDefinitionVersion
            ' The row is handed to the session context through AddFast; no save is done here.
            Me.Session.Context.RndvScMeCellOutput.AddFast(Me.Session.Context, lMethodCellOutput)
        End Sub

    End Class

End Namespace
