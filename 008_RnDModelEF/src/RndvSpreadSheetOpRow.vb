' Models one row of a spreadsheet worksheet: SS_ID, WS_ID and ID place it, HEIGHT sizes it, and
' navigation collections link it to cell entities of several kinds. Closing ISpreadSheetRow over
' RndvSpreadSheetOpWs pairs the row with that worksheet type, whose RndvSpreadSheetRow collection
' holds rows of this class.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvSpreadSheetOpRow
    Inherits BaseEntity
    Implements IEntity, ISpreadSheetRow(Of RndvSpreadSheetOpWs)

    ''' <summary>
    ''' Starts every cell collection as an empty HashSet, so cells can be added to a new row at once
    ''' instead of failing on Nothing.
    ''' </summary>
    Sub New()
        MyBase.New()
        Me.RndvScIiSpreadSheetCell = New HashSet(Of RndvScIiSpreadSheetCell)
        Me.RndvRqIiSpreadSheetCell = New HashSet(Of RndvRqIiSpreadSheetCell)
        Me.RndvWsIiSpreadSheetCell = New HashSet(Of RndvWsIiSpreadSheetCell)
        Me.RndvPlIiSpreadSheetCell = New HashSet(Of RndvPlIiSpreadSheetCell)
        Me.RndvSpIiSpreadSheetCell = New HashSet(Of RndvSpIiSpreadSheetCell)
        Me.RndvWfIiSpreadSheetCell = New HashSet(Of RndvWfIiSpreadSheetCell)
        Me.RndvScMeCellSpreadSheetCell = New HashSet(Of RndvScMeCellSpreadSheetCell)
    End Sub

    Public Property SS_ID As Decimal Implements ISpreadSheetRow(Of RndvSpreadSheetOpWs).SS_ID
    Public Overloads Property WS_ID As Decimal Implements ISpreadSheetRow(of RndvSpreadSheetOpWs).WS_ID
    Public Property ID As Decimal Implements ISpreadSheetRow(Of RndvSpreadSheetOpWs).ID
    ''' <summary>
    ''' Nullable, so a row with no stored height keeps Nothing rather than zero.
    ''' </summary>
    Public Property HEIGHT As Nullable(Of Decimal) Implements ISpreadSheetRow(Of RndvSpreadSheetOpWs).HEIGHT

    Public overridable Property RndvSpreadSheetWs As RndvSpreadSheetOpWs Implements ISpreadSheetRow(Of RndvSpreadSheetOpWs).RndvSpreadSheetWs

    ''' <summary>
    ''' Overridable, so Entity Framework proxies can override these navigation collections and load
    ''' them lazily.
    ''' </summary>
    Public Overridable Property RndvScIiSpreadSheetCell As ICollection(Of RndvScIiSpreadSheetCell)
    
    Public Overridable Property RndvRqIiSpreadSheetCell As ICollection(Of RndvRqIiSpreadSheetCell)
    
    Public Overridable Property RndvWsIiSpreadSheetCell As ICollection(Of RndvWsIiSpreadSheetCell)
    
    Public Overridable Property RndvPlIiSpreadSheetCell As ICollection(Of RndvPlIiSpreadSheetCell)
    
    Public Overridable Property RndvSpIiSpreadSheetCell As ICollection(Of RndvSpIiSpreadSheetCell)
    

    Public Overridable Property RndvWfIiSpreadSheetCell As ICollection(Of RndvWfIiSpreadSheetCell)
    
    Public Overridable Property RndvScMeCellSpreadSheetCell As ICollection(Of RndvScMeCellSpreadSheetCell)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    
End Class
