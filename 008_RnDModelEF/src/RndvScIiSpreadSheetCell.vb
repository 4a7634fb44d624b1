' Holds one spreadsheet cell record: numeric keys placing it in a spreadsheet, worksheet and row,
' and text-valued content and formatting. The row is reached through a navigation property, and it
' satisfies the cell contract for RndvSpreadSheetOpRow rows. The class also carries audit state.
' Its WHAT marker, once set to the deleted-by-event description, ignores later assignments. The
' two class attributes tie it to the RndvScIcHs and RndvScIiSpreadSheetCellHsDetails types.
Imports RnD.Model.EF.Attributes
Imports System.Xml.Serialization
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.Historical

<HistoryTable(GetType(RndvScIcHs))>
<HistoryDetails(GetType(RndvScIiSpreadSheetCellHsDetails))>
Public Class RndvScIiSpreadSheetCell
    Inherits BaseEntity
    Implements IEventRules, IEntity, Common.History.IAuditable, IHasAuditableEntity, ISpreadSheetCell(Of RndvSpreadSheetOpRow)

#Region "Ris Entity Properties"
    Public Property SC As Decimal
    Public Property IC As Decimal
    Public Property ICNODE As Decimal
    Public Property II As Decimal
    Public Property IINODE As Decimal

    Public Property SS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID
    Public Property WS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID
    Public Property ROW_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID
    Public Property ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID

    ''' <summary>
    ''' Flags such as BOLD, ITALIC, UNDERLINE, ENABLE and WRAP are typed String rather than Boolean,
    ''' so their encoding is set by whatever writes them, and Nothing is a possible value. Only the
    ''' border and font sizes are nullable numbers.
    ''' </summary>
    Public Property BACKGROUND As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BACKGROUND
    Public Property BOLD As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BOLD
    Public Property BORDER_BOTTOM_SIZE As Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_SIZE
    Public Property BORDER_BOTTOM_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_COLOR
    Public Property BORDER_LEFT_SIZE As Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_SIZE
    Public Property BORDER_LEFT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_COLOR
    Public Property BORDER_TOP_SIZE As Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_SIZE
    Public Property BORDER_TOP_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_COLOR
    Public Property BORDER_RIGHT_SIZE As Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_SIZE
    Public Property BORDER_RIGHT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_COLOR
    Public Property COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).COLOR
    Public Property EDITOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EDITOR
    Public Property ENABLE As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ENABLE
    Public Property FONT As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT
    Public Property FONT_SIZE As Nullable(Of Decimal) Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT_SIZE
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
    ''' Private backing store for WHAT, kept separate so the setter below can inspect the current
    ''' value before replacing it.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' A deleted-by-event marker is sticky. For example, after WHAT becomes that
            ' description, a later assignment of any other value leaves it unchanged, so code
            ' cannot silently undo the deletion mark by overwriting WHAT.
            If mWHAT <> RnD.Common.Enums.What.DELETED_BY_EVENT.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Shortcode level configuration structures"

    ''' <summary>
    ''' History recording is on by default for every new instance; clearing it is a per-instance
    ''' choice.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable record, so anything asking an IHasAuditableEntity for its
    ''' audit data gets this same object and its WHAT/TR_SEQ/EV_SEQ values.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    Public Overrides Function ToString() As String
        ' Text form is delegated to GetStringFunction with this instance, so formatting stays
        ' consistent with other entities that use it.
        Return GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Declared Overridable so Entity Framework can substitute a lazy-loading proxy for the parent
    ''' row.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements RnD.Common.Interfaces.ISpreadSheetCell(Of RnD.Model.EF.RndvSpreadSheetOpRow).RndvSpreadSheetRow

End Class
