' Key-only entity made of PL, IC and ICNODE, ordered 1 to 3 by EntityKey, with no other data;
' ToString defers to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvPlIcPk : Inherits BaseEntity : Implements IEventRules : Implements IEntity

    <EntityKey(1)> Public Property PL As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
