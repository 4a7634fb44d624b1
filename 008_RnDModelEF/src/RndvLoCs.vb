' Entity keyed by the LO and CS pair, with a nullable SEQ and a RndvCs navigation but no audit
' fields.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Public Class RndvLoCs
    Inherits BaseEntity
    Implements IEntity

#Region "Properties"


    <EntityKey(1)> Public Property LO As Decimal
    <EntityKey(2)> Public Property CS As Decimal
    Public Property SEQ As Decimal?

#End Region

    Public Overridable Property RndvCs As RndvCs


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
