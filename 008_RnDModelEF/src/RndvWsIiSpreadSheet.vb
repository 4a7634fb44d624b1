' Links the row identified by the five-part WS, IC, ICNODE, II, IINODE key to a spreadsheet
' through ID, and exposes both the RndvWsIi row and the RndvSpreadSheetOp record as navigation
' properties. ID and RndvSpreadSheet implement ISpreadSheetEntityLink, so code written against
' that interface can reach the spreadsheet without knowing this class.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWsIiSpreadSheet
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntity
    Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp)


    <EntityKey(1)>
    Public Property WS As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property II As Decimal
    <EntityKey(5)>
    Public Property IINODE As Decimal
    Public Property ID As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID

    Public Overridable Property RndvWsIi As RndvWsIi
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
