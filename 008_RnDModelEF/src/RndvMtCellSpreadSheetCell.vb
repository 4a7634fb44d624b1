Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' One spreadsheet cell of a material version. Changes are audited: history goes to RndvMtHs, and
''' each property's old and new value goes to RndvMtCellSpreadSheetCellHsDetails.
''' </summary>
<HistoryTable(GetType(RndvMtHs))>
<HistoryDetails(GetType(RndvMtCellSpreadSheetCellHsDetails))>
Public Class RndvMtCellSpreadSheetCell
    Inherits BaseEntity
    Implements RnD.Common.IEntity, IAuditable, IHasAuditableEntity, ISpreadSheetCell(Of RndvSpreadSheetCoRow)

    ''' <summary>
    ''' MT is the first part of the composite key and VERSION the second; the number given to
    ''' EntityKey sets that order, so changing it changes how the two parts line up wherever the key
    ''' is built.
    ''' </summary>
    <EntityKey(1)>
    Public Property MT() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    ''' <summary>
    ''' Only MT and VERSION are marked as keys; SS_ID, WS_ID, ROW_ID and ID carry no EntityKey here.
    ''' </summary>
    Public Property SS_ID() As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).SS_ID
    ''' <summary>
    ''' WS_ID, ROW_ID and ID are plain Decimal values, so each reads as 0 until assigned.
    ''' </summary>
    Public Property WS_ID() As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).WS_ID
    Public Property ROW_ID() As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ROW_ID
    Public Property ID() As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ID

    ''' <summary>
    ''' Flags such as BOLD, ITALIC, ENABLE, UNDERLINE and WRAP are strings rather than Booleans, so
    ''' any value the ISpreadSheetCell contract accepts passes through unchecked.
    ''' </summary>
    Property BACKGROUND As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BACKGROUND
    Property BOLD As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BOLD
    ''' <summary>
    ''' Border and font sizes are Nullable(Of Decimal), so Nothing stays distinct from a size of 0.
    ''' </summary>
    Property BORDER_BOTTOM_SIZE As System.Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_BOTTOM_SIZE
    Property BORDER_BOTTOM_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_BOTTOM_COLOR
    Property BORDER_LEFT_SIZE As System.Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_LEFT_SIZE
    Property BORDER_LEFT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_LEFT_COLOR

    Property BORDER_TOP_SIZE As System.Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_TOP_SIZE
    Property BORDER_TOP_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_TOP_COLOR
    Property BORDER_RIGHT_SIZE As System.Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_RIGHT_SIZE
    Property BORDER_RIGHT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_RIGHT_COLOR
    Property COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).COLOR
    Property EDITOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).EDITOR
    Property ENABLE As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ENABLE
    Property FONT As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FONT
    Property FONT_SIZE As System.Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FONT_SIZE
    Property FORMAT As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FORMAT
    Property FORMULA As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FORMULA
    Property ITALIC As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ITALIC
    Property LINK As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).LINK
    Property TEXT_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).TEXT_ALIGN
    Property UNDERLINE As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).UNDERLINE
    ''' <summary>
    ''' VALUE and FORMULA are stored side by side as plain strings, and nothing in this class keeps
    ''' them consistent with each other.
    ''' </summary>
    Property VALUE As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).VALUE
    Property VERTICAL_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).VERTICAL_ALIGN
    Property WRAP As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).WRAP
    ''' <summary>
    ''' This private property holds the value behind WHAT and starts as Nothing, so the first
    ''' assignment succeeds unless the stored value already equals the Active description.
    ''' </summary>
    Private Property mWHAT As String

    ''' <summary>
    ''' For example, setting WHAT to "X" and then to "Y" leaves "Y". Setting it to the Active
    ''' description and then to "Y" leaves the Active description.
    ''' </summary>
    Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the Active description it is locked, and later assignments are
            ' silently ignored. Any other value can be overwritten.
            If mWHAT <> Common.Enums.What.Active.GetDescription Then mWHAT = value
        End Set
    End Property
    ''' <summary>
    ''' WHAT_DESCRIPTION has no lock, so it can still change after WHAT is locked.
    ''' </summary>
    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' TR_SEQ and EV_SEQ default to 0 until the auditing code assigns them.
    ''' </summary>
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Cells are audited by default unless a caller turns this off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The cell is its own auditable entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returning Me means any code that reads AuditableEntity works on this same instance,
            ' including its WHAT lock and sequence numbers.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Being Overridable allows Entity Framework to replace this navigation property with a
    ''' lazy-loading proxy, and the type follows what ISpreadSheetCell requires.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow() As RndvSpreadSheetCoRow Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).RndvSpreadSheetRow

    Public Overrides Function ToString() As String
        ' The whole entity is passed to RnDConnection.GetStringFunction, so the text returned here
        ' depends entirely on that function.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
