' Definition row keyed by RP, VERSION, the string RP_TP and SEQ, with a VISIBLE value held as a
' string and an overridable navigation property to its RndvRpTp.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Public Class RndvRpDef
    Inherits Model.EF.BaseEntity
    Implements IEntity

    <Attributes.EntityKey(1)> Public Property RP As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal
    <Attributes.EntityKey(3)> Public Property RP_TP As String
    <Attributes.EntityKey(4)> Public Property SEQ As Decimal
    Public Property VISIBLE As String

    Public Overridable Property RndvRpTp As RndvRpTp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
