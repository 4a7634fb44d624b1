' Models one spreadsheet cell belonging to an IP and version, holding its location keys, display
' formatting, content and a WHAT classification, together with a companion type that records one
' changed property of such a cell as an old and new text value. The class attributes tie the cell
' to a history table and to that details type, the constructor switches history on, and
' AuditableEntity hands back the cell itself so audit code reads the same instance and its
' EnableHistory flag. Once WHAT holds the Subprocess description, further assignments to it are
' ignored.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvIpHs)), HistoryDetails(GetType(RndvIpIeSpreadSheetCellHsDetails))>
Public Class RndvIpIeSpreadSheetCell
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IAuditable
    Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow)
    Implements IHasAuditableEntity

    Public Sub New()
        ' History is on for every instance built through this constructor; a caller can still turn
        ' it off afterwards through the public EnableHistory setter.
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' The key positions here are 1, 2, 5, 6, 7 and 8. The details row instead numbers all six ids from
    ''' 1 to 6.
    ''' </summary>
    <EntityKey(1)> Public Property IP As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(5)> Public Property SS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).SS_ID
    <EntityKey(6)> Public Property WS_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).WS_ID
    <EntityKey(7)> Public Property ROW_ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ROW_ID
    <EntityKey(8)> Public Property ID As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ID

    ''' <summary>
    ''' Flags such as BOLD, ITALIC, UNDERLINE, ENABLE and WRAP are kept as strings rather than
    ''' Booleans, and the size properties are nullable so a missing size stays distinct from zero.
    ''' </summary>
    Public Property BACKGROUND As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BACKGROUND
    Public Property BOLD As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BOLD
    Public Property BORDER_BOTTOM_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_BOTTOM_SIZE
    Public Property BORDER_BOTTOM_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_BOTTOM_COLOR
    Public Property BORDER_LEFT_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_LEFT_SIZE
    Public Property BORDER_LEFT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_LEFT_COLOR
    Public Property BORDER_TOP_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_TOP_SIZE
    Public Property BORDER_TOP_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_TOP_COLOR
    Public Property BORDER_RIGHT_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_RIGHT_SIZE
    Public Property BORDER_RIGHT_COLOR As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).BORDER_RIGHT_COLOR
    Public Property [COLOR] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).COLOR
    Public Property [EDITOR] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).EDITOR
    Public Property [ENABLE] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ENABLE
    Public Property [FONT] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FONT
    Public Property FONT_SIZE As Decimal? Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FONT_SIZE
    Public Property [FORMAT] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FORMAT
    Public Property [FORMULA] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).FORMULA
    Public Property ITALIC As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).ITALIC
    Public Property [LINK] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).LINK
    Public Property TEXT_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).TEXT_ALIGN
    Public Property UNDERLINE As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).UNDERLINE
    Public Property [VALUE] As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).VALUE
    Public Property VERTICAL_ALIGN As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).VERTICAL_ALIGN
    Public Property WRAP As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).WRAP

    ''' <summary>
    ''' Backing store for WHAT; it starts as Nothing and only the WHAT accessors touch it.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The check looks at the stored value, not the incoming one: setting "A", then the
            ' Subprocess description, then "B" leaves the Subprocess description in place, while
            ' any value, including Nothing, can be stored before that point.
            If mWHAT = RnD.Common.Enums.What.Subprocess.GetDescription Then
                'do nothing
            Else
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).WHAT_DESCRIPTION
    ''' <summary>
    ''' TR_SEQ and EV_SEQ are plain properties, not key parts, and match the same-named sequence
    ''' fields on the details type.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).TR_SEQ
    Public Property EV_SEQ As Decimal Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).EV_SEQ
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me rather than a separate object, so consumers of IHasAuditableEntity audit this
    ''' very cell.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvSpreadSheetRow As RndvSpreadSheetCoRow Implements ISpreadSheetCell(Of RndvSpreadSheetCoRow).RndvSpreadSheetRow

    Public Overrides Function ToString() As String
        ' Formatting is delegated entirely to RnDConnection.GetStringFunction, which receives this
        ' instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Each instance holds one property change of a cell: PROPERTY names the changed member, and
''' OLD_VALUE and NEW_VALUE keep both values as text, so any property type is stored the same way.
''' </summary>
Public Class RndvIpIeSpreadSheetCellHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    <EntityKey(1)> Public Property IP As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property SS_ID As Decimal

    <EntityKey(4)> Public Property WS_ID As Decimal
    <EntityKey(5)> Public Property ROW_ID As Decimal
    <EntityKey(6)> Public Property ID As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
