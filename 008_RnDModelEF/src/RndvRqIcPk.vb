' Maps a row identified only by its three-part key RQ, IC and ICNODE; it holds no other data, and
' RnDConnection.GetStringFunction builds its text form.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Public Class RndvRqIcPk
    Inherits BaseEntity
    Implements IEntity, IEventRules

#Region "Properties"
    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
