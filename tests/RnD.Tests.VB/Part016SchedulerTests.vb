Imports System.Reflection
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.EF.Scheduler
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports Xunit

Public Class Part016SchedulerTests

    ''' <summary>The start and end of a recurrence rule are UTC timestamps that end in one Z, the form a recurrence parser reads.</summary>
    <Fact>
    Public Sub ValidRuleString_WritesTheDatesAsUtcTimestamps()
        Dim lStart As New DateTimeOffset(2024, 3, 5, 9, 30, 0, TimeSpan.Zero)
        Dim lRule = New SchedulerEventUtils().ToValidRuleString(lStart, lStart.AddHours(1), "FREQ=DAILY;COUNT=2", Nothing)
        Assert.Equal("DTSTART:20240305T093000Z" & vbCrLf & "DTEND:20240305T103000Z" & vbCrLf & "RRULE:FREQ=DAILY;COUNT=2" & vbCrLf, lRule)
    End Sub

    ''' <summary>A timestamp naming a day its month lacks gives no date.</summary>
    <Fact>
    Public Sub ParseDateTime_OfADayPastTheEndOfItsMonth_GivesNothing()
        Assert.Null(SchedulerEventUtils.ParseDateTime("20230230T120000Z"))
    End Sub

    ''' <summary>An inverted frequency turns the answer round: assign-once then does not assign, never-assign does, and every 7 days assigns 2 days after the last time.</summary>
    <Theory>
    <InlineData(FrequencyType.Once, False)>
    <InlineData(FrequencyType.Manual, True)>
    <InlineData(FrequencyType.TimeBased, True)>
    Public Sub AnInvertedFrequency_GivesTheOppositeAnswer(aType As FrequencyType, aExpected As Boolean)
        Dim lFrequency = DirectCast(Activator.CreateInstance(GetType(Frequency), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {Nothing}, Nothing), Frequency)
        Dim lLast As New DateTimeOffset(2024, 3, 1, 0, 0, 0, TimeSpan.Zero)
        Dim lEntity As New RndvStIp With {.FREQ_TP = aType, .FREQ_VAL = 7D, .FREQ_UNIT = "DD", .LAST_SCHED = lLast, .INVERT_FREQ = NullableBool.True}
        Assert.Equal(aExpected, lFrequency.EvaluateAssignmentFrequency(ObjectType.SampleType, 1D, lEntity, lLast.AddDays(2)).EvaluationResult)
    End Sub

End Class
