' Three entity classes back workflow spreadsheet data: a calculated formula record, a link between
' a workflow item and a spreadsheet, and an audited spreadsheet cell. The formula and link classes
' declare composite keys through numbered EntityKey attributes. The cell class carries styling,
' value and formula text and implements the audit and history contracts. It holds one stateful
' rule: its WHAT property stops accepting new values once it holds the cell-change-value
' description. All three classes build their ToString text through
' RnDConnection.GetStringFunction.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Partial Public Class RndvWfIiFormula
    Inherits BaseEntity
    Implements IEventRules, IEntity, IHasSequence
#Region "Proprieties"
    ''' <summary>
    ''' The EntityKey numbers fix each column's position in the six-part composite key (ID first,
    ''' IINODE last), so renumbering changes the key order rather than only the declaration order.
    ''' </summary>
    <EntityKey(1)>
    Public Property ID As Decimal
    <EntityKey(2)>
    Public Property WF As Decimal
    <EntityKey(3)>
    Public Property IC As Decimal
    <EntityKey(4)>
    Public Property ICNODE As Decimal
    <EntityKey(5)>
    Public Property II As Decimal
    <EntityKey(6)>
    Public Property IINODE As Decimal
    Public Property IDENTIFIER As String
    ''' <summary>
    ''' CALC_FORMULA and IDENTIFIER are plain strings outside the key, so several formula rows can
    ''' share the same text under different keys.
    ''' </summary>
    Public Property CALC_FORMULA As String
#End Region
    ''' <summary>
    ''' Text is delegated to RnDConnection.GetStringFunction with the instance itself, and the two
    ''' classes below do the same, so all three share one formatting routine.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class


Partial Public Class RndvWfIiSpreadSheet
    Inherits BaseEntity
    Implements IEventRules, IEntity, ISpreadSheetEntityLink(Of RndvSpreadSheetOp)
#Region "Proprieties"
    ''' <summary>
    ''' This key has five parts starting at WF. Unlike RndvWfIiFormula, ID is not a key column here.
    ''' </summary>
    <EntityKey(1)>
    Public Property WF As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property II As Decimal
    <EntityKey(5)>
    Public Property IINODE As Decimal
    ''' <summary>
    ''' ID satisfies the link interface's ID member but carries no EntityKey attribute, so it plays
    ''' no part in this entity's key.
    ''' </summary>
    Public Property ID As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID
    ''' <summary>
    ''' The navigation properties are Overridable so Entity Framework proxies can override them.
    ''' They tie one workflow item to one spreadsheet operation.
    ''' </summary>
    Public Overridable Property RndvWfIi As RndvWfIi
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet
#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class


<HistoryTable(GetType(RndvWfIcHs))>
<HistoryDetails(GetType(RndvWfIiSpreadSheetCellHsDetails))>
Partial Public Class RndvWfIiSpreadSheetCell
    Inherits BaseEntity
    Implements IHasSequence
    Implements IEventRules, IEntity, IAuditable, IHasAuditableEntity, ISpreadSheetCell(Of RndvSpreadSheetOpRow)
#Region "Proprieties"
    ''' <summary>
    ''' These five fields have no EntityKey attributes here, unlike the two classes above; identity
    ''' comes from whatever the base classes or the mapping define.
    ''' </summary>
    Public Property WF As Decimal
    Public Property IC As Decimal
    Public Property ICNODE As Decimal
    Public Property II As Decimal
    Public Property IINODE As Decimal
    Public Property SS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).SS_ID
    Public Property WS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).WS_ID
    Public Property ROW_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ROW_ID
    Public Property ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).ID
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
    ''' mWHAT is the private store behind WHAT and is what the setter guard checks.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the CELL_CHANGE_VALUE description, every later assignment is
            ' ignored. For example, after it is set to that description, assigning another
            ' description leaves it unchanged. Before that point, any value is accepted, including
            ' replacing one non-locking value with another.
            If mWHAT <> RnD.Common.Enums.What.CELL_CHANGE_VALUE.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region
#Region "IAuditable implementation"
    ''' <summary>
    ''' History is on by default for every new cell; callers must set this to False to leave a
    ''' change out of history.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The cell is its own auditable entity, so audit code reaching it through IHasAuditableEntity
    ''' reads and writes this same WHAT, TR_SEQ and EV_SEQ.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Each cell links to one spreadsheet row, matching SS_ID, WS_ID and ROW_ID above.
    ''' </summary>
    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetOpRow Implements ISpreadSheetCell(Of RndvSpreadSheetOpRow).RndvSpreadSheetRow
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
