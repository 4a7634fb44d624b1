Namespace Common
    Public Interface IUnilabCalendar
        ''' <summary>
        ''' Each counter is returned as a Decimal for the given DateTimeOffset.
        ''' </summary>
        Function GetDayCounter(aReferenceDate As DateTimeOffset) As Decimal
        Function GetWeekCounter(aReferenceDate As DateTimeOffset) As Decimal
        Function GetMonthCounter(aReferenceDate As DateTimeOffset) As Decimal
        Function GetYearCounter(aReferenceDate As DateTimeOffset) As Decimal
        ''' <summary>
        ''' The calendar's week, year and day of week of a date, the day counter of the next day,
        ''' and the calendar days between two dates.
        ''' </summary>
        Function GetWeekNumber(aDate As DateTimeOffset) As Decimal
        Function GetYearNumber(aDate As DateTimeOffset) As Decimal
        Function GetDayOfWeek(aDate As DateTimeOffset) As Decimal
        Function GetNextDayCounter(aDate As DateTimeOffset) As Decimal
        Function GetDaysBetween(aEarlierDate As Date, aLaterDate As Date) As IQueryable(Of RnD.Model.EF.RndvWeekNr)
    End Interface
End Namespace
