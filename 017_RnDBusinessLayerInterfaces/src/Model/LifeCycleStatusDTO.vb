' Extends StatusTypeDTO with where a status sits in a life cycle: which life cycle and version it
' belongs to, its X/Y position, its init and overdue actions, and a maximum delay with unit.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Interfaces

Namespace Model
    Public Class LifeCycleStatusDTO : Inherits StatusTypeDTO

        <Required, MaxRangeDecimal(12, 0)> Public Property LifeCycleId As Decimal
        <Required, MaxRangeDecimal(12, 4)> Public Property LifeCycleVersion As Decimal
        Public Property PositionX As Decimal?
        Public Property PositionY As Decimal?
        Public Property InitAction As String
        Public Property OverdueAction As String
        Public Property MaximumDelay As Decimal?
        Public Property MaximumDelayUnit As String

    End Class
End Namespace
