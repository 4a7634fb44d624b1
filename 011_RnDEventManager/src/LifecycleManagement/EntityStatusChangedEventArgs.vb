' Immutable pair of the previous and current status values that is sent with a status-change
' notification. Both values are fixed at construction and exposed read-only.
Namespace LifecycleManagement
Public Class EntityStatusChangedEventArgs
    Inherits EventArgs

    Private ReadOnly mPreviousStatus As Decimal
    Private ReadOnly mCurrentStatus As Decimal

    Public Sub New(aPreviousStatus As Decimal, aCurrentStatus As Decimal)
        MyBase.New()
        mCurrentStatus = aCurrentStatus
        mPreviousStatus = aPreviousStatus
    End Sub

    Public ReadOnly Property PreviousStatus As Decimal
        Get
            Return mPreviousStatus
        End Get
    End Property

    Public ReadOnly Property CurrentStatus As Decimal
        Get
            Return mCurrentStatus
        End Get
    End Property
End Class
End Namespace
