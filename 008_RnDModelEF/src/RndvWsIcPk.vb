' Entity with a three-part key of WS, IC and ICNODE, ordered by the EntityKey attributes; ToString
' delegates to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvWsIcPk
    Inherits BaseEntity
    Implements Common.Interfaces.IEventRules
    Implements IEntity

    <EntityKey(1)>
    Public Property WS As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
