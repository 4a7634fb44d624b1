' Holds one validation rule for a spreadsheet cell, carrying SS_ID, WS_ID, ROW_ID and its own ID,
' with every setting exposed through ISpreadSheetCellValidation.
Imports RnD.Common.Interfaces

Partial Public Class RndvSpreadSheetCoCellValidation
    Inherits BaseEntity
    Implements Common.IEntity
    Implements ISpreadSheetCellValidation

    Public Property SS_ID As Decimal Implements ISpreadSheetCellValidation.SS_ID
    Public Property WS_ID As Decimal Implements ISpreadSheetCellValidation.WS_ID
    Public Property ROW_ID As Decimal Implements ISpreadSheetCellValidation.ROW_ID
    Public Property ID As Decimal Implements ISpreadSheetCellValidation.ID
    ''' <summary>
    ''' Every setting is stored as text, including flag-like ones such as ALLOW_NULLS and
    ''' SHOW_BUTTON and the FROM/TO bounds, so any parsing falls to the code that reads them.
    ''' </summary>
    Public Property ALLOW_NULLS As String Implements ISpreadSheetCellValidation.ALLOW_NULLS
    Public Property COMPARER_TYPE As String Implements ISpreadSheetCellValidation.COMPARER_TYPE
    Public Property DATA_TYPE As String Implements ISpreadSheetCellValidation.DATA_TYPE
    ''' <summary>
    ''' Brackets let the Visual Basic keywords From, To and Type serve as property names.
    ''' </summary>
    Public Property [FROM] As String Implements ISpreadSheetCellValidation.[FROM]
    Public Property [TO] As String Implements ISpreadSheetCellValidation.[TO]
    Public Property MESSAGE_TEMPLATE As String Implements ISpreadSheetCellValidation.MESSAGE_TEMPLATE
    Public Property TITLE_TEMPLATE As String Implements ISpreadSheetCellValidation.TITLE_TEMPLATE
    Public Property SHOW_BUTTON As String Implements ISpreadSheetCellValidation.SHOW_BUTTON
    Public Property [TYPE] As String Implements ISpreadSheetCellValidation.[TYPE]

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
