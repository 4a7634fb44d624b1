' Links an IE version to a PP version and, optionally, to an LY version, with navigation
' properties to the linked RndvIe and RndvLy records.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvIePp
    Inherits BaseEntity
    Implements IEntity

    <EntityKey(1)>
    Public Property IE As Decimal

    <EntityKey(2)>
    Public Property IE_VERSION As Decimal

    Public Property PP As Decimal
    Public Property PP_VERSION As Decimal
    ''' <summary>
    ''' LY and LY_VERSION are nullable, so a row may have no LY link.
    ''' </summary>
    Public Property LY As Decimal?
    Public Property LY_VERSION As Decimal?

    Public Overridable Property RndvIe As RndvIe
    Public Overridable Property RndvLy As RndvLy
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
