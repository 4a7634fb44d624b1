' Entity row identified by the pair RSS and PROP, holding a description, a text value and two
' optional decimals, DC and DC_VERSION; its ToString hands formatting to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvRssProp
    Inherits BaseEntity
    Implements IEntity


    <EntityKey(1)>
    Public Property RSS As Decimal
    <EntityKey(2)>
    Public Property PROP As String
    Public Property DESCRIPTION As String
    Public Property VALUE As String
    Public Property DC As Nullable(Of Decimal)
    Public Property DC_VERSION As Nullable(Of Decimal)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
