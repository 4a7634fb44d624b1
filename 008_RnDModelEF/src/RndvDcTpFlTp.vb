' Links a DC_TP to an FL_TP value under a two-part key, with a reference to the related RndvFlTp.
Option Explicit On
Option Infer Off
Option Strict On

Public Class RndvDcTpFlTp
    Inherits BaseEntity
    Implements RnD.Common.IEntity

    <Attributes.EntityKey(1)>
    Public Property DC_TP As Decimal
    <Attributes.EntityKey(2)>
    Public Property FL_TP As Decimal

    Public Overridable Property RndvFlTp As RndvFlTp
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
