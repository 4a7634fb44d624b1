' Links an SP item, keyed by SP, SP_VERSION, IC, ICNODE, II and IINODE, to a spreadsheet entry. ID
' and the RndvSpreadSheet navigation are exposed through ISpreadSheetEntityLink(Of
' RndvSpreadSheetOp), so code typed against that interface can follow the link without knowing
' this class.
Imports Microsoft
Imports System.Data.Entity
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Partial Public Class RndvSpIiSpreadSheet
    Inherits BaseEntity
    Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp)

    <EntityKey(1)> Public Property SP() As Decimal
    <EntityKey(2)> Public Property SP_VERSION() As Decimal
    <EntityKey(3)> Public Property IC() As Decimal
    <EntityKey(4)> Public Property ICNODE() As Decimal
    <EntityKey(5)> Public Property II() As Decimal
    <EntityKey(6)> Public Property IINODE() As Decimal
    Public Property ID() As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID

    Public Overridable Property RndvSpIi() As RndvSpIi
    ''' <summary>
    ''' It is typed as RndvSpreadSheetOp to match the interface's type argument, and it is
    ''' Overridable so it can be lazy-loaded through proxies.
    ''' </summary>
    Public Overridable Property RndvSpreadSheet() As RndvSpreadSheetOp Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet

    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
