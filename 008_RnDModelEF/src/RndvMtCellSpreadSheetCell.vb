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

    <EntityKey(1)>
    Public Property MT() As Decimal Implements ALExtensions.IKEY1.KEY1
    <EntityKey(2)>
    Public Property VERSION() As Decimal Implements ALExtensions.IKEY2.KEY2
    ''' <summary>
    ''' Only MT and VERSION are marked as keys; SS_ID, WS_ID, ROW_ID and ID carry no EntityKey here.
    ''' </summary>
    Public Property SS_ID() As Decimal
    Public Property WS_ID() As Decimal
    Public Property ROW_ID() As Decimal
    Public Property ID() As Decimal

    Property BACKGROUND As String
    Property BOLD As String
    Property BORDER_BOTTOM_SIZE As System.Nullable(Of Decimal)
    Property BORDER_BOTTOM_COLOR As String
    Property BORDER_LEFT_SIZE As System.Nullable(Of Decimal)
    Property BORDER_LEFT_COLOR As String

    Property BORDER_TOP_SIZE As System.Nullable(Of Decimal)
    Property BORDER_TOP_COLOR As String
    Property BORDER_RIGHT_SIZE As System.Nullable(Of Decimal)
    Property BORDER_RIGHT_COLOR As String
    Property COLOR As String
    Property EDITOR As String
    Property ENABLE As String
    Property FONT As String
    Property FONT_SIZE As System.Nullable(Of Decimal)
    Property FORMAT As String
    Property FORMULA As String
    Property ITALIC As String
    Property LINK As String
    Property TEXT_ALIGN As String
    Property UNDERLINE As String
    Property VALUE As String
    Property VERTICAL_ALIGN As String
    Property WRAP As String
    Private Property mWHAT As String

    Property WHAT() As String
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the Active description it is locked, and later assignments are
            ' silently ignored. Any other value can be overwritten.
            If mWHAT <> Enums.What.Active.GetDescription Then mWHAT = value
        End Set
    End Property
    Property WHAT_DESCRIPTION As String
    Public Property TR_SEQ() As Decimal

    Public Property EV_SEQ() As Decimal

    ''' <summary>
    ''' Cells are audited by default unless a caller turns this off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The cell is its own auditable entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvSpreadSheetRow() As RndvSpreadSheetCoRow Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).RndvSpreadSheetRow

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
