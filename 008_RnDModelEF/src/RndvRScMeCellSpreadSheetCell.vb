' Maps one spreadsheet cell record to an entity with a composite key and plain style, editor and
' value columns, shared through the BaseEntity and IEntity contracts. The numbers in the EntityKey
' attributes give each key part its position. The remaining properties hold the cell's formatting
' and content. ToString passes the whole object to a shared connection helper.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Partial Public Class RndvRScMeCellSpreadSheetCell
    Inherits BaseEntity
    Implements IEntity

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

    ''' <summary>
    ''' ME is in brackets because it is a Visual Basic keyword; the brackets are not part of the
    ''' property name.
    ''' </summary>
    <EntityKey(6)>
    Public Property [ME] As Decimal

    <EntityKey(7)>
    Public Property MENODE As Decimal

    <EntityKey(8)>
    Public Property SS_ID As Decimal

    <EntityKey(9)>
    Public Property WS_ID As Decimal

    <EntityKey(10)>
    Public Property ROW_ID As Decimal

    <EntityKey(11)>
    Public Property ID As Decimal

    Public Property BACKGROUND As String
    Public Property BOLD As String
    ''' <summary>
    ''' The size columns are nullable, so Nothing means no value was set rather than zero.
    ''' </summary>
    Public Property BORDER_BOTTOM_SIZE As Decimal?
    Public Property BORDER_BOTTOM_COLOR As String
    Public Property BORDER_LEFT_SIZE As Decimal?
    Public Property BORDER_LEFT_COLOR As String
    Public Property BORDER_TOP_SIZE As Decimal?
    Public Property BORDER_TOP_COLOR As String
    Public Property BORDER_RIGHT_SIZE As Decimal?
    Public Property BORDER_RIGHT_COLOR As String
    Public Property COLOR As String
    Public Property EDITOR As String
    Public Property ENABLE As String
    Public Property FONT As String
    Public Property FONT_SIZE As Decimal?
    Public Property FORMAT As String
    Public Property FORMULA As String
    Public Property ITALIC As String
    Public Property LINK As String
    Public Property TEXT_ALIGN As String
    Public Property UNDERLINE As String
    Public Property VALUE As String
    Public Property VALUE_F As Double?
    Public Property VALUE_R As Double?
    Public Property VERTICAL_ALIGN As String
    Public Property WRAP As String


    ''' <summary>
    ''' REANALYSIS is also a key part, even though it is declared after the data columns.
    ''' </summary>
    <EntityKey(38)>
    Public Property REANALYSIS As Decimal


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
