' Entity whose composite key is WF, IC and ICNODE in that order; it carries no other data and no
' audit members.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvWfIcPk
    Inherits BaseEntity
    Implements IEventRules, IEntity

    <EntityKey(1)>
    Public Property WF As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
