' Holds the approval-related statuses of one life cycle version.
Imports RnD.Common

Namespace Utilities
Public Class SpecLifeCycleInfo
    Public Property LifeCycleID As Decimal?
    Public Property LifeCycleVersion As Decimal
    Public Property ApprovedStatus As Decimal?
    Public Property RejectedStatus As Decimal?
    Public Property StatusesBeforeApproved As List(Of Decimal?)

    ''' <summary>
    ''' True only when both status values are set and the pre-approval list has entries; a Nothing
    ''' list makes Any throw ArgumentNullException.
    ''' </summary>
    Public Function HasValues() As Boolean
        If Me.ApprovedStatus Is Nothing Then Return False
        If Me.RejectedStatus Is Nothing Then Return False
        Return Me.StatusesBeforeApproved.Any()
    End Function

End Class
End Namespace
