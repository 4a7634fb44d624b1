' Entity for one spreadsheet cell that carries its position keys, its value or formula, its
' display styling and its audit state on one object. Most columns implement ISpreadSheetCell
' against RndvSpreadSheetOpRow, so code written against that interface can read and set cells
' without knowing this class. The class attributes name RndvSpIcHs as its history table and
' RndvSpIiSpreadSheetCellHsDetails as its history details type.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel

<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIiSpreadSheetCellHsDetails))>
Public Class RndvSpIiSpreadSheetCell
    Inherits BaseEntity
    Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity, ISpreadSheetCell(Of RndvSpreadSheetOpRow)

    ''' <summary>
    ''' Overridable lets Entity Framework substitute a proxy that loads the owning row on demand.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).RndvSpreadSheetRow

    ''' <summary>
    ''' SP, SP_VERSION, IC, ICNODE and IINODE are not part of ISpreadSheetCell, so code that sees
    ''' only the interface cannot reach them.
    ''' </summary>
    Public Property SP As Decimal

    Public Property SP_VERSION As Decimal

    Public Property IC As Decimal

    Public Property ICNODE As Decimal

    Public Property IINODE As Decimal

    ''' <summary>
    ''' The position columns are non-nullable Decimal, so an unset one reads as 0 rather than
    ''' Nothing.
    ''' </summary>
    Public Property SS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID

    Public Property WS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID

    Public Property ROW_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID

    Public Property ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID

    ''' <summary>
    ''' Style flags such as BOLD and ITALIC are strings, not Booleans, and this class neither parses
    ''' nor checks them.
    ''' </summary>
    Public Property BACKGROUND As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BACKGROUND

    Public Property BOLD As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BOLD

    ''' <summary>
    ''' Border and font sizes are nullable, so a missing size stays distinct from 0.
    ''' </summary>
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

    Public Property VERTICAL_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VERTICAL_ALIGN

    Public Property WRAP As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WRAP

    ''' <summary>
    ''' Backing store for WHAT; the getter returns it unchanged.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The guard tests the current value, not the incoming one. Once mWHAT equals the
            ' NOT_ENTERED_WHAT_VALUE description, every later assignment is dropped silently. For
            ' example, with mWHAT "A", setting "B" stores "B", but with the marker stored, setting
            ' "B" leaves the marker.
            If mWHAT <> RnD.Common.Enums.What.NOT_ENTERED_WHAT_VALUE.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).TR_SEQ

    Public Property EV_SEQ As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EV_SEQ

    ''' <summary>
    ''' History recording starts enabled for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The cell is its own auditable entity, so IHasAuditableEntity consumers audit this
            ' same object.
            Return Me
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction, which the other entities here
        ' also call, rather than from this class's own fields.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
