' Links one keyed RndvIpIe row to a RndvSpreadSheetCo spreadsheet, with navigation properties to
' both ends, and hands ToString to RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Partial Public Class RndvIpIeSpreadSheet
    Inherits BaseEntity
    Implements IEntity,
               ISpreadSheetEntityLink(Of RndvSpreadSheetCo)


    <EntityKey(1)>
    Public Property IP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IE As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    ''' <summary>
    ''' ID sits outside the four-part key and is the value the ISpreadSheetEntityLink contract
    ''' exposes alongside the spreadsheet itself.
    ''' </summary>
    Public Property ID As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetCo).ID

    Public Overridable Property RndvIpIe As RndvIpIe
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetCo Implements ISpreadSheetEntityLink(Of RndvSpreadSheetCo).RndvSpreadSheet


    Public Overrides Function ToString() As String
        Return [RnDConnection].GetStringFunction(Me)
    End Function
End Class
