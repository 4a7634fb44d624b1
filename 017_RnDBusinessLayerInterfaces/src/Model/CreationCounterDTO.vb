' Carries a counter for an object identified by ID and Version, all three stored as Decimal and
' passed through unchanged. Being value types they read 0 until assigned, so an unset counter
' cannot be told apart from one that is zero.
Imports RnD.Common.Interfaces
Namespace Model
Public Class CreationCounterDTO
    Inherits BaseDTO

    Private _ID As Decimal
    Public Property ID As Decimal
        Get
            Return _ID
        End Get
        Set(value As Decimal)
            _ID = value
        End Set
    End Property

    Private _Version As Decimal
    Public Property Version As Decimal
        Get
            Return _Version
        End Get
        Set(value As Decimal)
            _Version = value
        End Set
    End Property

    Private _Counter As Decimal
    Public Property Counter As Decimal
        Get
            Return _Counter
        End Get
        Set(value As Decimal)
            _Counter = value
        End Set
    End Property

End Class
End Namespace
