' Tracks approval of an entity: fill approvers and status dates, record a pass or fail per RndvUs
' user, then ask whether everybody approved or approval is pending, or clear it.
Imports RnD.Model.EF

Namespace Approver
Public Interface IEntityApprover

    Sub FillApprovers(aSsFrom As Decimal, aSsTo As Decimal)

    Sub FillLastStatusChange()

    Sub FillEffectiveTill()

    Sub FillEffectiveFrom()

    Function HasEverybodyApproved() As Boolean

    Function SetPassedProperty(aUser As RndvUs, aPassed As Boolean, Optional aUserName As String = Nothing) As Boolean

    Sub ClearApproval(Optional aIsRejected As Boolean = False)

    Function IsPendingApproval() As Boolean

    ''' <summary>
    ''' Dispose is a plain member here and the interface does not inherit IDisposable, so a Using
    ''' block cannot take it.
    ''' </summary>
    Sub Dispose()

End Interface
End Namespace
