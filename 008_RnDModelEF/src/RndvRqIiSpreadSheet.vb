' Maps a row keyed by RQ, IC, ICNODE, II and IINODE that ties an RndvRqIi record to an
' RndvSpreadSheetOp. The spreadsheet side is exposed through ISpreadSheetEntityLink(Of
' RndvSpreadSheetOp).
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRqIiSpreadSheet
    Inherits BaseEntity
    Implements IEntity, IEventRules, ISpreadSheetEntityLink(Of RndvSpreadSheetOp)

#Region "Properties"
    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    <EntityKey(4)>
    Public Property II As Decimal

    <EntityKey(5)>
    Public Property IINODE As Decimal
    ''' <summary>
    ''' ID is not a key part; it is the link value exposed through the interface together with the
    ''' RndvSpreadSheet navigation property.
    ''' </summary>
    Public Property ID As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID
    Public Overridable Property RndvRqIi As RndvRqIi
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
