' Decides whether an entity with an assignment frequency is due for assignment at a reference
' date, and which date to record as its last schedule. EvaluateAssignmentFrequency fills in
' defaults first: an undefined type becomes Once, and a missing or earlier last schedule or a
' missing reference date becomes a fixed 1970 floor. It then branches on the frequency type and
' flips the result when inversion is set. Time-based entities go through CalculateTimeBasedAssign,
' which branches on the unit string and applies inversion itself with Xor. Count-based evaluation
' changes the entity's counter and marks it Modified in the session's context, so each call with
' one of the three counted units advances it.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace AssignmentFrequency

    Public Class Frequency
        ''' <summary>
        ''' Session whose EF context stores count-based counter changes and feeds the calendar
        ''' helper for week-based checks.
        ''' </summary>
        Private ReadOnly mSession As Interfaces.ISession(Of RnDConnection)

        ''' <summary>
        ''' Friend, so only code in this assembly can create an evaluator, and it must supply the
        ''' session.
        ''' </summary>
        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            mSession = aSession
        End Sub

        Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Frequency))

        ''' <summary>
        ''' Evaluates the frequency for given object.
        ''' </summary>
        ''' <returns>The evaluation result and the last scheduled date according to the object's frequency</returns>
        Public Function EvaluateAssignmentFrequency(aMainObjectType As ObjectType, aMainObjectId As Decimal, aEntity As IHasAssignmentFrequency, ByVal aReferenceDate As DateTimeOffset?) As EvaluateFrequencyResults

            Dim lInvertFrequency As Boolean = aEntity.INVERT_FREQ = NullableBool.True
            ' A flag left UNDEFINED is rejected instead of being treated as False.
            If aEntity.INVERT_FREQ = NullableBool.UNDEFINED Then
                Throw New BusinessException(String.Format("INVERT_FREQ property not set!"))
            End If

            Log.InfoFormat("Evaluating the assignment frequency for object type: {0} , with Username: {1}.", aMainObjectType, aMainObjectId)

            ' An undefined frequency type behaves as Once.
            Dim lFrequencyType = If(aEntity.FREQ_TP = FrequencyType.Undefined, FrequencyType.Once, aEntity.FREQ_TP)

            Dim lNoTime = New DateTimeOffset(New DateTime(1970, 1, 1))

            ' A missing last schedule, or one before the floor, is raised to the floor, so
            ' time-based checks measure a never-scheduled entity from 1970.
            Dim lLastScheduled = If(aEntity.LAST_SCHED.HasValue AndAlso aEntity.LAST_SCHED.Value.CompareTo(lNoTime) >= 0, aEntity.LAST_SCHED.Value, lNoTime)

            ' Without a reference date the floor is used, so any later last schedule makes the
            ' time-based check return early with no assignment.
            Dim lReferenceDate = If(Not aReferenceDate.HasValue, lNoTime, aReferenceDate.Value)

            Dim lReturn As New EvaluateFrequencyResults

            ' Once and Always both assign, stamped with the current UTC time; when inverted, the
            ' final flip makes the result False and LastScheduled stays Nothing.
            If lFrequencyType = FrequencyType.Once OrElse lFrequencyType = FrequencyType.Always Then
                Log.Info("Assign once")
                lReturn.EvaluationResult = True
                If Not lInvertFrequency Then lReturn.LastScheduled = DateTimeOffset.UtcNow
            ElseIf lFrequencyType = FrequencyType.Manual OrElse lFrequencyType = FrequencyType.CountBased AndAlso aEntity.FREQ_VAL <= 0 Then
                Log.Info("Never assign")
                If lInvertFrequency Then lReturn.LastScheduled = DateTimeOffset.UtcNow
            ElseIf lFrequencyType = FrequencyType.TimeBased Then
                Log.Info("Time based assign.")
                ' Checked here so the unit comparisons in CalculateTimeBasedAssign never run on an
                ' empty or missing unit.
                If String.IsNullOrEmpty(aEntity.FREQ_UNIT) Then
                    Throw New BusinessException(String.Format("Frequency unit property for entity '{0}' cannot be empty!", aEntity.ToString()))
                End If

                Dim lResults = CalculateTimeBasedAssign(lInvertFrequency, aEntity.FREQ_VAL, lLastScheduled, lReferenceDate, aEntity.FREQ_UNIT)
                lReturn.LastScheduled = lResults.ScheduledDate
                lReturn.EvaluationResult = lResults.ShouldAssign

            ElseIf lFrequencyType = FrequencyType.CountBased Then
                Log.Info("Count based assign.")
                ' Only these three units advance the counter; any other count-based unit leaves
                ' the result False before inversion.
                If {"sc", "rq", "sd"}.Contains(aEntity.FREQ_UNIT) Then
                    aEntity.LAST_CNT += 1

                    ' Marks the entity Modified with automatic change detection briefly off, so
                    ' Entry skips a scan of every tracked entity; the caller's setting is restored
                    ' right after.
                    Dim lAutoDetectChangesEnabled = mSession.Context.Configuration.AutoDetectChangesEnabled
                    mSession.Context.Configuration.AutoDetectChangesEnabled = False
                    mSession.Context.Entry(aEntity).State = EntityState.Modified
                    mSession.Context.Configuration.AutoDetectChangesEnabled = lAutoDetectChangesEnabled

                    ' Example: with a target of 3, the first two calls give False and the third
                    ' gives True. That call also resets the counter to 0 and stamps the reference
                    ' date, which is the floor if none was given.
                    If aEntity.LAST_CNT >= aEntity.FREQ_VAL Then
                        aEntity.LAST_CNT = 0
                        lReturn.LastScheduled = lReferenceDate
                        lReturn.EvaluationResult = True
                    End If
                End If

            Else

                ' Any other frequency type does not assign before inversion.
                lReturn.EvaluationResult = False

            End If

            ' Inversion is applied to the final result of every branch but the time-based one,
            ' whose evaluation has applied it already.
            If lInvertFrequency AndAlso lFrequencyType <> FrequencyType.TimeBased Then lReturn.EvaluationResult = Not lReturn.EvaluationResult
            Return lReturn

        End Function

        ''' <summary>
        ''' Internal pair returned by the time-based check: the decision and the date to record.
        ''' </summary>
        Private Structure TimeBasedAssignResult
            Property ShouldAssign As Boolean
            Property ScheduledDate As DateTimeOffset
        End Structure

        ''' <summary>
        ''' Evaluates the Time based frequency for given object.
        ''' </summary>
        ''' <returns>True if the object should be assigned according to its frequency, false otherwise</returns>
        Private Function CalculateTimeBasedAssign(ByVal aInvertFrequency As Boolean, ByVal aFrequencyValue As Decimal, ByVal aLastScheduled As DateTimeOffset, ByVal aReferenceDate As DateTimeOffset, ByVal aFrequencyUnit As String) As TimeBasedAssignResult

            Dim lReturn As New TimeBasedAssignResult
            lReturn.ShouldAssign = False
            lReturn.ScheduledDate = Nothing

            ' No assignment when the last schedule lies after the reference date or the period is
            ' zero. This exit ignores inversion and keeps the old date.
            If aLastScheduled > aReferenceDate OrElse aFrequencyValue = 0 Then
                lReturn.ScheduledDate = aLastScheduled
                Return lReturn
            End If

            ' Units are matched case-sensitively against each FrequencyUnit's description string;
            ' an unmatched unit falls through to the final Else.
            If aFrequencyUnit.Equals(FrequencyUnit.Minutes.GetDescription()) Then

                Dim lDiff = aReferenceDate - aLastScheduled
                Dim lTotalMinutes = lDiff.TotalMinutes
                ' The stamp advances by whole periods only: last 10:00, reference 10:25, period 10
                ' gives 25 minutes, floor(2.5)*10 = 20, stamp 10:20, and 25 >= 10 assigns.
                Dim lTotalMinutesFull = Math.Floor(lTotalMinutes / Convert.ToDouble(aFrequencyValue)) * Convert.ToDouble(aFrequencyValue)
                lReturn.ScheduledDate = aLastScheduled.AddMinutes(lTotalMinutesFull)

                ' Xor with the inversion flag makes an inverted entity assign only while less than
                ' one period has passed; the stamp is advanced either way.
                If lTotalMinutes >= Convert.ToDouble(aFrequencyValue) Xor aInvertFrequency Then lReturn.ShouldAssign = True

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.Hours.GetDescription()) Then

                Dim lDiff = aReferenceDate - aLastScheduled
                Dim lTotalHours = lDiff.TotalHours
                ' Same snapping in hours: 7.5 hours with a period of 3 stamps last plus 6 hours
                ' and assigns.
                Dim lTotalHoursFull = Math.Floor(lTotalHours / Convert.ToDouble(aFrequencyValue)) * Convert.ToDouble(aFrequencyValue)
                lReturn.ScheduledDate = aLastScheduled.AddHours(lTotalHoursFull)

                If lTotalHours >= Convert.ToDouble(aFrequencyValue) Xor aInvertFrequency Then lReturn.ShouldAssign = True

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.Days.GetDescription()) Then

                Dim lDiff = aReferenceDate - aLastScheduled
                Dim lTotalDays = lDiff.TotalDays
                ' Days work alike: 10.2 days with a period of 7 stamps last plus 7 days.
                Dim lTotalDaysFull = Math.Floor(lTotalDays / Convert.ToDouble(aFrequencyValue)) * Convert.ToDouble(aFrequencyValue)
                lReturn.ScheduledDate = aLastScheduled.AddDays(lTotalDaysFull)

                If lTotalDays >= Convert.ToDouble(aFrequencyValue) Xor aInvertFrequency Then lReturn.ShouldAssign = True

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.Weeks.GetDescription()) Then

                ' -1 makes the first returned day open a new week.
                Dim lWeek As Decimal = -1
                Dim lCount As Integer = 0

                Dim lUnilab = New Common.UnilabCalendar(mSession)
                ' Only the dates are passed, so the time of day is ignored for weeks.
                Dim lDaysBetween As IQueryable(Of RndvWeekNr) = lUnilab.GetDaysBetween(aLastScheduled.Date, aReferenceDate.Date)

                Dim lBusinessDaysBetween = lDaysBetween _
                    .Select(Function(wk) New With {wk.DAY_OF_YEAR, wk.WEEK_NR}) _
                    .ToList()

                For i = 0 To lBusinessDaysBetween.Count - 1

                    Dim lbDay = lBusinessDaysBetween(i)

                    ' Counts each change of week number across the rows in the order returned.
                    ' Subtracting one turns weeks touched into boundaries crossed: weeks
                    ' 10,10,11,12 give 3, then 2. No rows give -1.
                    If lbDay.WEEK_NR <> lWeek Then
                        lCount += 1
                        lWeek = lbDay.WEEK_NR
                    End If
                Next
                lCount -= 1

                ' When they assign, the week-based and later units stamp the reference date itself
                ' rather than a rounded multiple.
                If lCount >= aFrequencyValue Xor aInvertFrequency Then
                    lReturn.ScheduledDate = aReferenceDate
                    lReturn.ShouldAssign = True
                Else
                    lReturn.ScheduledDate = aLastScheduled
                End If

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.Months.GetDescription()) Then

                ' The last schedule is moved to the first of its month, so only its year and month
                ' count.
                Dim lScheduledDate As New DateTimeOffset(New DateTime(aLastScheduled.Year, aLastScheduled.Month, 1))
                If aReferenceDate.Date.MonthsBetween(lScheduledDate.Date) >= Convert.ToDouble(aFrequencyValue) Xor aInvertFrequency Then
                    lReturn.ScheduledDate = aReferenceDate
                    lReturn.ShouldAssign = True
                Else
                    lReturn.ScheduledDate = aLastScheduled
                End If

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.FixedMonths.GetDescription()) Then

                ' Unlike Months, the full date of the last schedule is kept, so the day within the
                ' month matters.
                Dim lDate = CType(aLastScheduled.Date, DateTimeOffset)
                If aReferenceDate.Date.MonthsBetween(lDate.Date) >= Convert.ToDouble(aFrequencyValue) Xor aInvertFrequency Then
                    If aFrequencyValue <> 0 Then
                        lReturn.ScheduledDate = aReferenceDate
                        lReturn.ShouldAssign = True
                    Else
                        lReturn.ScheduledDate = aLastScheduled
                    End If
                Else
                    lReturn.ScheduledDate = aLastScheduled
                End If

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.Years.GetDescription()) Then

                ' Compares calendar years only: the last day of one year and the first day of the
                ' next differ by 1.
                If aReferenceDate.Year - aLastScheduled.Year >= aFrequencyValue Xor aInvertFrequency Then
                    If aFrequencyValue <> 0 Then
                        lReturn.ScheduledDate = aReferenceDate
                        lReturn.ShouldAssign = True
                    Else
                        lReturn.ScheduledDate = aLastScheduled
                    End If
                Else
                    lReturn.ScheduledDate = aLastScheduled
                End If

            ElseIf aFrequencyUnit.Equals(FrequencyUnit.FixedYears.GetDescription()) Then

                Dim lDate = CType(aLastScheduled.Date, DateTimeOffset)
                ' Whole years are the months divided by 12, rounded down: 23 months give 1.
                If Math.Floor(aReferenceDate.Date.MonthsBetween(lDate.Date) / 12) >= Convert.ToDouble(aFrequencyValue) Xor aInvertFrequency Then
                    If aFrequencyValue <> 0 Then
                        lReturn.ScheduledDate = aReferenceDate
                        lReturn.ShouldAssign = True
                    Else
                        lReturn.ScheduledDate = aLastScheduled
                    End If
                Else
                    lReturn.ScheduledDate = aLastScheduled
                End If
            Else

                ' An unknown unit throws ArgumentException, which EvaluateAssignmentFrequency
                ' passes on to its caller.
                Throw New ArgumentException(String.Format(Constants.CustomConstants.Culture, "The frequency unit {0} is not supported!", aFrequencyUnit))

            End If

            Return lReturn

        End Function

    End Class
End Namespace
