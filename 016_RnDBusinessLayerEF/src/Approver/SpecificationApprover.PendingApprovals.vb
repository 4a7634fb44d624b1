' Builds the list of approvers still expected to act on one specification version, split into
' individual users and user profiles. The synthesis key read from the specification drives every
' query, and without one the result stays empty. Pending approval rows are joined with user and
' contact data. Profile approval rules give how many approvals each profile still owes. A final
' pass assigns the pending users to the profiles they belong to.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Approver
Partial Public Class SpecificationApprover
    Inherits EntityApprover(Of RndvSp, RndvSpApproval)

    ''' <summary>
    ''' Returns an ApprovalInfo whose two lists are never Nothing, even when nothing is pending.
    ''' </summary>
    Public Shared Function GetPendingApprovals(ByVal aSession As ISession(Of RnDConnection), ByVal aSp As Decimal, ByVal aVersion As Decimal) As ApprovalInfo
        Dim lRet = New ApprovalInfo With {.UsersApproval = New List(Of UserApprovalInfo), .UserProfilesApproval = New List(Of UserProfileApprovalInfo)}

        'Se è stata fatta la sintesi allora si prendono quelli di sintesi
        Dim lSs = (From lSp In aSession.Context.RndvSp Where lSp.SP = aSp AndAlso lSp.SP_VERSION = aVersion Select lSp.SS).SingleOrDefault
        ' A missing specification row or a missing synthesis key both leave lSs empty, so both
        ' lists come back empty.
        If Not lSs.HasValue Then
            Return lRet
        End If
        ' Pending means PASSED is still Undefined. This query keeps only mandatory approvers, and
        ' the next similar query takes the optional ones.
        Dim lSsApprovals = From SpAp In aSession.Context.RndvSpApproval Where SpAp.SP = aSp AndAlso SpAp.SP_VERSION = aVersion AndAlso SpAp.SS = lSs.Value AndAlso SpAp.PASSED = NullableBool.Undefined AndAlso SpAp.MUST_APPROVE

        Dim lUsersApproval = (From SpAp In lSsApprovals Join lUs In aSession.Context.RndvUs
                         Join lC In aSession.Context.RndvContact On lUs.US Equals lC.CONTACT On SpAp.US Equals lUs.US
                         Select New UserApprovalInfo With {.ID = lUs.US, .UserName = lUs.USERNAME, .FirstName = lC.FIRST_NAME, .MiddleName = lC.MIDDLE_NAME, .LastName = lC.LAST_NAME, .Email = lC.PRIMARY_EMAIL, .Title = lC.TITLE}).ToList
        ' Mandatory pending users go straight into the result, so they stay listed even when they
        ' also belong to a profile below.
        lUsersApproval.ForEach(Sub(x) lRet.UsersApproval.Add(x))

        Dim lSsApprovalsAux = From SpAp In aSession.Context.RndvSpApproval Where SpAp.SP = aSp AndAlso SpAp.SP_VERSION = aVersion AndAlso SpAp.SS = lSs.Value AndAlso SpAp.PASSED = NullableBool.Undefined AndAlso Not SpAp.MUST_APPROVE

        Dim lUsersApprovalAux = (From SpAp In lSsApprovalsAux Join lUs In aSession.Context.RndvUs
                         Join lC In aSession.Context.RndvContact On lUs.US Equals lC.CONTACT On SpAp.US Equals lUs.US
                         Select New UserApprovalInfo With {.ID = lUs.US, .UserName = lUs.USERNAME, .FirstName = lC.FIRST_NAME, .MiddleName = lC.MIDDLE_NAME, .LastName = lC.LAST_NAME, .Email = lC.PRIMARY_EMAIL, .Title = lC.TITLE}).ToList

        Dim lUserProfilesApproval = New List(Of UserProfileApprovalInfo)

        ' Only rules that name an approver profile count. Each rule yields one profile entry, or
        ' none when the profile lookup returns Nothing.
        Dim lSsProfilesApprovals = aSession.Context.RndvSpSsApproval.Where(Function(lSpSsAp) lSpSsAp.SP = aSp AndAlso lSpSsAp.SP_VERSION = aVersion AndAlso lSpSsAp.SS = lSs And lSpSsAp.APPROVER_UP IsNot Nothing)

        For Each lSsProfilesApprovalItm In lSsProfilesApprovals.Select(Function(lSpSsAp) New With {.COUNT_UP = lSpSsAp.COUNT_UP, .APPROVER_UP = lSpSsAp.APPROVER_UP}).AsEnumerable
            Dim lProfile = aSession.Context.RndvUp.FindFast(aSession.Context, lSsProfilesApprovalItm.APPROVER_UP.Value, 1)

            If lProfile IsNot Nothing Then
                ' MaxNumber is the number of users linked to this profile version.
                Dim lProfileMaxNumber = aSession.Context.RndvUpUs.Where(Function(x) x.UP = lProfile.UP And x.VERSION = lProfile.VERSION).Count()
                Dim lProfileSpApprovals = aSession.Context.RndvSpApproval.Where(Function(SpAp) SpAp.SP = aSp AndAlso SpAp.SP_VERSION = aVersion AndAlso SpAp.SS = lSs.Value AndAlso SpAp.PASSED = NullableBool.True)
                ' Counts the passed approvals for this synthesis that were given by users linked
                ' to the profile, matching on the profile id alone.
                Dim lProfileApprovals = (From SpAp In lProfileSpApprovals Join UpUs In aSession.Context.RndvUpUs On SpAp.US Equals UpUs.US Where UpUs.UP = lProfile.UP Select SpAp.US).Count()

                ' For example, COUNT_UP 3 with 5 members and 1 passed approval gives Min(3,5)=3,
                ' and then Number 2. With no COUNT_UP, 4 members and 5 passed approvals give
                ' Max(0,4-5)=0.
                Dim lProfileActualApprovals = If(Not lSsProfilesApprovalItm.COUNT_UP.HasValue, lProfileMaxNumber, Math.Min(lSsProfilesApprovalItm.COUNT_UP.Value, lProfileMaxNumber))

                Dim lProfileApprovalsNumber = Math.Max(0D, lProfileActualApprovals - lProfileApprovals)

                Dim lProfileApproval = New UserProfileApprovalInfo With {.ID = lProfile.UP, .Version = lProfile.VERSION, .Description = lProfile.DESCRIPTION, .Number = lProfileApprovalsNumber, .MaxNumber = lProfileMaxNumber, .Users = New List(Of UserApprovalInfo)}

                lUserProfilesApproval.Add(lProfileApproval)
            End If
        Next

        Dim lUserProfilesApprovalDictionary = New Dictionary(Of Decimal, UserProfileApprovalInfo)

        ' Optional and mandatory pending users are handled together in full-name order, so each
        ' profile's Users list ends up sorted by name.
        For Each lAppUser In lUsersApprovalAux.Union(lUsersApproval).OrderBy(Function(x) x.FullName).ToList

            Dim lAppUserNotIn = False

            For Each lUserProfileApproval In lUserProfilesApproval
                ' A user linked to several profiles is added to each of them. The dictionary keeps
                ' each profile once, keyed by its id, and holds only profiles that received at
                ' least one user.
                If aSession.Context.RndvUpUs.FirstOrDefault(Function(x) x.UP = lUserProfileApproval.ID AndAlso x.US = lAppUser.ID) IsNot Nothing Then
                    lAppUserNotIn = True
                    lUserProfileApproval.Users.Add(lAppUser)

                    If Not lUserProfilesApprovalDictionary.ContainsKey(lUserProfileApproval.ID) Then
                        lUserProfilesApprovalDictionary.Add(lUserProfileApproval.ID, lUserProfileApproval)
                    End If
                End If
            Next

            ' Users in no profile are listed on their own. Contains stops a mandatory user already
            ' added above from being added twice.
            If Not lAppUserNotIn AndAlso Not lRet.UsersApproval.Contains(lAppUser) Then
                lRet.UsersApproval.Add(lAppUser)
            End If
        Next

        ' Profiles that owe no more approvals (Number 0) are dropped. Profiles with no pending
        ' member are dropped too, since only dictionary entries are considered.
        lRet.UserProfilesApproval = lUserProfilesApprovalDictionary.Values.Where(Function(x) x.Number.Value > 0).ToList

        Return lRet
    End Function

End Class
End Namespace
