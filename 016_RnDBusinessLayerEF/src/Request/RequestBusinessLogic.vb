' Manages the links between a request and its specifications, samples and child requests. Removing
' a specification first checks that the request exists and that the caller is authorized, then
' deletes the link row, writes a history entry and raises an event. The assign helpers add link
' rows to the loaded request's collections and report duplicates and other rejected items in the
' response instead of failing. GetAll loads every child request on a shared task factory and waits
' for all of them before building its list.
Imports System.Transactions
Imports DistributedLock
Imports RnD.BusinessLayer.Interfaces.Model.Search.Request
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Common.Enums.Search
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Customizations.Interfaces
Imports RnD.Messages.Client.Messages
Imports RnD.Messages.Client.Messages.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request
    Partial Friend Class Request
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements IRequest

        Public Sub RemoveAssignedSpecification(ByVal parentId As Decimal,
                                               ByVal childIdToRemove As Decimal,
                                               ByVal childVersionToRemove As Decimal,
                                               ByVal aChildDescription As String) Implements IRequest.RemoveAssignedSpecification
            Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, parentId)
            If lRequest Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("RequestNotFound"), parentId))
            End If

            ' Authorization is checked only after the request is found, so an unknown id gives the
            ' not-found message rather than an authorization message.
            Dim lAuthorization = Session.Authorizer.GetRequestAuthorization(parentId)
            If Not lAuthorization.IsAuthorized Then
                Throw New BusinessException(lAuthorization.AuthorizationResultMessage)
            End If

            Dim lSpecifications = Session.Context.RndvRqSp.Where(Function(x) x.SP = childIdToRemove AndAlso x.RQ = parentId)
            ' If the requested version is linked, that exact row is removed. Otherwise the row
            ' stored with version -1 for this specification is removed. For example, if only
            ' version -1 is linked and the caller asks for version 3, the else branch runs.
            If lSpecifications.Select(Function(x) x.SP_VERSION).ToList().Contains(childVersionToRemove) Then
                Dim lRecordToRemove = Session.Context.RndvRqSp.FindFast(Session.Context, parentId, childIdToRemove, childVersionToRemove)
                Session.Context.RndvRqSp.RemoveFast(Session.Context, lRecordToRemove)
            Else
                Dim lRecordToRemove = Session.Context.RndvRqSp.FindFast(Session.Context, parentId, childIdToRemove, -1)
                Session.Context.RndvRqSp.RemoveFast(Session.Context, lRecordToRemove)
            End If

            Dim lWhat As What = What.RemoveAssignedSpecification
            ' The description is a format template; it is filled with the word "Specification" and
            ' the caller's child description.
            Dim lDescription As String = HistoryManagerObject.GetWhatDescription(lRequest, lWhat.ToString(), Nothing, Nothing)
            HistoryObject.AddHistoryToEntity(lRequest, lWhat.GetDescription(), String.Format(lDescription, "Specification", aChildDescription), lWhat.ToString())

            ' The event carries the removed specification id under the key "RQ".
            InsertEvent(lRequest, EventType.RemoveAssignedRequestSpecification, New CustomKeyValuePair(Of String, Object)("RQ", childIdToRemove))
        End Sub

        ''' <summary>
        ''' A missing sample throws and stops the loop, and samples already added in earlier
        ''' iterations stay added. A sample that is already linked only adds an error, and the loop
        ''' goes on. The request aId is used without a null check, so it must exist.
        ''' </summary>
        Private Function AssignSampleToRequest(ByVal aId As Decimal, ByVal aObjects As List(Of GenericDTOKeys)) As RnD.BusinessLayer.Interfaces.Model.AssignObjectToRequestResponseDTO
            Dim lResult As New RnD.BusinessLayer.Interfaces.Model.AssignObjectToRequestResponseDTO
            Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aId)

            For Each lSampleToAssign In aObjects
                Dim lSample = Session.Context.RndvSc.FindFast(Session.Context, lSampleToAssign.ID)
                If lSample Is Nothing Then
                    Throw New BusinessException(String.Format(GetTranslatedException("SampleWithIdNotFound"), lSampleToAssign.ID))
                End If

                If lRequest.RndvRqSc.Any(Function(x) x.SC = lSampleToAssign.ID) Then
                    lResult.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedTwice"), lSample.SC_VALUE))
                Else
                    ' The new SEQ is one above the current maximum, or 0 when the list is empty.
                    ' For existing SEQ values 0, 1 and 4 the new link gets 5. Links added earlier
                    ' in this loop count toward the maximum, so several new samples get
                    ' consecutive numbers.
                    lRequest.RndvRqSc.Add(New RndvRqSc() With {.RQ = aId, .SC = lSampleToAssign.ID, .SEQ = If(lRequest.RndvRqSc.Count > 0, lRequest.RndvRqSc.Max(Function(x) x.SEQ) + System.Decimal.One, System.Decimal.Zero)})
                    lResult.AssignedItems.Add(lSample.SC_VALUE)
                End If
            Next

            Return lResult
        End Function

        Private Function AssignRequestToRequest(ByVal aId As Decimal, ByVal aObjects As List(Of GenericDTOKeys)) As BusinessLayer.Interfaces.Model.AssignObjectToRequestResponseDTO
            Dim lResult As New BusinessLayer.Interfaces.Model.AssignObjectToRequestResponseDTO
            Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aId)
            ' Check that all selected requests exist.

            For Each lRequestToAssign In aObjects
                Dim lChildRequest = Session.Context.RndvRq.FindFast(Session.Context, lRequestToAssign.ID)
                If lChildRequest Is Nothing Then
                    Throw New BusinessException(String.Format(GetTranslatedException("RequestWithIdNotFound"), lRequestToAssign.ID))
                End If

                ' The duplicate check runs before the self-check. A request that is already linked
                ' to itself therefore reports "assigned twice", not the self-assignment error.
                If lRequest.ChildRequests.Any(Function(x) x.RQ_CHILD = lRequestToAssign.ID) Then
                    lResult.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedTwice"), lChildRequest.RQ_VALUE))
                Else
                    If lRequestToAssign.ID = aId Then
                        lResult.Errors.Add(String.Format(GetTranslatedException("ObjectCanNotBeAssignedToIteself"), lChildRequest.RQ_VALUE))
                    Else
                        ' The sequence rule is the same as for samples: one above the current
                        ' highest SEQ, or 0 for the first child.
                        lRequest.ChildRequests.Add(New RndvRqRq() With {.RQ = aId, .RQ_CHILD = lRequestToAssign.ID, .SEQ = If(lRequest.ChildRequests.Count > 0, lRequest.ChildRequests.Max(Function(x) x.SEQ) + System.Decimal.One, System.Decimal.Zero)})
                        lResult.AssignedItems.Add(lChildRequest.RQ_VALUE)
                    End If
                End If
            Next

            Return lResult
        End Function

        Private Function AlreadyExist(ByVal aRequestId As Decimal,
                                       ByVal aInfoProfileId As Decimal) As Boolean

            ' Returns True when at least one link row joins this request and this info profile.
            ' The matching rows are loaded into a list before they are counted.
            Return Session.Context.RndvRqIc.Where(Function(x) x.RQ = aRequestId AndAlso x.IC = aInfoProfileId).ToList.Count > 0
        End Function

        Private Function GetAll(aParentRequestId As Decimal?) As ICollection(Of RnD.BusinessLayer.Interfaces.Model.RequestFullDTO)

            Dim lChildRequestIds = Session.Context.RndvRqRq.Where(Function(lRqRq) lRqRq.RQ = aParentRequestId).Select(Function(lRqRq) lRqRq.RQ_CHILD).ToList()
            Dim lResult As New List(Of RnD.BusinessLayer.Interfaces.Model.RequestFullDTO)
            Dim lTasks As New List(Of Task(Of RnD.BusinessLayer.Interfaces.Model.RequestFullDTO))
            For Each lRequestId In lChildRequestIds
                ' Each child is fetched as its own task from the factory returned for 100, so the
                ' children can load at the same time.
                Dim l As Task(Of RnD.BusinessLayer.Interfaces.Model.RequestFullDTO) = GetAllChildRequests(lRequestId, ConcurrentTaskFactory.GetTaskFactory(100))
                lTasks.Add(l)
            Next
            ' A TimeSpan of -1 milliseconds tells Task.WaitAll to wait with no timeout.
            Dim lResults As TimeSpan = New TimeSpan(0, 0, 0, 0, -1)
            Try
                Global.System.Threading.Tasks.Task.WaitAll(lTasks.ToArray(), lResults)
                ' Result is read only after WaitAll returns, so every task has already finished
                ' here.
                lResult.AddRange(lTasks.Select(Function(lTask) lTask.Result))

            Catch lException As Exception
                ' WaitAll wraps task failures in an AggregateException. When the inner message
                ' equals the translated "RequestNotFound" text, the error is swallowed. Because
                ' AddRange has not run at that point, an empty list is returned even if other
                ' children loaded successfully.
                If Not lException.InnerException.Message.Equals(GetTranslatedException("RequestNotFound")) Then
                    Throw
                End If
            End Try
            Return lResult
        End Function


        ''' <summary>
        ''' Links a child request to its parent with an explicit sequence and tags the row with the
        ''' RequestAssignedToRequest marker. Both header DTOs must carry an ID value.
        ''' </summary>
        Private Sub AddRequestInRequestSpecificEntities(ByVal aFatherRequest As RnD.BusinessLayer.Interfaces.Model.RequestHeaderDTO,
                                                        ByVal aChildRequest As RnD.BusinessLayer.Interfaces.Model.RequestHeaderDTO,
                                                        ByVal aSequence As Decimal)
            Dim lAddedRndvRqRq As New RndvRqRq

            lAddedRndvRqRq.RQ = aFatherRequest.ID.Value
            lAddedRndvRqRq.RQ_CHILD = aChildRequest.ID.Value
            lAddedRndvRqRq.SEQ = aSequence
            lAddedRndvRqRq.WHAT = What.RequestAssignedToRequest.ToString()
            Session.Context.RndvRqRq.AddFast(Session.Context, lAddedRndvRqRq)
        End Sub


    End Class

End Namespace
