' Brings the stored approver rows of one specification version into line with an edited approval
' configuration, by adding, updating and removing RndvSpSsApproval entities in the session
' context. UpdateApprovalConfiguration first walks the new configuration status by status. It
' appends missing user and profile approvers with rising sequence numbers and updates profile
' counts. It then walks the old configuration and passes approvers missing from the new one to
' RemoveSpecApproval. Each change sets WHAT and a history description from HistoryManagerObject
' before the entity is added, changed or removed, and no save call is made here.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessLayer.EF.Base.BusinessObject

        Implements ISpecification

#Region "Constants"

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Both lists are grouped by status (SS), and each entry carries its users and user
        ''' profiles. The new list decides what must exist. The old list is only used to find
        ''' approvers that were dropped.
        ''' </summary>
        Private Sub UpdateApprovalConfiguration(ByVal aSpecId As Decimal, ByVal aSpecVersion As Decimal, ByVal aNewSpecApprovals As List(Of BusinessLayer.Interfaces.Model.ApprovalStatusInfo), ByVal aOldSpecApprovals As List(Of BusinessLayer.Interfaces.Model.ApprovalStatusInfo))
            Dim lNumberOfAdded As Integer = 0
            For Each lSpecApproval In aNewSpecApprovals
                Dim lNewSequence As Decimal = Decimal.One
                ' The existing rows for this status are read once, so rows added further down are
                ' not part of this snapshot. Both the user check and the profile check compare
                ' against the database state from before this call.
                Dim lSpecApprovals = Session.Context.RndvSpSsApproval.Where(Function(spSs) spSs.SP = aSpecId AndAlso spSs.SP_VERSION = aSpecVersion AndAlso spSs.SS = lSpecApproval.SS).ToList()
                If lSpecApprovals.Count > 0 Then
                    ' New approvers continue after the highest existing sequence. For example,
                    ' existing SEQ values 1 and 3 give 4, and each row added after that gets 5, 6
                    ' and so on. When the status has no rows yet, numbering starts at 1.
                    lNewSequence = lSpecApprovals.Max(Function(x) x.SEQ) + Decimal.One
                End If

                For Each lUserInfo In lSpecApproval.Users
                    ' Users are matched by APPROVER_US. A user who already has a row for this
                    ' status keeps it untouched, including its sequence.
                    If Not lSpecApprovals.Exists(Function(x) x.APPROVER_US = lUserInfo.ID) Then
                        Dim lNewSpSsApproval As RndvSpSsApproval = New RndvSpSsApproval With {.SP = aSpecId, .SP_VERSION = aSpecVersion, .SS = lSpecApproval.SS, .SEQ = lNewSequence, .APPROVER_US = lUserInfo.ID}
                        lNewSequence += Decimal.One
                        lNewSpSsApproval.WHAT = What.ApprovalConfigurationChanged.ToString
                        Dim lHistoryDictionary As New Dictionary(Of String, Object) From {{APPROVAL_IDENTIFIER, lUserInfo.UserName}, {APPROVAL_STATUSDESCR, lSpecApproval.SS_Description}}
                        lNewSpSsApproval.WHAT_DESCRIPTION = HistoryManagerObject.GetWhatDescription(lNewSpSsApproval, Nothing, Nothing, lHistoryDictionary)
                        Session.Context.RndvSpSsApproval.AddFast(Session.Context, lNewSpSsApproval)
                        lNumberOfAdded += 1
                    End If
                Next

                For Each lUserProfile In lSpecApproval.UserProfiles
                    ' Profiles are matched by APPROVER_UP. A missing profile gets a new row whose
                    ' COUNT_UP is the profile's Number. An existing profile only has its count
                    ' brought up to date.
                    Dim lUserProfileApproval = lSpecApprovals.FirstOrDefault(Function(x) x.APPROVER_UP = lUserProfile.ID)
                    If lUserProfileApproval Is Nothing Then
                        Dim lNewSpSsApproval As RndvSpSsApproval = New RndvSpSsApproval With {.SP = aSpecId, .SP_VERSION = aSpecVersion, .SS = lSpecApproval.SS, .SEQ = lNewSequence, .APPROVER_UP = lUserProfile.ID, .COUNT_UP = lUserProfile.Number}
                        lNewSequence += Decimal.One
                        lNewSpSsApproval.WHAT = What.ApprovalProfileAddedToSpecification.ToString
                        Dim lHistoryDictionary As New Dictionary(Of String, Object) From {{APPROVAL_IDENTIFIER, lUserProfile.Description}, {APPROVAL_STATUSDESCR, lSpecApproval.SS_Description}}
                        lNewSpSsApproval.WHAT_DESCRIPTION = HistoryManagerObject.GetWhatDescription(lNewSpSsApproval, Nothing, Nothing, lHistoryDictionary)
                        Session.Context.RndvSpSsApproval.AddFast(Session.Context, lNewSpSsApproval)
                        lNumberOfAdded += 1
                    Else
                        ' The row changes only when the number differs. Going from 2 to 3 rewrites
                        ' COUNT_UP and logs a configuration change with the new count, while an
                        ' equal number leaves the row and its history fields alone.
                        If Not lUserProfileApproval.COUNT_UP = lUserProfile.Number Then
                            lUserProfileApproval.COUNT_UP = lUserProfile.Number
                            lUserProfileApproval.WHAT = What.ApprovalProfileConfigurationChanged.ToString
                            Dim lHistoryDictionary As New Dictionary(Of String, Object) From {{APPROVAL_IDENTIFIER, lUserProfile.Description}, {APPROVAL_STATUSDESCR, lSpecApproval.SS_Description}, {APPROVAL_COUNT, lUserProfile.Number}}
                            lUserProfileApproval.WHAT_DESCRIPTION = HistoryManagerObject.GetWhatDescription(lUserProfileApproval, Nothing, Nothing, lHistoryDictionary)
                        End If
                    End If
                Next
            Next

            'Update removed one
            For Each lOldApproval In aOldSpecApprovals
                ' Old and new entries are paired by status. If a status is missing from the new
                ' list, every user and profile it had counts as removed.
                Dim lNewSpecApproval = aNewSpecApprovals.FirstOrDefault(Function(x) x.SS = lOldApproval.SS)
                For Each lUserInfo In lOldApproval.Users
                    If (lNewSpecApproval Is Nothing OrElse Not lNewSpecApproval.Users.Exists(Function(x) x.ID = lUserInfo.ID)) Then
                        ' The row is looked up in the context rather than in the earlier snapshot.
                        ' The HasValue test skips profile rows, whose APPROVER_US is empty.
                        Dim lApproval = Session.Context.RndvSpSsApproval.FirstOrDefault(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion AndAlso x.SS = lOldApproval.SS AndAlso x.APPROVER_US.HasValue AndAlso x.APPROVER_US.Value = lUserInfo.ID)
                        If Not lApproval Is Nothing Then
                            RemoveSpecApproval(lApproval, lUserInfo.UserName, lOldApproval.SS_Description)
                        End If
                    End If
                Next

                For Each lUserProfileInfo In lOldApproval.UserProfiles
                    If (lNewSpecApproval Is Nothing OrElse Not lNewSpecApproval.UserProfiles.Exists(Function(x) x.ID = lUserProfileInfo.ID)) Then
                        ' This mirrors the user case, but matches on APPROVER_UP, so only profile
                        ' rows are found.
                        Dim lApproval = Session.Context.RndvSpSsApproval.FirstOrDefault(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion AndAlso x.SS = lOldApproval.SS AndAlso x.APPROVER_UP.HasValue AndAlso x.APPROVER_UP.Value = lUserProfileInfo.ID)
                        If Not lApproval Is Nothing Then
                            RemoveSpecApproval(lApproval, lUserProfileInfo.Description, lOldApproval.SS_Description)
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' WHAT and WHAT_DESCRIPTION are written onto the entity before it is handed to RemoveFast,
        ''' so the removal is described by the approver's identifier and the status description.
        ''' </summary>
        Private Sub RemoveSpecApproval(ByVal aApprovalToDelete As RndvSpSsApproval, ByVal aIdentifier As String, aStatus As String)
            Dim lHistoryDictionary As New Dictionary(Of String, Object) From {{APPROVAL_IDENTIFIER, aIdentifier}, {APPROVAL_STATUSDESCR, aStatus}}
            aApprovalToDelete.WHAT = What.ApprovalRemovedFromSpecification.ToString
            aApprovalToDelete.WHAT_DESCRIPTION = HistoryManagerObject.GetWhatDescription(aApprovalToDelete, Nothing, Nothing, lHistoryDictionary)
            Session.Context.RndvSpSsApproval.RemoveFast(Session.Context, aApprovalToDelete)
        End Sub

#End Region


    End Class
End Namespace
