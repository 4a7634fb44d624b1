' Links child samples to a parent sample and unlinks them, recording history and events for the
' parent. AssignObjectToSample runs the linking through AssignSampleToSample, then writes one
' history entry and one event only when something was actually linked. Per-item validation
' problems are collected in the response's Errors list rather than thrown, but a missing parent or
' child aborts with a BusinessException. RemoveAssignedSample removes one parent–child link and
' logs it the same way. SampleCreationUserPreference resolves the sample-creation page from the
' session's task, or from a stored preference when there is no task.
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Distribution
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    Partial Public Class Sample
        Inherits Base.BusinessObject
        Implements ISample


        ''' <summary>
        ''' Assigns an Object to Sample
        ''' </summary>
        ''' <param name="aId">ID of the Sample</param>
        ''' <param name="aObjects">The list of objects to be assigned to the Sample</param>
        <Process(ProcessType.PT_809, False)>
        Public Function AssignObjectToSample(ByVal aId As Decimal, ByVal aObjects As List(Of GenericDTOKeys)) As AssignObjectToSampleResponseDTO Implements ISample.AssignObjectToSample
            Dim lResult As AssignObjectToSampleResponseDTO = Nothing
            Dim lCurrentSample = Session.Context.RndvSc.FindFast(Session.Context, aId)
            Dim lMsg As What = What.ObjectAssignedToSample
            ' Any BusinessException from the linking step propagates before any history or event
            ' is written.
            lResult = AssignSampleToSample(aId, aObjects)
            If lResult.AssignedItems.Any AndAlso lCurrentSample IsNot Nothing Then
                ' The history text is a format string; the joined values of the assigned children
                ' fill it, e.g. values "S1" and "S2" give "S1, S2".
                Dim lHistoryDescription As String = HistoryManagerObject.GetWhatDescription(lCurrentSample, lMsg.ToString(), , )
                HistoryObject.AddHistoryToEntity(lCurrentSample,
                                                 lMsg.GetDescription(),
                                                 String.Format(lHistoryDescription, String.Join(", ", lResult.AssignedItems)),
                                                 lMsg.ToString)
                ' The event carries the parent's id under the key "SC".
                InsertEvent(lCurrentSample, EventType.ObjectsAssignedToSample, New CustomKeyValuePair(Of String, Object)("SC", aId))
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Remove assined Object
        ''' </summary>
        Public Sub RemoveAssignedSample(aId As Decimal, aObjectId As Decimal, ByVal aDescription As String) Implements ISample.RemoveAssignedSample
            Dim lItem As RndvSc
            Dim lRemoved As RndvScSc
            lItem = Session.Context.RndvSc.FindFast(Session.Context, aId)
            ' The link is looked up by the parent and child ids together, so a child linked to a
            ' different parent still fails here.
            lRemoved = Session.Context.RndvScSc.FindFast(Session.Context, aId, aObjectId)
            If lRemoved Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException(NameOf(ErrorMessages.SampleNotYetAssignedToSample)), aObjectId, aId))
            End If
            Session.Context.RndvScSc.RemoveFast(Session.Context, lRemoved)
            Dim lMsg As What = What.AssignedSampleWasRemoved
            Dim lHistoryDescription As String = HistoryManagerObject.GetWhatDescription(lItem, lMsg.ToString())
            ' The format receives the literal "Sample" and the caller's description, not the
            ' child's value.
            HistoryObject.AddHistoryToEntity(lItem, lMsg.GetDescription(), String.Format(lHistoryDescription, "Sample", aDescription), lMsg.ToString())
            ' Unlike assignment, the event's "SC" value is the removed child's id rather than the
            ' parent's.
            InsertEvent(lItem, EventType.SampleRemovedFromSample, New CustomKeyValuePair(Of String, Object)("SC", aObjectId))
        End Sub

        ''' <summary>
        ''' Assigns the sample entitites
        ''' </summary>
        ''' <param name="aId">The Id of the Sample</param>
        ''' <param name="aObjects">The list of entitites to be assigned to Sample</param>
        Public Function AssignSampleToSample(aId As Decimal, aObjects As List(Of GenericDTOKeys)) As AssignObjectToSampleResponseDTO
            Dim lResult As New AssignObjectToSampleResponseDTO()

            Dim lItem = Session.Context.RndvSc.FindFast(Session.Context, aId)
            If lItem Is Nothing Then
                Throw New BusinessException(String.Format("The sample with ID {0} cannot be found!", aId))
            End If

            ' Checks run in order: missing child, already linked, then self-link. A missing child
            ' throws mid-loop, and children already added earlier in this call remain in
            ' ChildSamples. The same id appearing twice in aObjects is reported as a duplicate the
            ' second time, because the first pass has already added it.
            For Each lSampleToAssign In aObjects
                Dim lChildSample = Session.Context.RndvSc.FindFast(Session.Context, lSampleToAssign.ID)

                If lChildSample Is Nothing Then
                    Throw New BusinessException(String.Format(GetTranslatedException(NameOf(ErrorMessages.SampleWithIdNotFound)), lSampleToAssign.ID))
                ElseIf lItem.ChildSamples.Any(Function(x) x.SC_CHILD = lSampleToAssign.ID) Then
                    lResult.Errors.Add(String.Format(GetTranslatedException(NameOf(ErrorMessages.ObjectCanNotBeAssignedTwice)), lChildSample.SC_VALUE))
                ElseIf lSampleToAssign.ID = aId Then
                    lResult.Errors.Add(String.Format(GetTranslatedException(NameOf(ErrorMessages.ObjectCanNotBeAssignedToIteself)), lChildSample.SC_VALUE))
                Else
                    ' SEQ continues after the highest existing value, not the count: with existing
                    ' SEQs 0, 1 and 4 the new link gets 5; an empty collection starts at 0.
                    lItem.ChildSamples.Add(New RndvScSc() With {.SC = aId, .SC_CHILD = lChildSample.SC, .SEQ = If(lItem.ChildSamples.Count > 0, lItem.ChildSamples.Max(Function(x) x.SEQ) + 1, 0)})
                    lResult.AssignedItems.Add(lChildSample.SC_VALUE)
                End If
            Next

            Return lResult
        End Function

        Friend ReadOnly Property SampleCreationUserPreference As ScCreatePg
            Get
                Dim lSampleCreationPage As ScCreatePg
                Dim lTkId As Decimal
                ' A missing task or a blank task id falls back to the first stored "scCreatePg"
                ' preference of type "tk".
                If Session.Task Is Nothing OrElse String.IsNullOrWhiteSpace(Session.Task.Task) Then
                    Dim lPref = Session.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_NAME = "scCreatePg" AndAlso x.PREF_TP = "tk")
                    If lPref Is Nothing Then
                        Throw New BusinessException("There is no task configured for the current session!")
                    Else
                        lSampleCreationPage = EnumConverter.ConvertScCreatePg(lPref.PREF_VALUE)
                    End If

                Else
                    ' The task id is held as a string and must parse as a decimal.
                    lTkId = Decimal.Parse(Session.Task.Task)
                    ' Both the task id and the session's task type must match an entry in the task
                    ' list.
                    Dim lTk = Session.Context.RndvMyTkList.FirstOrDefault(Function(x) x.TK = lTkId AndAlso x.TK_TP = Session.Task.TaskType)
                    If lTk Is Nothing Then
                        Throw New BusinessException(String.Format(GetTranslatedException(NameOf(ErrorMessages.NoActiveTask)), lTkId))
                    Else
                        ' The preference is looked up by name, task type and the task's short
                        ' description, and its first value is converted to the page enum.
                        lSampleCreationPage = EnumConverter.ConvertScCreatePg(Session.User.Preferences.GetValue("scCreatePg", lTk.TK_TP, lTk.SHORT_DESC).First.Value)
                    End If
                End If
                Return lSampleCreationPage
            End Get
        End Property


    End Class
End Namespace
