' Partial entity classes for spreadsheet data: a worksheet of the Co variant, an Op spreadsheet,
' an Op cell-validation record and an Op column. Each inherits BaseEntity and implements IEntity
' plus a spreadsheet interface whose type arguments bind it to its sibling worksheet, column, row
' and name classes, so shared code can work on either variant through the interfaces. Records
' point to their parents through Decimal key properties such as SS_ID, WS_ID and ROW_ID. The two
' classes that own collections fill every collection in their constructors, so a new instance can
' take children at once.
Partial Public Class RndvSpreadSheetCoWs
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow)

#Region "Methods"
    ''' <summary>
    ''' Text comes from RnDConnection.GetStringFunction applied to the entity itself, so the output
    ''' depends on that shared function and not on the properties declared here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Decimal key of the parent spreadsheet. The parent object itself is exposed through
    ''' RndvSpreadSheet below.
    ''' </summary>
    Public Property SS_ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).SS_ID

    Public Property ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).ID

    ''' <summary>
    ''' ACTIVE_CELL, SELECTION and MERGED_CELLS are plain strings that nothing here parses, so their
    ''' format is set by whatever code writes and reads them.
    ''' </summary>
    Public Property ACTIVE_CELL As String Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).ACTIVE_CELL

    Public Property NAME As String Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).NAME

    Public Property SELECTION As String Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).SELECTION

    Public Property MERGED_CELLS As String Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).MERGED_CELLS

    ''' <summary>
    ''' Nullable, so Nothing (no value stored) stays distinct from an explicit 0 frozen columns. The
    ''' same applies to FROZEN_ROWS.
    ''' </summary>
    Public Property FROZEN_COLUMNS As Nullable(Of Decimal) Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).FROZEN_COLUMNS

    Public Property FROZEN_ROWS As Nullable(Of Decimal) Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).FROZEN_ROWS

    ''' <summary>
    ''' Held as a String, not a Boolean, so the encoding of this flag is up to the code that reads
    ''' and writes it.
    ''' </summary>
    Public Property SHOW_GRID_LINES As String Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).SHOW_GRID_LINES

    ''' <summary>
    ''' Overridable navigation to the owning spreadsheet, exposed through the worksheet interface as
    ''' its parent object.
    ''' </summary>
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetCo Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).RndvSpreadSheet

    ''' <summary>
    ''' Both collections start as empty HashSets, so code can add columns or rows to a fresh
    ''' worksheet without a null check. Without this, the first Add would throw a
    ''' NullReferenceException. A HashSet keeps only one copy of an element that equals one already
    ''' present.
    ''' </summary>
    Public Sub New()
        Me.RndvSpreadSheetCol = New HashSet(Of RndvSpreadSheetCoColumn)()
        Me.RndvSpreadSheetRow = New HashSet(Of RndvSpreadSheetCoRow)()
    End Sub

    ''' <summary>
    ''' Implements the interface member, so code holding an ISpreadSheetWorkSheetEntity reaches this
    ''' same collection object.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetCol As ICollection(Of RndvSpreadSheetCoColumn) Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).RndvSpreadSheetCol

    Public Overridable Property RndvSpreadSheetRow As ICollection(Of RndvSpreadSheetCoRow) Implements RnD.Common.Interfaces.ISpreadSheetWorkSheetEntity(Of RndvSpreadSheetCo, RndvSpreadSheetCoColumn, RndvSpreadSheetCoRow).RndvSpreadSheetRow

#End Region

End Class


Partial Public Class RndvSpreadSheetOp
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName)

#Region "Methods"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region "Properties"
    Public Property ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).ID

    Public Property ACTIVE_SHEET As String Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).ACTIVE_SHEET

    ''' <summary>
    ''' ROWS and COLUMNS are nullable sizes: Nothing means no size is stored, which is not the same
    ''' as 0.
    ''' </summary>
    Public Property ROWS As Nullable(Of Decimal) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).ROWS

    Public Property COLUMNS As Nullable(Of Decimal) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).COLUMNS

    ''' <summary>
    ''' Nullable enum, so Nothing means no component type is set. That is different from the enum
    ''' member whose value is 0.
    ''' </summary>
    Public Property COMP_TP As Nullable(Of Global.RnD.Common.Enums.SpreadSheetComponentType) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).COMP_TP

    Public Property COMP_COL As String Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).COMP_COL

    ''' <summary>
    ''' COMP_ID is nullable, so a spreadsheet may exist without an associated component id.
    ''' </summary>
    Public Property COMP_ID As Nullable(Of Decimal) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).COMP_ID

    Public Property HEADER As String Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).HEADER

    Public Property TARGET_COL As String Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).TARGET_COL

    ''' <summary>
    ''' DILUTION is free text, and its nullable companion DILUTION_TP classifies it with a
    ''' SpreadSheetDilutionType value.
    ''' </summary>
    Public Property DILUTION As String Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).DILUTION

    Public Property DILUTION_TP As Nullable(Of Global.RnD.Common.Enums.SpreadSheetDilutionType) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).DILUTION_TP

    ''' <summary>
    ''' Creates all nine collections as empty HashSets. Seven of them are not part of
    ''' ISpreadSheetEntity: the six …IiSpreadSheet collections and RndvScMeCellSpreadSheet. Code
    ''' that sees this object only through the interface cannot reach them, but they are still
    ''' non-null after construction.
    ''' </summary>
    Public Sub New()
        Me.RndvScIiSpreadSheet = New HashSet(Of RndvScIiSpreadSheet)()
        Me.RndvRqIiSpreadSheet = New HashSet(Of RndvRqIiSpreadSheet)()
        Me.RndvWsIiSpreadSheet = New HashSet(Of RndvWsIiSpreadSheet)()
        Me.RndvPlIiSpreadSheet = New HashSet(Of RndvPlIiSpreadSheet)()
        Me.RndvSpIiSpreadSheet = New HashSet(Of RndvSpIiSpreadSheet)()
        Me.RndvWfIiSpreadSheet = New HashSet(Of RndvWfIiSpreadSheet)()
        Me.RndvSpreadSheetWs = New HashSet(Of RndvSpreadSheetOpWs)()
        Me.RndvSpreadSheetName = New HashSet(Of RndvSpreadSheetOpName)()
        Me.RndvScMeCellSpreadSheet = New HashSet(Of RndvScMeCellSpreadSheet)()
    End Sub

    Public Overridable Property RndvScIiSpreadSheet As ICollection(Of RndvScIiSpreadSheet)

    Public Overridable Property RndvRqIiSpreadSheet As ICollection(Of RndvRqIiSpreadSheet)

    Public Overridable Property RndvWsIiSpreadSheet As ICollection(Of RndvWsIiSpreadSheet)

    Public Overridable Property RndvPlIiSpreadSheet As ICollection(Of RndvPlIiSpreadSheet)

    Public Overridable Property RndvSpIiSpreadSheet As ICollection(Of RndvSpIiSpreadSheet)

    Public Overridable Property RndvWfIiSpreadSheet As ICollection(Of RndvWfIiSpreadSheet)

    ''' <summary>
    ''' This member and RndvSpreadSheetName are the only collections here that implement
    ''' ISpreadSheetEntity members.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetWs As ICollection(Of RndvSpreadSheetOpWs) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).RndvSpreadSheetWs

    Public Overridable Property RndvSpreadSheetName As ICollection(Of RndvSpreadSheetOpName) Implements RnD.Common.Interfaces.ISpreadSheetEntity(Of RndvSpreadSheetOpWs, RndvSpreadSheetOpName).RndvSpreadSheetName

    Public Overridable Property RndvScMeCellSpreadSheet As ICollection(Of RndvScMeCellSpreadSheet)

#End Region

End Class


Partial Public Class RndvSpreadSheetOpCellValidation
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.Interfaces.ISpreadSheetCellValidation

#Region "Methods"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' SS_ID, WS_ID and ROW_ID are the only links from a validation to its spreadsheet, worksheet
    ''' and row. The class has no navigation properties, so the related objects must be looked up by
    ''' these keys.
    ''' </summary>
    Public Property SS_ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.SS_ID

    Public Property WS_ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.WS_ID

    Public Property ROW_ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.ROW_ID

    Public Property ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.ID

    ''' <summary>
    ''' ALLOW_NULLS and SHOW_BUTTON are strings, not Booleans. Their encoding is left to the code
    ''' that fills and reads them.
    ''' </summary>
    Public Property ALLOW_NULLS As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.ALLOW_NULLS

    Public Property COMPARER_TYPE As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.COMPARER_TYPE

    Public Property DATA_TYPE As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.DATA_TYPE

    ''' <summary>
    ''' FROM and TO bound the validation range as strings. Nothing here converts them according to
    ''' DATA_TYPE or COMPARER_TYPE.
    ''' </summary>
    Public Property FROM As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.FROM

    ''' <summary>
    ''' The brackets escape To, a reserved word in Visual Basic, so the property and the interface
    ''' member can keep that name.
    ''' </summary>
    Public Property [TO] As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.[TO]

    ''' <summary>
    ''' MESSAGE_TEMPLATE and TITLE_TEMPLATE are stored as given, and no substitution happens in this
    ''' class.
    ''' </summary>
    Public Property MESSAGE_TEMPLATE As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.MESSAGE_TEMPLATE

    Public Property TITLE_TEMPLATE As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.TITLE_TEMPLATE

    Public Property SHOW_BUTTON As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.SHOW_BUTTON

    Public Property TYPE As String Implements RnD.Common.Interfaces.ISpreadSheetCellValidation.TYPE

#End Region

End Class


Partial Public Class RndvSpreadSheetOpColumn
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.Interfaces.ISpreadSheetColumn(Of RndvSpreadSheetOpWs)

#Region "Methods"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' SS_ID and WS_ID are the keys of the owning spreadsheet and worksheet. The worksheet object
    ''' is also reachable through RndvSpreadSheetWs.
    ''' </summary>
    Public Property SS_ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetColumn(Of RndvSpreadSheetOpWs).SS_ID

    Public Property WS_ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetColumn(Of RndvSpreadSheetOpWs).WS_ID

    Public Property ID As Decimal Implements RnD.Common.Interfaces.ISpreadSheetColumn(Of RndvSpreadSheetOpWs).ID

    ''' <summary>
    ''' Nullable, so a column can exist with no stored width, as distinct from a width of 0.
    ''' </summary>
    Public Property WIDTH As Nullable(Of Decimal) Implements RnD.Common.Interfaces.ISpreadSheetColumn(Of RndvSpreadSheetOpWs).WIDTH

    Public Overridable Property RndvSpreadSheetWs As RndvSpreadSheetOpWs Implements RnD.Common.Interfaces.ISpreadSheetColumn(Of RndvSpreadSheetOpWs).RndvSpreadSheetWs

#End Region

End Class
