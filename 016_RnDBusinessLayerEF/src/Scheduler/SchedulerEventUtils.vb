' Builds and edits iCalendar-style recurrence text. ToValidRuleString writes DTSTART, DTEND and
' RRULE lines, then an EXDATE line when there are exception dates. Exception lists are carried as
' comma-joined DateTimeOffset strings. The add and remove methods read and write those lists in
' the round-trip "o" format. FormatDateTime turns each date into UTC basic form for the rule text.
' ParseDateTime reads that UTC form back into a Date.
Imports System.Text
Imports System.Text.RegularExpressions
Imports RnD.Common

Namespace Scheduler
  Public Class SchedulerEventUtils

    ''' <summary>
    ''' Shared by every parse and join, so stored exception strings must use this exact separator.
    ''' </summary>
    Private EXCEPTION_DATE_SEPARATOR As String = ","

    Public Function ToValidRuleString(date1 As DateTimeOffset, date2 As DateTimeOffset, rule As String, aException As String) As String
      Dim strBuilder As New StringBuilder

      ' Each line ends with CRLF, and both bounds are converted to UTC first, so DTSTART and DTEND
      ' always carry a trailing Z.
      strBuilder.AppendFormat("DTSTART:{0}" & vbCrLf, FormatDateTime(date1, True, True))
      strBuilder.AppendFormat("DTEND:{0}" & vbCrLf, FormatDateTime(date2, True, True))

      strBuilder.AppendFormat("RRULE:{0}" & vbCrLf, rule)

      ' Adds nothing when the exception string is null or empty, so the text then ends after the
      ' RRULE line.
      strBuilder.Append(FormatExceptions(aException, True))

      Return strBuilder.ToString
    End Function

    Public Function RemoveFromExceptionList(ByVal aDateToRemove As DateTimeOffset, aExceptionsString As String) As String

      Dim myList As List(Of DateTimeOffset) = ParseExceptionListString(aExceptionsString)

      ' Matching uses only the date part in each value's own offset, so every entry on that
      ' calendar day is removed whatever its time.
      myList.RemoveAll(Function(x) x.Date = aDateToRemove.Date)

      Return Join(myList.Select(Function(x) x.ToString("o")).ToArray, EXCEPTION_DATE_SEPARATOR)
    End Function
    Public Function AddToExceptionList(ByVal aDateToAdd As DateTimeOffset, aTimeToAdd As DateTimeOffset, aExceptionsString As String) As String

      Dim myList As New List(Of DateTimeOffset)

      If Not String.IsNullOrEmpty(aExceptionsString) Then
        myList = Split(aExceptionsString, EXCEPTION_DATE_SEPARATOR).Select(Function(x) DateTimeOffset.Parse(x)).ToList
      End If

      ' At most one exception is kept per calendar day; the date is compared in each value's own
      ' offset.
      If Not myList.Any(Function(x) x.Date.Equals(aDateToAdd.Date)) Then
        ' Takes the day from aDateToAdd but the hour, minute, second and offset from aTimeToAdd.
        ' Milliseconds are dropped.
        myList.Add(New DateTimeOffset(aDateToAdd.Year, aDateToAdd.Month, aDateToAdd.Day, aTimeToAdd.Hour, aTimeToAdd.Minute, aTimeToAdd.Second, aTimeToAdd.Offset))
        Return String.Join(EXCEPTION_DATE_SEPARATOR, myList.Select(Function(x) x.ToString("o")))
      Else
        ' The input string is returned exactly as given, without being reserialised to the "o"
        ' format.
        Return aExceptionsString
      End If

    End Function

    Public Shared Function ParseDateTime(ByVal input As String) As Date?

      Dim strict = True

      ' Null or empty input gives Nothing rather than an exception.
      If String.IsNullOrEmpty(input) Then Return Nothing

      ' Match based on a literal 'Z' to mark the time as UTC.
      Dim match As Match = Regex.Match(input, "^(\d{4})(\d{2})(\d{2})T(\d{2})(\d{2})(\d{2})(Z)(.*)$", RegexOptions.IgnoreCase)
      If match.Success Then
        Dim year As Integer = Integer.Parse(match.Groups(1).Value)
        Dim month As Integer = Integer.Parse(match.Groups(2).Value)
        Dim day As Integer = Integer.Parse(match.Groups(3).Value)
        Dim hour As Integer = Integer.Parse(match.Groups(4).Value)
        Dim minute As Integer = Integer.Parse(match.Groups(5).Value)
        Dim second As Integer = Integer.Parse(match.Groups(6).Value)


        ' Sanity check
        If strict And _
          IsValidValue(year, 1900, 2900) And _
          IsValidValue(month, 1, 12) And _
          IsValidValue(day, 1, If(IsValidValue(month, 1, 12) AndAlso year >= 1, Date.DaysInMonth(year, month), 31)) And _
          IsValidValue(hour, 0, 23) And _
          IsValidValue(minute, 0, 59) And _
          IsValidValue(second, 0, 59) Then
          ' The check above uses And, which evaluates every operand. The day bound therefore falls
          ' back to 31 when the month is out of range, so DaysInMonth is never called with an
          ' invalid month.
          Return New Date(year, month, day, hour, minute, second, 0, DateTimeKind.Utc)
        End If

      End If

      Return Nothing

    End Function

    Private Shared Function IsValidValue(Of T As IComparable)(ByVal value As T, _
                                                      ByVal minValue As T, _
                                                      ByVal maxValue As T) As Boolean
      Return (value.CompareTo(minValue) >= 0) AndAlso (value.CompareTo(maxValue) <= 0)
    End Function

    Private Function FormatExceptions(ByVal exceptions As String, Optional ByVal includeEXDATE As Boolean = True) As String
      Dim DateList = ParseExceptionListString(exceptions)

      ' With an empty list, no EXDATE line is written.
      If DateList.Count = 0 Then
        Return String.Empty
      End If

      Dim array(0 To DateList.Count - 1) As String
      For i = 0 To DateList.Count - 1
        array(i) = FormatDateTime(DateList(i), True, True)
      Next
      If includeEXDATE Then
        Return String.Format("EXDATE:{0}" & vbCrLf, String.Join(EXCEPTION_DATE_SEPARATOR, array))
      Else
        Return String.Join(EXCEPTION_DATE_SEPARATOR, array)
      End If

    End Function


    Private Function ParseExceptionListString(ByVal exceptions As String) As List(Of DateTimeOffset)
      Dim DateList As New List(Of DateTimeOffset)

      If Not String.IsNullOrEmpty(exceptions) Then
        ' Each piece goes through DateTimeOffset.Parse, so one malformed entry throws for the
        ' whole list.
        DateList = Split(exceptions, EXCEPTION_DATE_SEPARATOR).Select(Function(x) DateTimeOffset.Parse(x)).ToList
      End If

      Return DateList
    End Function

    Private Function FormatDateTime(ByVal dateArgument As DateTimeOffset, ByVal containsTime As Boolean, Optional ByVal utc As Boolean = True) As String
      Dim universalDate = dateArgument.ToUniversalTime
      ' The empty quoted literals emit nothing. For example, 14:30:00 at offset +02:00 becomes a
      ' string ending in T123000Z.
      Return universalDate.ToString("yyyy''MM''dd'T'HH''mm''ss'''Z'")
    End Function

  End Class


End Namespace
