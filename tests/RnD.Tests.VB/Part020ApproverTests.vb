Imports RnD.Belmebex.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports Xunit

Public Class Part020ApproverTests

    Private Shared Function Status(aSs As Decimal, ParamArray aUserIds As Decimal()) As ApprovalStatusInfo
        Return New ApprovalStatusInfo With {.SS = aSs, .UserProfiles = New List(Of UserProfileInfo),
                                            .Users = aUserIds.Select(Function(x) New UserInfo With {.ID = x, .SEQ = 1}).ToList}
    End Function

    ''' <summary>
    ''' A specification type's approvers are saved only when they changed: steps pair by status, so
    ''' a new order alone is no change, while another approver in a step is one.
    ''' </summary>
    <Fact>
    Public Sub ApprovalsChangeWhenAStepsApproversChangeNotWhenStepsAreReordered()
        Dim lOld = New List(Of ApprovalStatusInfo) From {Status(1, 10), Status(2, 20)}

        Assert.False(SpecApproverUtils.ApprovalsListChanged(New List(Of ApprovalStatusInfo) From {Status(2, 20), Status(1, 10)}, lOld))
        Assert.True(SpecApproverUtils.ApprovalsListChanged(New List(Of ApprovalStatusInfo) From {Status(1, 10), Status(2, 21)}, lOld))
    End Sub

End Class
