' Works out the calendar distance between two dates as years, months and days, plus the leftover
' hours, minutes, seconds and milliseconds. CompareDates first orders the two dates. It then walks
' back from the later date in a fixed sequence of phases: whole years, then whole months, then
' whole days. Each phase stops as soon as one more step would pass the earlier date. The time left
' under a day is read from the difference that remains. The constructors only store values, and
' the result cannot be changed after it is built.
Namespace Utilities
Public Class DateTimeSpan
  ''' <summary>
  ''' The numeric order is the order the loop in CompareDates runs through; Done ends the loop.
  ''' </summary>
  Private Enum Phase As Integer
    Years = 0
    Months = 1
    Days = 2
    Done = 3
  End Enum

  ''' <summary>
  ''' Hours, minutes, seconds and milliseconds are set to zero for a date-only span.
  ''' </summary>
  Public Sub New(ByVal years As Integer, ByVal months As Integer, ByVal days As Integer)
    mYears = years
    mMonths = months
    mDays = days
    mHours = 0
    mMinutes = 0
    mSeconds = 0
    mMilliseconds = 0
  End Sub

  Public Sub New(ByVal years As Integer, ByVal months As Integer, ByVal days As Integer, ByVal hours As Integer, ByVal minutes As Integer, ByVal seconds As Integer)
    mYears = years
    mMonths = months
    mDays = days
    mHours = hours
    mMinutes = minutes
    mSeconds = seconds
    mMilliseconds = 0
  End Sub

  Public Sub New(ByVal years As Integer, ByVal months As Integer, ByVal days As Integer, ByVal hours As Integer, ByVal minutes As Integer, ByVal seconds As Integer, ByVal milliseconds As Integer)
    mYears = years
    mMonths = months
    mDays = days
    mHours = hours
    mMinutes = minutes
    mSeconds = seconds
    mMilliseconds = milliseconds
  End Sub

  Private ReadOnly mYears As Integer
  Public ReadOnly Property Years As Integer
    Get
      Return mYears
    End Get
  End Property

  Private ReadOnly mMonths As Integer
  Public ReadOnly Property Months As Integer
    Get
      Return mMonths
    End Get
  End Property

  Private ReadOnly mDays As Integer
  Public ReadOnly Property Days As Integer
    Get
      Return mDays
    End Get
  End Property

  Private ReadOnly mHours As Integer
  Public ReadOnly Property Hours As Integer
    Get
      Return mHours
    End Get
  End Property

  Private ReadOnly mMinutes As Integer
  Public ReadOnly Property Minutes As Integer
    Get
      Return mMinutes
    End Get
  End Property

  Private ReadOnly mSeconds As Integer
  Public ReadOnly Property Seconds As Integer
    Get
      Return mSeconds
    End Get
  End Property

  Private ReadOnly mMilliseconds As Integer
  Public ReadOnly Property Milliseconds As Integer
    Get
      Return mMilliseconds
    End Get
  End Property

  ''' <summary>
  ''' The argument order does not matter, and equal dates give an all-zero span. For example, date1
  ''' = 2020-01-31 00:00 and date2 = 2020-03-01 10:00 gives 0 years, 1 month, 1 day and 10 hours.
  ''' The year step back would land on 2019-03-01, which is too early. One month back lands on
  ''' 2020-02-01 10:00, one day back on 2020-01-31 10:00, and 10:00 is what remains.
  ''' </summary>
  Public Shared Function CompareDates(ByVal date1 As Date, ByVal date2 As Date) As DateTimeSpan
    If (Date.Compare(date2, date1) < 0) Then
      Dim sub_temp As Date = date1
      date1 = date2
      date2 = sub_temp
    End If

    Dim current As Date = date2
    Dim yearCount As Integer = 0
    Dim monthCount As Integer = 0
    Dim dayCount As Integer = 0

    Dim currentPhase As Phase = Phase.Years
    Dim span As DateTimeSpan = Nothing

    Do While (currentPhase <> Phase.Done)
      Select Case currentPhase
        Case Phase.Years
          ' The Year = 1 check keeps AddYears(-1) from going below the earliest DateTime, where it
          ' would throw.
          If (current.Year = 1) OrElse (Date.Compare(current.AddYears(-1), date1) < 0) Then
            currentPhase = Phase.Months
          Else
            current = current.AddYears(-1)
            yearCount += 1
          End If
        Case Phase.Months
          ' AddMonths clamps to the last valid day. Stepping back from 31 March gives the end of
          ' February, and later steps start from that clamped day.
          If (Date.Compare(current.AddMonths(-1), date1) < 0) Then
            currentPhase = Phase.Days
          Else
            current = current.AddMonths(-1)
            monthCount += 1
          End If
        Case Phase.Days
          If (Date.Compare(current.AddDays(-1), date1) < 0) Then
            ' The remainder is always less than one day here, because one more day back would pass
            ' date1. Its Days part is therefore zero and is not needed.
            Dim remainder As TimeSpan = current - date1
            span = New DateTimeSpan(yearCount, monthCount, dayCount, remainder.Hours, remainder.Minutes, remainder.Seconds, remainder.Milliseconds)
            currentPhase = Phase.Done
          Else
            current = current.AddDays(-1)
            dayCount += 1
          End If
      End Select
    Loop

    Return span
  End Function

End Class
End Namespace
