' Link row tying an RndvPlIi record to an RndvSpreadSheetOp through a six-part key: the five PL,
' IC, ICNODE, II and IINODE parts plus ID. Implementing ISpreadSheetEntityLink lets code typed on
' that interface reach ID and the linked spreadsheet without knowing this class.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvPlIiSpreadSheet : Inherits BaseEntity : Implements IEventRules : Implements IEntity
    Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp)

    <RnD.Model.EF.Attributes.EntityKey(1)> Public Property PL As Decimal
    <RnD.Model.EF.Attributes.EntityKey(2)> Public Property IC As Decimal
    <RnD.Model.EF.Attributes.EntityKey(3)> Public Property ICNODE As Decimal
    <RnD.Model.EF.Attributes.EntityKey(4)> Public Property II As Decimal
    <RnD.Model.EF.Attributes.EntityKey(5)> Public Property IINODE As Decimal
    ''' <summary>
    ''' ID is both the sixth key part and the interface's ID member, so changing it changes the
    ''' row's identity.
    ''' </summary>
    <RnD.Model.EF.Attributes.EntityKey(6)> Public Property ID As Decimal Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).ID

    Public Overridable Property RndvPlIi As RndvPlIi
    Public Overridable Property RndvSpreadSheet As RndvSpreadSheetOp Implements ISpreadSheetEntityLink(Of RndvSpreadSheetOp).RndvSpreadSheet
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
