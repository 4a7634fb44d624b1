Imports RnD.BusinessLayer.EF.Scheduler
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

End Class
