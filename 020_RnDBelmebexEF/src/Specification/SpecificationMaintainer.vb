' Moves specifications whose EFFECTIVE_FROM date has arrived, but which are not yet active, toward
' activation, and writes start and end markers into RndvVersionInfo. MaintainSpecifications picks
' the candidates and gets each lifecycle's approved and rejected statuses from
' GetLifeCycleInformation, cached in StatusChangeCache. A specification still before approval has
' its start date pushed forward by a day. Any other specification is walked through its
' transitions one step at a time using the lazily created StatusModifier. PEDJobCheck reads back
' the end marker to tell whether a run finished today.
Imports PostSharp.Patterns.Diagnostics
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Specification
    Public Class SpecificationMaintainer : Inherits BusinessObject : Implements ISpecificationMaintainer
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(SpecificationMaintainer))
        Dim mStartedMessage As String = "Specification Maintenance job started"
        ''' <summary>
        ''' PEDJobCheck matches this exact text, so changing it changes what counts as a finished
        ''' run.
        ''' </summary>
        Dim mEndedMessage As String = "Specification Maintenance job ended"
        Private mStatusModifier As StatusModifier = Nothing

        ''' <summary>
        ''' The modifier is built on first use from the Session set by the base constructor, and
        ''' every later call reuses that one instance.
        ''' </summary>
        Private ReadOnly Property StatusModifierProperty As StatusModifier
            Get
                If mStatusModifier Is Nothing Then
                    mStatusModifier = New StatusModifier(Session)
                End If
                Return mStatusModifier
            End Get
        End Property

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Sub MaintainSpecifications(ByVal aReferenceDate As DateTimeOffset) Implements ISpecificationMaintainer.MaintainSpecifications
            ' The start marker is saved at once, before any specification work, so it is stored
            ' even if later steps fail.
            Session.Context.RndvVersionInfo.Add(New RndvVersionInfo With {.DATE = DateTimeOffset.Now, .MESSAGE = mStartedMessage})
            Session.Context.SaveChanges()

            ' This is the last tick of the reference day, for example 10 June 14:00 gives 10 June
            ' 23:59:59.9999999, so anything effective at any time that day qualifies.
            Dim lEndOfTheDay = GetTheEndOfTheDay(aReferenceDate)
            Dim lBeginOfTheDay = GetTheBeginOfTheDay(aReferenceDate)

            Dim lItemsToChangeStatus As New List(Of IStatusChangingEntity)
            ' Candidates have no EFFECTIVE_TILL, have an EFFECTIVE_FROM no later than the end of
            ' the reference day, and have ACTIVE not True. ToList materialises them so entities
            ' can be changed and saved inside the loop.
            Dim lReadySpecifications = Session.Context.RndvSp.Where(Function(x) Not x.EFFECTIVE_TILL.HasValue AndAlso x.EFFECTIVE_FROM.HasValue AndAlso x.EFFECTIVE_FROM.Value <= lEndOfTheDay AndAlso x.ACTIVE <> NullableBool.True).ToList()
            For Each lSpec In lReadySpecifications
                Dim lLifeCycleInfo = GetLifeCycleInformation(lSpec.LC.Value, lSpec.LC_VERSION.Value)
                If Not lLifeCycleInfo.HasValues() Then
                    Continue For
                End If

                ' A specification still in the rejected status, or in any status that leads to
                ' approved or rejected, is deferred rather than activated. For example, a
                ' reference date of 10 June moves EFFECTIVE_FROM to 11 June, so a later run picks
                ' it up again.
                If lSpec.SS = lLifeCycleInfo.RejectedStatus OrElse lLifeCycleInfo.StatusesBeforeApproved.Contains(lSpec.SS.Value) Then
                    lSpec.EFFECTIVE_FROM = aReferenceDate.AddDays(1)

                    lSpec.WHAT = What.Edited.GetDescription()

                    Try
                        Dim lHistory = My.Resources.HistoryStrings.ResourceManager.GetString(What.SpecExtendFromDate.GetDescription)
                        ' If the save fails, the entities are restored so the pending edit does
                        ' not get saved along with the next specification.
                        Session.Context.SaveChanges(lHistory, False, False, Nothing)
                        Log.Info($"Extended EFFECTIVE_FROM date for Specification with SP:'{lSpec.SP}', VERSION:'{lSpec.SP_VERSION}'")
                    Catch ex As Exception
                        RestoreAllEntities(Session.Context)
                        Log.Error("Error when processing this specification", ex)
                    End Try
                Else
                    ' The walk starts from the lifecycle's approved status, not from the
                    ' specification's current SS.
                    Dim lNextStatus = GetNextTransition(lSpec.LC.Value, lSpec.LC_VERSION.Value, lLifeCycleInfo.ApprovedStatus.Value)
                    If lNextStatus Is Nothing Then
                        Log.WarnFormat("Specification with SP_VALUE: {0} and VERSION: {1} can not processed, because there are no transition from status: {2}.", lSpec.SP_VALUE, lSpec.SP_VERSION, lSpec.SS)
                    End If
                    Try
                        ' Each pass applies one transition. The loop ends when a transition's
                        ' source status is active or when no further transition exists.
                        While lNextStatus IsNot Nothing AndAlso Not lNextStatus.StatusFromDef.ACTIVE = NullableBool.True
                            lItemsToChangeStatus.Add(lSpec)
                            ' Moving into an active status dates the activation to the reference
                            ' date.
                            If lNextStatus.StatusToDef.ACTIVE = NullableBool.True Then
                                lSpec.EFFECTIVE_FROM = aReferenceDate
                            End If
                            StatusModifierProperty.ModifyStatusWithAllTransitions(lNextStatus.SS_TO, lItemsToChangeStatus, My.Resources.HistoryStrings.ResourceManager.GetString(What.AllAllSSChanged.GetDescription()))
                            Log.Info($"Status changed from '{lNextStatus.SS_FROM}' TO '{lNextStatus.SS_TO}' of the Specification with SP:'{lSpec.SP}', VERSION:'{lSpec.SP_VERSION}'")
                            ' The list is cleared after each call, so every
                            ' ModifyStatusWithAllTransitions call receives only this
                            ' specification.
                            lItemsToChangeStatus.Clear()

                            ' The next step is looked up from the target of the transition just
                            ' applied.
                            lNextStatus = GetNextTransition(lSpec.LC.Value, lSpec.LC_VERSION.Value, lNextStatus.SS_TO)

                            If lNextStatus Is Nothing Then
                                Log.WarnFormat("Specification with SP VALUE:{0} and VERSION:{1} can not processed, because there are no transition from status: {2}.", lSpec.SP_VALUE, lSpec.SP_VERSION, lSpec.SS)
                            End If
                        End While
                    Catch ex As Exception
                        ' The error is logged and the context restored, so the remaining
                        ' specifications are still processed.
                        lItemsToChangeStatus.Clear()
                        RestoreAllEntities(Session.Context)
                        Log.Error($"An error occurred during processing the Specification with SP VALUE: {lSpec.SP_VALUE}; and Version: {lSpec.SP_VERSION};", ex)
                    End Try
                End If
            Next

            If Not lReadySpecifications.Any() Then
                Log.Info("SpecPEDMaintainer job found no specifications to process!")
            End If

            ' The end marker is written after the loop even when some specifications failed,
            ' because their errors are caught inside the loop.
            Session.Context.RndvVersionInfo.Add(New RndvVersionInfo With {.DATE = DateTimeOffset.Now, .MESSAGE = mEndedMessage})
            Session.Context.SaveChanges()
        End Sub

        Public Function PEDJobCheck() As Boolean Implements ISpecificationMaintainer.PEDJobCheck
            Dim lBeginningOfToday = (Date.Today)
            ' The window runs from local midnight to 23:59:59 of today.
            Dim lEndOfToday = lBeginningOfToday.AddHours(23).AddMinutes(59).AddSeconds(59)
            Return Session.Context.RndvVersionInfo.Any(Function(x) lBeginningOfToday <= x.DATE AndAlso x.DATE <= lEndOfToday AndAlso x.MESSAGE.Equals(Me.mEndedMessage))
        End Function

        ''' <summary>
        ''' This returns the transition with the lowest TR_NO among those leaving the given status
        ''' that the current user may use, or Nothing when there are none. For example, transitions
        ''' 3 and 1 leaving status 20 give transition 1.
        ''' </summary>
        Private Function GetNextTransition(ByVal aLcId As Decimal, ByVal aLcVersion As Decimal, ByVal aActualStatus As Decimal) As RndvLcTr
            Dim lAvailableTransitions = StatusModifierProperty.GetTransitionsAvailableForTheCurrentUser(aLcId, aLcVersion).Where(Function(x) x.SS_FROM = aActualStatus)
            Return If(lAvailableTransitions.Any(), lAvailableTransitions.OrderBy(Function(x) x.TR_NO).FirstOrDefault(), Nothing)
        End Function

        ''' <summary>
        ''' The result is computed once for each lifecycle and version and then served from
        ''' StatusChangeCache.
        ''' </summary>
        Private Function GetLifeCycleInformation(ByVal aLcId As Decimal, ByVal aLcVersion As Decimal) As SpecLifeCycleInfo
            If StatusChangeCache.Instance.Contains(aLcId, aLcVersion) Then
                Return StatusChangeCache.Instance.TryGet(aLcId, aLcVersion)
            End If
            Dim lTransitions = StatusModifierProperty.GetTransitionsAvailableForTheCurrentUser(aLcId, aLcVersion).ToList()
            Dim lAvailableStatuses = GetStatusesFromTheTransitions(lTransitions)
            ' FirstOrDefault on Decimal yields 0 when no status is flagged approved, and the same
            ' holds for rejected below.
            Dim lApprovedStatus As Decimal = lAvailableStatuses.Where(Function(x) x.APPROVED = NullableBool.True).Select(Function(x) x.SS).FirstOrDefault()
            Dim lRejectedStatus As Decimal = lAvailableStatuses.Where(Function(x) x.REJECTED = NullableBool.True).Select(Function(x) x.SS).FirstOrDefault()

            Dim lStatusesBeforeApproved = New List(Of Decimal?)
            ' Statuses before both approved and rejected go into one list, and the two end
            ' statuses are then removed, so StatusesBeforeApproved holds only the earlier
            ' statuses.
            StatusModifierProperty.GetPreviousStatuses(lApprovedStatus, lTransitions.ToList(), lStatusesBeforeApproved)
            StatusModifierProperty.GetPreviousStatuses(lRejectedStatus, lTransitions.ToList(), lStatusesBeforeApproved)
            lStatusesBeforeApproved.Remove(lApprovedStatus)
            lStatusesBeforeApproved.Remove(lRejectedStatus)

            Dim lResult = New SpecLifeCycleInfo With {.LifeCycleID = aLcId, .LifeCycleVersion = aLcVersion, .ApprovedStatus = lApprovedStatus, .RejectedStatus = lRejectedStatus, .StatusesBeforeApproved = lStatusesBeforeApproved}
            StatusChangeCache.Instance.Add(aLcId, aLcVersion, lResult)
            Return lResult
        End Function

        ''' <summary>
        ''' This collects the from and to status definitions of all transitions without duplicates,
        ''' in first-seen order, using RndvSs equality.
        ''' </summary>
        Private Function GetStatusesFromTheTransitions(ByVal aStatusTransitions As List(Of RndvLcTr)) As List(Of RndvSs)
            Dim lResult = New List(Of RndvSs)
            For Each lItem In aStatusTransitions
                If Not lResult.Contains(lItem.StatusFromDef) Then
                    lResult.Add(lItem.StatusFromDef)
                End If
                If Not lResult.Contains(lItem.StatusToDef) Then
                    lResult.Add(lItem.StatusToDef)
                End If
            Next
            Return lResult
        End Function

        Private Function GetTheBeginOfTheDay(ByVal aDate As DateTimeOffset) As DateTimeOffset
            ' Date drops the time of day.
            Return aDate.Date
        End Function

        Private Function GetTheEndOfTheDay(ByVal aDate As DateTimeOffset) As DateTimeOffset
            ' Adding a day and subtracting one tick gives the last tick of the same day.
            Return aDate.Date.AddDays(1).AddTicks(-1)
        End Function
    End Class
End Namespace
