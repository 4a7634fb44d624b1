' Implements the request-side operations for copying a request, listing the info profiles that can
' still be attached, creating and deleting info cards, and linking or unlinking child requests,
' samples and specifications. Each entry point first looks up the request through Session.Context
' and throws a BusinessException with a translated message when it is missing. Assigning and
' removing objects dispatch on ObjectType to a per-type helper or query. Afterwards they write a
' history entry and insert an event on the parent request. Phantom assignment sets each key's
' version to -1 and then reuses the normal assignment path.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request

    Partial Friend Class Request
        Inherits BusinessObject
        Implements IRequest

        ''' <summary>
        ''' Reading aRequest.Value throws if aRequest is Nothing, before any query runs;
        ''' AsNoTracking keeps the loaded source record out of the context's change tracking.
        ''' </summary>
        Friend Function Copy(aRequest As Decimal?) As RequestFullDTO Implements IRequest.Copy
            Dim lRequest As RequestRecord = Session.Context.RndvRq.AsNoTracking().Where(Function(x) x.RQ = aRequest.Value).FirstOrDefault()

            If lRequest Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestNotFound"))
            End If

            ' The source record is mapped to a full DTO and back onto a brand-new RequestRecord,
            ' so CopyInternal receives a separate instance carrying the mapped fields rather than
            ' the source entity.
            Dim resultDTO = CustomMapper.RndvRq_FullDtoCompiled.Invoke(lRequest)
            Dim newRndvRq = New RequestRecord()
            newRndvRq = CustomMapper.Map(resultDTO, newRndvRq)

            Log.InfoFormat("Copy request with ID: {0}", aRequest)

            Return CopyInternal(newRndvRq)
        End Function

        Public Function GetConfiguredInfoProfiles(aRequestId As Decimal, Optional aVersion As Decimal = Nothing) As List(Of InfoProfileHeaderDTO) Implements IRequest.GetConfiguredInfoProfiles
            Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

            If lRequest Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestNotFound"))
            End If

            ' Configurations are chosen by the request's RT and RT_VERSION; either being Nothing
            ' makes .Value throw.
            Dim lRequestConfig = Session.Context.RndvRtIp.Where(Function(x) x.RT = lRequest.RT.Value AndAlso x.VERSION = lRequest.RT_VERSION.Value).ToList()

            Dim result As New List(Of InfoProfileHeaderDTO)()

            For Each lConfig In lRequestConfig

                ' A profile qualifies when its frequency is Manual, or when it is Once and
                ' AlreadyExist reports false for this request. VB's Or and And do not
                ' short-circuit, so AlreadyExist runs for every configuration. The final check
                ' keeps each IP once; two Manual rows for IP 5 yield a single entry.
                If (lConfig.FREQ_TP = FrequencyType.Manual Or
                    (lConfig.FREQ_TP = FrequencyType.Once And Not AlreadyExist(aRequestId, lConfig.IP))) AndAlso
                    Not result.Where(Function(x) x.ID = lConfig.IP).Any() Then

                    ' The navigable wrapper resolves the info profile for the configuration row;
                    ' rows whose profile resolves to Nothing are skipped.
                    Dim lInfoProfile = New NavigableRndvRtIp(Session, lConfig, True).RndvIp

                    If lInfoProfile IsNot Nothing Then

                        Dim lResult = New InfoProfileHeaderDTO()
                        CustomMapper.Map(lInfoProfile, lResult)
                        result.Add(lResult)
                    End If
                End If
            Next

            Return result
        End Function

        Public Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aRequestId As Decimal, Optional aVersion As Decimal = Nothing) As AssignInfoCardResponseDTO Implements IRequest.AddInfoCards
            ' The stub carries the request id and description into InfoCards.CreateInfoCards,
            ' which builds the cards and the response.
            Dim lInitializerStub = New InitializerStub()

            Dim lRequest As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

            If lRequest Is Nothing Then
                Throw New BusinessException(GetTranslatedException("RequestNotFound"))
            End If

            lInitializerStub.RequestId = aRequestId
            lInitializerStub.ShortDescription = lRequest.DESCRIPTION

            Return InfoCards.CreateInfoCards(aInfoProfiles, lInitializerStub)
        End Function

        Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements IRequest.DeleteInfoCard
            InfoCards.DeleteInfoCard(aInfoCard)
        End Sub

        Public Function AssignPhantomObjectToRequest(aId As Decimal, aObjectType As ObjectType, aObjects As List(Of GenericDTOKeys)) As AssignObjectToRequestResponseDTO Implements IRequest.AssignPhantomObjectToRequest
            ' The caller's key objects are modified in place, so after the call they also hold
            ' version -1.
            For Each o As GenericDTOKeys In aObjects
                o.Version = -1
            Next

            Return AssignObjectToRequest(aId, aObjectType, aObjects)
        End Function

        Public Function AssignObjectToRequest(aId As Decimal, aObjectType As ObjectType, aObjects As List(Of GenericDTOKeys)) As AssignObjectToRequestResponseDTO Implements IRequest.AssignObjectToRequest
            Dim retval As AssignObjectToRequestResponseDTO = Nothing

            Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aId)
            If lRequest Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ParentRequestWithIdNotFound"), aId))
            End If

            Dim lWhat As What = Nothing

            ' The object type picks both the assignment helper and the history kind; any other
            ' type throws before history or events are written.
            Select Case aObjectType

                Case ObjectType.Request
                    retval = AssignRequestToRequest(aId, aObjects)
                    lWhat = What.RqRqCreated
                Case ObjectType.Sample
                    retval = AssignSampleToRequest(aId, aObjects)
                    lWhat = What.RqSampAssigned
                Case ObjectType.Specification
                    retval = AssignedSpecifications.AssignSpecification(aId, aObjects)
                    lWhat = What.RqSpec_Assigned
                Case Else
                    Throw New NotImplementedException()
            End Select

            ' History and the event are written only when something was assigned. Assigned items
            ' are joined with ", " and put into the description, so items "A" and "B" become "A,
            ' B" in its first placeholder.
            If retval.AssignedItems.Any() AndAlso lRequest IsNot Nothing Then
                Dim lDescription As String = HistoryManagerObject.GetWhatDescription(lRequest, lWhat.ToString, Nothing, Nothing)

                HistoryObject.AddHistoryToEntity(lRequest,
                                                 lWhat.GetDescription(),
                                                 String.Format(lDescription, String.Join(", ", retval.AssignedItems)),
                                                 lWhat.ToString)

                InsertEvent(lRequest, EventType.ObjectsAssignedToRequest, New CustomKeyValuePair(Of String, Object)("RQ", aId))
            End If

            Return retval
        End Function

        Public Sub RemoveAssignedObject(aId As Decimal, aObjectType As ObjectType, aObjectId As Decimal, aDescription As String) Implements IRequest.RemoveAssignedObject
            Dim lRequest = Session.Context.RndvRq.FindFast(Session.Context, aId)
            If lRequest Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("RequestWithIdNotFound"), aId))
            End If

            ' Authorization is checked after the existence check and before anything is removed,
            ' so an unauthorized call deletes nothing.
            Dim requestAuth = Session.Authorizer.GetRequestAuthorization(aId)
            If Not requestAuth.IsAuthorized Then
                Throw New BusinessException(requestAuth.AuthorizationResultMessage)
            End If

            Select Case aObjectType
                Case ObjectType.Request
                    ' SingleOrDefault throws if more than one link row matches the parent and
                    ' child pair.
                    Dim lRqRq = Session.Context.RndvRqRq.Where(Function(rqrq) rqrq.RQ = aId AndAlso rqrq.RQ_CHILD = aObjectId).SingleOrDefault()
                    Session.Context.RndvRqRq.RemoveFast(Session.Context, lRqRq)

                Case ObjectType.Sample
                    Dim lSampProd = Session.Context.RndvRqSc.Where(Function(rqrq) rqrq.RQ = aId AndAlso rqrq.SC = aObjectId).SingleOrDefault()
                    Session.Context.RndvRqSc.RemoveFast(Session.Context, lSampProd)

                Case Else
                    Throw New NotImplementedException()
            End Select

            Dim lWhat = What.RqObjRemoved
            ' The history text fills its placeholders with the object type and the caller-supplied
            ' description, in that order.
            Dim lDescription As String = HistoryManagerObject.GetWhatDescription(lRequest, lWhat.ToString, Nothing, Nothing)

            HistoryObject.AddHistoryToEntity(lRequest,
                                             lWhat.GetDescription(),
                                             String.Format(lDescription, aObjectType, aDescription),
                                             lWhat.ToString)


            ' The event's "RQ" pair carries the removed object's id, aObjectId.
            InsertEvent(lRequest, EventType.ObjectsRemovedFromRequest, New CustomKeyValuePair(Of String, Object)("RQ", aObjectId))
        End Sub

    End Class

End Namespace
