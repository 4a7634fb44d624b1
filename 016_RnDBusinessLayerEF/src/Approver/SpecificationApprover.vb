' Manages the approval rows of one specification version, identified by SP and SP_VERSION of
' mEntity, through the session's Entity Framework context. FillApprovers writes one row per active
' approver for the target status, and HandleCustomApprovers may first swap that user list through
' a resolved custom function. The status checks and updates read rows through GetEntityApprovals.
' It loads rows from the database and then filters the context's Local cache, so rows added or
' removed in this unit but not yet saved are already taken into account. Most members return False
' or do nothing when the entity has no status SS.
Imports RnD.Model
Imports RnD.Common.Enums
Imports System.Data.Entity
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Approver
Partial Public Class SpecificationApprover
    Inherits EntityApprover(Of RndvSp, RndvSpApproval)
    ''' <summary>
    ''' Shared by all instances; used here only to record failing custom function calls.
    ''' </summary>
    Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SpecificationApprover))

    Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection), aEntity As Global.RnD.Model.EF.RndvSp)
        MyBase.New(aSession, aEntity)
        ' HandleCustomApprovers resolves the custom function by this key.
        mCustomFunctionIdentifier = "CustomSpecificationApprovers"
    End Sub

    ''' <summary>
    ''' Each row written is tagged with aSsTo, the status being entered, not with aSsFrom.
    ''' </summary>
    Public Overrides Sub FillApprovers(aSsFrom As Decimal, aSsTo As Decimal)
        ' get the approvers from base class
        Dim lApprovers = GetApprovers(aSsFrom, aSsTo)

        Dim lSP = mEntity.SP
        Dim lSP_VERSION = mEntity.SP_VERSION

        ' insert into R_D_VARIABLE_SP_APPROVAL
        For Each lApprover In lApprovers

            ' One query per approver: a user ID with no active RndvUs row gets no approval row and
            ' is silently skipped.
            If Session.Context.RndvUs.FirstOrDefault(Function(x) x.US = lApprover.UserID And x.ACTIVE = NullableBool.True) IsNot Nothing Then
                Session.Context.RndvSpApproval.AddFast(Session.Context, New RndvSpApproval With {
                    .SP = lSP,
                    .SP_VERSION = lSP_VERSION,
                    .US = lApprover.UserID,
                    .SS = aSsTo,
                    .MUST_APPROVE = lApprover.MustApprove})
            End If
        Next
    End Sub

    Protected Overrides Function HandleCustomApprovers(lUsers As List(Of IUserCustomApproval), aSsFrom As Decimal, aSsTo As Decimal) As List(Of IUserCustomApproval)
        ' When no custom function is resolved, the list passed in is returned unchanged.
        Dim lCustomFuntion As CustomFunctionTypes.ICustomSpecificationApprovers = CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.ICustomSpecificationApprovers)(mCustomFunctionIdentifier)

        If lCustomFuntion IsNot Nothing Then

            ' This fetch sits outside the Try, so a failure here propagates instead of falling
            ' back to the configured users.
            Dim lSpecification As Global.RnD.Model.ISpecification = Session.CustomizationObjectFactory.API.Specification.GetSpecification(mEntity.SP, mEntity.SP_VERSION)

            Try
                ' Start capture custom function execution time
                Using lMeasurement As New Utilities.CustomCodeStopwatchScope(Session, lCustomFuntion)
                    lUsers = lCustomFuntion.Execute(lSpecification, aSsFrom, aSsTo, lUsers)
                End Using
            Catch ex As Exception
                ' lUsers still holds the input list at this point, so approval carries on with the
                ' configured approvers after the error is logged.
                Dim lMsg = String.Format("Custom function invocation 'CustomSpecificationApprovers' of type '{0}' for Specification '{1}' with Version '{2}' from status '{3}' to '{4}' failed! Using configured list of approver users.", "ICustomSpecificationApprovers", mEntity.SP, mEntity.SP_VERSION, aSsFrom, aSsTo)
                Log.Error(lMsg, ex)
            End Try

        End If

        Return lUsers
    End Function

    Public Overrides Sub FillLastStatusChange()
        ' The row is looked up by its key in the context; when it is not found, no date is set.
        Dim lSpecification = Session.Context.RndvSp.FindFast(Session.Context, mEntity.SP, mEntity.SP_VERSION)
        If lSpecification IsNot Nothing Then
            lSpecification.LAST_STATUS_CHANGE = TimeZone.ClientTimeZoneNow()
        End If

    End Sub
    Public Overrides Sub FillEffectiveTill()

        Dim lSpAggr = Session.Context.RndvSp.FindFast(Session.Context, mEntity.SP, mEntity.SP_VERSION)

        If lSpAggr IsNot Nothing Then
            lSpAggr.EFFECTIVE_TILL = TimeZone.ClientTimeZoneNow()
        End If

    End Sub
    Public Overrides Sub FillEffectiveFrom()

        Dim lSpAggr = Session.Context.RndvSp.FindFast(Session.Context, mEntity.SP, mEntity.SP_VERSION)

        If lSpAggr IsNot Nothing Then
            lSpAggr.EFFECTIVE_FROM = TimeZone.ClientTimeZoneNow()
        End If

    End Sub
    ''' <summary>
    ''' The approval rows of the specification version in its current status, those added in
    ''' this unit included.
    ''' </summary>
    Private Function GetEntityApprovals() As List(Of RndvSpApproval)
        Dim lSP = mEntity.SP
        Dim lSP_VERSION = mEntity.SP_VERSION
        ' Load brings every approval row of the version, for all statuses, into the context.
        ' Querying Local then includes unsaved added rows and leaves out rows already marked for
        ' removal.
        Session.Context.RndvSpApproval.Where(Function(x) x.SP = lSP AndAlso x.SP_VERSION = lSP_VERSION).Load()
        Return Session.Context.RndvSpApproval.Local.Where(AddressOf MatchesEntity).ToList()
    End Function

    Public Overrides Function IsPendingApproval() As Boolean
        If Not mEntity.SS.HasValue Then Return False
        ' True as soon as any selected row is still unapproved according to
        ' IsSpecificationUnapproved.
        Return GetEntityApprovals().Any(AddressOf IsSpecificationUnapproved)
    End Function

    ''' <summary>
    ''' The user's row of the current status gets PASSED and the approval date. False when the
    ''' user is no approver of this status.
    ''' </summary>
    Public Overrides Function SetPassedProperty(aUser As RndvUs, aPassed As Boolean, Optional aUserName As String = Nothing) As Boolean
        If aUser Is Nothing OrElse Not mEntity.SS.HasValue Then Return False
        ' Only the first matching row is updated if the user appears more than once.
        Dim lApproval = GetEntityApprovals().FirstOrDefault(Function(x) x.US = aUser.US)
        If lApproval Is Nothing Then Return False
        lApproval.PASSED = If(aPassed, NullableBool.True, NullableBool.False)
        lApproval.APPROVAL_DATE = TimeZone.ClientTimeZoneNow()
        Return True
    End Function

    ''' <summary>
    ''' Every must-approve user has passed, and each approver profile of the status has as many
    ''' passes as it asks (COUNT_UP, at most its member count; every member when empty).
    ''' </summary>
    Public Overrides Function HasEverybodyApproved() As Boolean
        If Not mEntity.SS.HasValue Then Return False
        Dim lApprovals = GetEntityApprovals()
        ' Must-approve rows are checked first; one pending row is enough to answer False without
        ' querying profiles.
        If lApprovals.Any(Function(x) MustApproveForEntity(x) AndAlso x.PASSED <> NullableBool.True) Then Return False

        Dim lSP = mEntity.SP
        Dim lSP_VERSION = mEntity.SP_VERSION
        Dim lSS = mEntity.SS.Value
        ' Profile rows without APPROVER_UP are excluded by the query, so they never block
        ' completion.
        Dim lProfiles = Session.Context.RndvSpSsApproval.Where(Function(x) x.SP = lSP AndAlso x.SP_VERSION = lSP_VERSION AndAlso x.SS = lSS AndAlso x.APPROVER_UP IsNot Nothing).ToList()
        For Each lProfile In lProfiles
            Dim lUp = lProfile.APPROVER_UP.Value
            ' Distinct makes a user listed twice in a profile count once toward its member count.
            Dim lMembers = Session.Context.RndvUpUs.Where(Function(x) x.UP = lUp).Select(Function(x) x.US).Distinct().ToList()
            ' With 3 members, COUNT_UP 2 requires 2 passes, COUNT_UP 5 is capped at 3, and no
            ' COUNT_UP requires all 3. A profile with no members requires 0 and always passes.
            Dim lRequired = If(lProfile.COUNT_UP.HasValue, Math.Min(lProfile.COUNT_UP.Value, lMembers.Count), lMembers.Count)
            ' A passed user who belongs to several profiles counts toward each of them.
            Dim lPassed = lApprovals.Where(Function(x) x.PASSED = NullableBool.True AndAlso lMembers.Contains(x.US)).Count()
            If lPassed < lRequired Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Ends the approval of the current status: on rejection the rows not yet passed are marked
    ''' not passed, else they are removed. Passed rows stay.
    ''' </summary>
    Public Overrides Sub ClearApproval(Optional aIsRejected As Boolean = False)
        If Not mEntity.SS.HasValue Then Return
        ' ToList takes a snapshot first, so removing rows from the set does not disturb the loop.
        For Each lApproval In GetEntityApprovals().Where(AddressOf IsSpecificationUnapproved).ToList()
            If aIsRejected Then
                lApproval.PASSED = NullableBool.False
                lApproval.APPROVAL_DATE = TimeZone.ClientTimeZoneNow()
            Else
                ' Removed rows vanish from Local, so later IsPendingApproval calls in this unit no
                ' longer see them.
                Session.Context.RndvSpApproval.RemoveFast(Session.Context, lApproval)
            End If
        Next
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' mTimeZone is cleared only after the base class has finished disposing.
        mTimeZone = Nothing
    End Sub
End Class
End Namespace
