' Links an LCFA_ID to a US value through a two-part key, and exposes the matching RndvUs as an
' overridable navigation property.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvLcFaUs
    Inherits BaseEntity
    Implements IEntity

#Region "Properties"
    <EntityKey(1)>
    Public Property LCFA_ID As Decimal

    <EntityKey(2)>
    Public Property US As Decimal

    Public Overridable Property RndvUs As RndvUs

#End Region

#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
