' Persisted entity for one spreadsheet cell tied to PL, II and IC values. It implements the shared
' cell contract, typed to RndvSpreadSheetOpRow, and the audit interfaces. Position, style and
' content fields are plain auto-properties. WHAT is the only property with logic: it locks itself
' once it holds one particular What description. The constructor turns history on, and
' AuditableEntity returns the cell itself so audit code works on it directly.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPlIcHs))>
<HistoryDetails(GetType(RndvPlIiSpreadSheetCellHsDetails))>
Public Class RndvPlIiSpreadSheetCell
    Inherits BaseEntity
    Implements IAuditable, IHasAuditableEntity, ISpreadSheetCell(Of RndvSpreadSheetOpRow)
    ''' <summary>
    ''' History tracking starts enabled for every new instance, so a caller that wants no history
    ''' must set EnableHistory to False after construction.
    ''' </summary>
    Sub New()
        EnableHistory = True
    End Sub
    Public Property IC As Decimal
    Public Property ICNODE As Decimal
    Public Property II As Decimal
    Public Property IINODE As Decimal
    Public Property PL As Decimal
    Public Property SS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID

    Public Property WS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID

    Public Property ROW_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID

    Public Property ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID
    ''' <summary>
    ''' Style flags such as BOLD, ITALIC, ENABLE and WRAP are held as strings rather than Booleans.
    ''' Sizes are nullable, so an unset size stays Nothing instead of zero.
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

    Public Property VERTICAL_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VERTICAL_ALIGN

    Public Property WRAP As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WRAP
    ''' <summary>
    ''' The backing store is private, so the lock in the WHAT setter cannot be bypassed from
    ''' outside.
    ''' </summary>
    Private Property mWHAT As String

    ''' <summary>
    ''' Once the stored value equals the description of What.外箱側標, every later assignment is
    ''' silently ignored. For example, assigning that description and then any other text leaves the
    ''' description in place.
    ''' </summary>
    Public Property WHAT As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WHAT

        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The check looks at the current value, not the incoming one, so the locking
            ' description itself is still accepted the first time.
            If (mWHAT = Global.RnD.Common.Enums.What.外箱側標.GetDescription) Then Exit Property
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WHAT_DESCRIPTION

    Private _RndvSpreadSheetRow As RndvSpreadSheetOpRow
    ''' <summary>
    ''' Navigation to the owning row, Overridable so a derived proxy can replace the accessors. The
    ''' setter stores the reference without any check, so Nothing is accepted.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).RndvSpreadSheetRow
        Get
            Return _RndvSpreadSheetRow
        End Get
        Set(value As RndvSpreadSheetOpRow)
            _RndvSpreadSheetRow = value
        End Set
    End Property

    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory() As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the cell itself, so audit code reaching through IHasAuditableEntity reads TR_SEQ,
    ''' EV_SEQ and EnableHistory from this same object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Text form comes from the shared RnDConnection.GetStringFunction rather than being built
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
