' Reads lifecycle statuses from the session's database context and returns them as StatusDTO
' objects. For a task type, the distinct non-null status ids used by one table are collected, then
' each id is looked up and mapped, with modify rights taken from the user's access rights.
' GetHeaders projects every status row in order of description, and GetAll applies OData query
' options on top of that query. Approval statuses come from joining active lifecycles to their
' sign-off transitions and taking each transition's source status. All work goes through the
' Session given at construction, using its Context, Task and User.
Imports System.Data.Entity
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace LifeCycle
  Public Class Statuses
    Inherits Base.SessionObject
    Implements IStatuses

    ''' <summary>
    ''' Friend, so only code in the same assembly can create an instance. The session passed here
    ''' supplies the context, task and user that every method reads.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

#Region "Methods"
    Public Function GetPossibleStatuses() As IQueryable(Of StatusDTO) Implements IStatuses.GetPossibleStatuses
      ' The result depends on the task type of the session's current task, so that task must be
      ' set before calling.
      Return GetPossibleStatusesByTaskType(Session.Task.TaskType)
    End Function

    Public Function GetPossibleStatusesByTaskType(aTaskType As String) As IQueryable(Of StatusDTO) Implements IStatuses.GetPossibleStatusesByTaskType
      Dim lReturnValue As IQueryable(Of StatusDTO)
      ' The task type must match one of these strings exactly. Each one picks the table whose
      ' status column is read.
      Select Case aTaskType
        Case "dclist"
          ' Each branch takes the SS column, removes duplicates and drops nulls. For example, SS
          ' values 3, 3, Nothing and 5 give the ids 3 and 5. The query only runs when GetStatuses
          ' enumerates it.
          lReturnValue = GetStatuses(Session.Context.RndvDc.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "melist"
          lReturnValue = GetStatuses(Session.Context.RndvScMe.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "rqcreate"
          lReturnValue = GetStatuses(Session.Context.RndvRt.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "rqlist"
          lReturnValue = GetStatuses(Session.Context.RndvRq.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "wslist"
          lReturnValue = GetStatuses(Session.Context.RndvWs.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "sccreate"
          lReturnValue = GetStatuses(Session.Context.RndvSt.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "sclist"
          lReturnValue = GetStatuses(Session.Context.RndvSc.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "sdlist"
          lReturnValue = GetStatuses(Session.Context.RndvSd.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "chlist"
          lReturnValue = GetStatuses(Session.Context.RndvCh.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "eqlist"
          lReturnValue = GetStatuses(Session.Context.RndvEq.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "speclist"
          lReturnValue = GetStatuses(Session.Context.RndvSp.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case "framelist"
          lReturnValue = GetStatuses(Session.Context.RndvFr.Select(Function(dc) New With {.StatusId = dc.SS}).Distinct().Where(Function(x) x.StatusId.HasValue).Select(Function(x) x.StatusId.Value))
        Case Else
          ' Any other task type stops here with a translated message that includes the task type.
          Throw New BusinessException(String.Format(GetTranslatedException("GetPossbileStatusesFailed"), aTaskType))
      End Select
      Return lReturnValue
    End Function

    Public Function GetStatuses(aStatusIds As IEnumerable(Of Decimal)) As IQueryable(Of StatusDTO)
      Dim lReturnValue As New List(Of StatusDTO)()

      ' Enumerating the ids runs the database query, and each id is then looked up on its own. Ids
      ' that have no status row are skipped, not reported.
      For Each lStatus As RndvSs In aStatusIds.Select(Function(aStatusId) Session.Context.RndvSs.FindFast(Session.Context, aStatusId))
        If lStatus Is Nothing Then
          Continue For
        End If
        Dim lNewStatus As New StatusDTO()
        CustomMapper.Map(lStatus, lNewStatus)
        ' The same functional access right, edit allowed on the statuses tab of the life cycle
        ' feature, decides AllowModify for every status in the result.
        lNewStatus.AllowModify = If(Session.User.FAR.UserHasFar(FunctionalAccessRights.APPLIC.LIFE_CYCLE, FunctionalAccessRights.FEATURE.TAB_STATUSES, FunctionalAccessRights.TOPIC.EDIT_ALLOWED), AllowModify.Yes, AllowModify.No)
        lReturnValue.Add(lNewStatus)
      Next

      ' The results are already in memory, so any operators added to this queryable run in memory,
      ' not in the database.
      Return lReturnValue.AsQueryable()
    End Function

    Public Function GetHeaders() As IQueryable(Of StatusDTO) Implements IStatuses.GetHeaders
      ' Nothing runs here; the query is built and left for the caller to execute. Active and
      ' AllowModify are always set to True and Yes. The row's own ACTIVE and ALLOW_MODIFY values
      ' go into SsActive and SsAllowModify instead.
      Return (From ss In Session.Context.RndvSs
              Order By ss.DESCRIPTION
              Select New StatusDTO With
                  {
                        .Active = NullableBool.True,
                        .AllowModify = AllowModify.Yes,
                        .Color = ss.COLOR,
                        .Description = ss.DESCRIPTION,
                        .Name = ss.NAME,
                        .ShortDescription = ss.SS_DESC,
                        .Shortchut = ss.SHORTCUT,
                        .ID = ss.SS,
                        .StatusClass = ss.SS_CLASS,
                        .SsStyle1 = ss.SS_STYLE1,
                        .SsStyle2 = ss.SS_STYLE2,
                        .LogHistory = ss.LOG_HS,
                        .SsActive = ss.ACTIVE,
                        .SsAllowModify = ss.ALLOW_MODIFY,
                        .Approved = ss.APPROVED,
                        .Historic = ss.HISTORIC,
                        .Rejected = ss.REJECTED,
                        .ObjectType = ObjectType.Status,
                        .UNIQUE_ID = ss.UNIQUE_ID
                  })
    End Function

    Public Function GetAll(aDataQueryOptions As ODataQueryOptions(Of StatusDTO)) As IQueryable(Of StatusDTO) Implements IStatuses.GetAll
      ' The OData filter and paging are composed onto the ordered header query, so they run in the
      ' database. AsNoTracking stops the context from tracking the returned rows.
      Return DirectCast(aDataQueryOptions.ApplyTo(GetHeaders()).AsNoTracking().AsQueryable(), IQueryable(Of StatusDTO))
    End Function

    Public Function GetStatusesForApproval() As List(Of BaseStatusDTO) Implements IStatuses.GetStatusesForApproval
      ' Transitions match a lifecycle on both LC and VERSION. Distinct removes repeats when one
      ' status is the source of several sign-off transitions. The sort by description happens in
      ' memory, after the first ToList.
      Return (From lc In Session.Context.RndvLc
              Where lc.ACTIVE = NullableBool.True
              Join lctr In Session.Context.RndvLcTr On lc.LC Equals lctr.LC And lc.VERSION Equals lctr.VERSION
              Where lctr.SIGNOFF_REQUIRED = NullableBool.True
              Join ss In Session.Context.RndvSs On lctr.SS_FROM Equals ss.SS
              Select New BaseStatusDTO With
                  {
                        .ID = ss.SS,
                        .Description = ss.DESCRIPTION,
                        .SsStyle1 = ss.SS_STYLE1
                  }).Distinct().ToList().OrderBy(Function(x) x.Description).ToList()
    End Function
#End Region

  End Class
End Namespace
