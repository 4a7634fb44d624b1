Namespace Common
    Public Interface IUnilabCalendar
        ''' <summary>
        ''' Each counter is returned as a Decimal for the given DateTimeOffset.
        ''' </summary>
        Function GetDayCounter(aReferenceDate As DateTimeOffset) As Decimal
        Function GetWeekCounter(aReferenceDate As DateTimeOffset) As Decimal
        Function GetMonthCounter(aReferenceDate As DateTimeOffset) As Decimal
        Function GetYearCounter(aReferenceDate As DateTimeOffset) As Decimal
    End Interface
End Namespace
