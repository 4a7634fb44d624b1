' Persisted spreadsheet cell tied to the RQ, IC/ICNODE and II/IINODE identifiers. It exposes the
' cell's position, content and styling through ISpreadSheetCell, so generic spreadsheet code can
' read and write it without knowing this entity. It also carries audit fields through IAuditable
' and returns itself as its own auditable entity, so history code reads WHAT, TR_SEQ and EV_SEQ
' straight from this object. The class attributes link it to the history table and history detail
' types used when its changes are recorded.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces

<Attributes.HistoryTable(GetType(RndvRqIcHs)), _
Attributes.HistoryDetails(GetType(RndvRqIiSpreadSheetCellHsDetails))> _
Partial Public Class RndvRqIiSpreadSheetCell
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow)


#Region " /* Default Methods */ "

    ''' <summary>
    ''' The text form comes from the shared RnDConnection.GetStringFunction rather than being built
    ''' here, so any change to the format belongs there.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

    Public Property RQ() As decimal
    Public Property IC() As decimal
    Public Property ICNODE() As decimal
    Public Property II() As decimal
    Public Property IINODE() As decimal
    ''' <summary>
    ''' These four identifiers satisfy the ISpreadSheetCell contract, so code typed against that
    ''' interface addresses the cell through them rather than through RQ, IC or II.
    ''' </summary>
    Public Property SS_ID() As decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID
    Public Property WS_ID() As decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID
    Public Property ROW_ID() As decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID
    Public Property ID() As decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID

    ''' <summary>
    ''' Style flags such as BOLD, ITALIC or ENABLE are strings, not Booleans, and sizes are nullable
    ''' Decimal, so an absent size stays Nothing instead of becoming zero.
    ''' </summary>
    Public Property BACKGROUND() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BACKGROUND
    Public Property BOLD() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BOLD
    Public Property BORDER_BOTTOM_SIZE() As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_SIZE
    Public Property BORDER_BOTTOM_COLOR() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_BOTTOM_COLOR
    Public Property BORDER_LEFT_SIZE() As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_SIZE
    Public Property BORDER_LEFT_COLOR() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_LEFT_COLOR
    Public Property BORDER_TOP_SIZE() As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_SIZE
    Public Property BORDER_TOP_COLOR() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_TOP_COLOR
    Public Property BORDER_RIGHT_SIZE() As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_SIZE
    Public Property BORDER_RIGHT_COLOR() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).BORDER_RIGHT_COLOR
    Public Property COLOR() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).COLOR
    Public Property EDITOR() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).EDITOR
    Public Property ENABLE() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ENABLE
    Public Property FONT() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT
    Public Property FONT_SIZE() As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FONT_SIZE
    Public Property FORMAT() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FORMAT
    Public Property FORMULA() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).FORMULA
    Public Property ITALIC() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ITALIC
    Public Property LINK() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).LINK
    Public Property TEXT_ALIGN() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).TEXT_ALIGN
    Public Property UNDERLINE() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).UNDERLINE
    Public Property VALUE() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VALUE
    Public Property VERTICAL_ALIGN() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).VERTICAL_ALIGN
    Public Property WRAP() As String Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WRAP

    Private Property mWHAT As String

    ''' <summary>
    ''' Once mWHAT holds the DefinizioneII description, every later assignment is dropped. Setting
    ''' that description and then another value leaves the description in place, so the marker
    ''' cannot be overwritten by later changes.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT = RnD.Common.Enums.What.DefinizioneII.GetDescription Then
                ' non viene salvato l'evento sul DEFAULT
            Else
                mWHAT = value
            End If
        End Set
    End Property
   Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
   Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ


    ''' <summary>
    ''' History recording is on for every new instance; set this to False to turn it off for this
    ''' object only.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Overridable so Entity Framework can substitute a lazy-loading proxy for the parent row; the
    ''' property also satisfies the interface's row link.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).RndvSpreadSheetRow

End Class
