Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Approver
Partial Public Class SpecificationApprover

    ''' <summary>
    ''' The users that passed their approval of a specification version, per status (020's
    ''' Specification.GetUsersThatApprovedSpec).
    ''' </summary>
    Public Shared Function GetUsersThatApproved(ByVal aSession As ISession(Of RnDConnection), ByVal aSp As Decimal, ByVal aVersion As Decimal) As IEnumerable(Of UserStatusApproval)
        ' SP and version are filtered in the query, while the PASSED test runs in memory after the
        ' first ToList.
        Dim lPassed = aSession.Context.RndvSpApproval.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aVersion).ToList().Where(Function(x) x.PASSED = NullableBool.Yes).ToList()
        Dim lResult As New List(Of UserStatusApproval)
        ' Produces one entry per status that has at least one passed row; a version with none
        ' gives an empty list. For example, rows (SS 2, US a), (SS 2, US b) and (SS 5, US a) give
        ' status 2 with users a and b, and status 5 with user a.
        For Each lStatus In lPassed.GroupBy(Function(x) x.SS)
            Dim lSs = lStatus.Key
            Dim lUserIds = lStatus.Select(Function(x) x.US).ToList()
            ' The description comes from a separate query per status and is Nothing when no status
            ' row matches. Users come from an inner join with contacts, so a user without a
            ' matching contact row is left out.
            lResult.Add(New UserStatusApproval With {
                .SS = lSs,
                .SS_Description = aSession.Context.RndvSs.Where(Function(x) x.SS = lSs).Select(Function(x) x.DESCRIPTION).FirstOrDefault(),
                .Users = (From lUs In aSession.Context.RndvUs Join lC In aSession.Context.RndvContact On lUs.US Equals lC.CONTACT
                          Where lUserIds.Contains(lUs.US)
                          Select New UserApprovalInfo With {.ID = lUs.US, .UserName = lUs.USERNAME, .FirstName = lC.FIRST_NAME, .MiddleName = lC.MIDDLE_NAME, .LastName = lC.LAST_NAME, .Email = lC.PRIMARY_EMAIL, .Title = lC.TITLE}).ToList()})
        Next
        Return lResult
    End Function

End Class
End Namespace
