' Key-only entity that extends the PL, IC and ICNODE key with II and IINODE, giving five parts
' ordered by EntityKey and no other data; ToString defers to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvPlIiPk : Inherits BaseEntity : Implements IEventRules : Implements IEntity

    <EntityKey(1)> Public Property PL As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property II As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
