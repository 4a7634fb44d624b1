' Entity whose five-part key extends the WS, IC, ICNODE triple with II and IINODE, in the order
' given by EntityKey. It carries no other data, and ToString delegates to
' RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvWsIiPk
    Inherits BaseEntity
    Implements Common.Interfaces.IEventRules
    Implements IEntity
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

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
