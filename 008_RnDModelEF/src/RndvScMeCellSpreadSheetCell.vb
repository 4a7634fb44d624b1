' Defines an entity for one stored spreadsheet cell, with a seven-part composite key, its sheet,
' worksheet and row identifiers, its text formatting and its value. Nearly every member maps
' one-to-one onto ISpreadSheetCell(Of RndvSpreadSheetOpRow), so code that works with the interface
' can read and write these cells directly. The class returns itself as its auditable entity. The
' WHAT setter locks the value once it reaches one particular description.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
''' <summary>
''' The attributes pair this cell with RndvScMeHs and RndvScMeCellSpreadSheetCellHsDetails; nothing
''' inside the class reads them.
''' </summary>
<HistoryTable(GetType(RndvScMeHs))>
<HistoryDetails(GetType(RndvScMeCellSpreadSheetCellHsDetails))>
Public Class RndvScMeCellSpreadSheetCell : Inherits BaseEntity: Implements IAuditable, ISpreadSheetCell(Of RndvSpreadSheetOpRow)
    Implements IHasAuditableEntity

''' <summary>
''' The seven EntityKey properties form the composite key, ordered 1 to 7 by the attribute argument;
''' being non-nullable Decimal, an unset part defaults to 0.
''' </summary>
<EntityKey(1)>
Public Property SC As Decimal
<EntityKey(2)>
Public Property PG As Decimal
<EntityKey(3)>
Public Property PGNODE As Decimal
<EntityKey(4)>
Public Property PA As Decimal
<EntityKey(5)>
Public Property PANODE As Decimal
<EntityKey(6)>
Public Property [ME] As Decimal
<EntityKey(7)>
Public Property MENODE As Decimal

''' <summary>
''' SS_ID, WS_ID, ROW_ID and ID place the cell within a sheet through the interface and are separate
''' from the entity key above.
''' </summary>
Public Property SS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID
Public Property WS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID
Public Property ROW_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID
Public Property ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID
''' <summary>
''' Style switches such as BOLD, ENABLE and WRAP are held as String, not Boolean.
''' </summary>
Public Property BACKGROUND As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BACKGROUND
Public Property BOLD As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BOLD
Public Property BORDER_BOTTOM_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_SIZE
Public Property BORDER_BOTTOM_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_COLOR
Public Property BORDER_LEFT_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_SIZE
Public Property BORDER_LEFT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_COLOR
Public Property BORDER_TOP_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_SIZE
Public Property BORDER_TOP_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_COLOR
Public Property BORDER_RIGHT_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_SIZE
Public Property BORDER_RIGHT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_COLOR
Public Property COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).COLOR
Public Property EDITOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EDITOR
Public Property ENABLE As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ENABLE
Public Property FONT As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT
Public Property FONT_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT_SIZE
Public Property FORMAT As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FORMAT
Public Property FORMULA As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FORMULA
Public Property ITALIC As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ITALIC
Public Property LINK As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).LINK
Public Property TEXT_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).TEXT_ALIGN
Public Property UNDERLINE As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).UNDERLINE
Public Property VALUE As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VALUE
''' <summary>
''' VALUE_F and VALUE_R are the only value members outside the interface, nullable numbers kept
''' beside the text VALUE.
''' </summary>
Public Property VALUE_F As Double?
Public Property VALUE_R As Double?
Public Property VERTICAL_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VERTICAL_ALIGN
Public Property WRAP As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WRAP
''' <summary>
''' Backing store for WHAT; it starts as Nothing.
''' </summary>
Private Property mWHAT As String
Public Property WHAT As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WHAT
    Get
        Return mWHAT
    End Get
    Set(value As String)
        ' Once the stored value equals the StatsSpreadSheet description, later assignments are
        ' dropped. For example, setting that description and then "X" leaves the description in
        ' place. A first assignment always succeeds, because VB compares Nothing as an empty
        ' string.
        If mWHAT <> RnD.Common.Enums.What.StatsSpreadSheet.GetDescription Then
            mWHAT = value
        End If
    End Set
End Property
Public Property WHAT_DESCRIPTION As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WHAT_DESCRIPTION
Public Property TR_SEQ As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).TR_SEQ
Public Property EV_SEQ As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EV_SEQ
''' <summary>
''' History is on unless a caller turns it off for this cell.
''' </summary>
Public Property EnableHistory As Boolean = True Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EnableHistory
''' <summary>
''' Returns the cell itself, so it is both the holder and the audited object.
''' </summary>
Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
        Return Me
    End Get
End Property

''' <summary>
''' Overridable, so Entity Framework can supply a lazy-loading proxy for the owning row.
''' </summary>
Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).RndvSpreadSheetRow

''' <summary>
''' Text form is built by RnDConnection.GetStringFunction from this instance.
''' </summary>
Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
End Function

End Class
