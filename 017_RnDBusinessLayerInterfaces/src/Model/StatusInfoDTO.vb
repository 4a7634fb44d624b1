' Describes one lifecycle status transition: lifecycle and version, from and to status, order, and
' a manual-only flag.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class StatusInfoDTO
        Inherits BaseDTO

        Public Property LifeCycleID As Decimal?
        Public Property LifeCycleVersion As Decimal?
        Public Property StatusFrom As Decimal?
        Public Property StatusTo As Decimal?
        ''' <summary>
        ''' Non-nullable, so an unset order reads as 0.
        ''' </summary>
        Public Property TransitionOrder As Decimal
        Public Property TransitionOnlyManual As NullableBool

    End Class
End Namespace
