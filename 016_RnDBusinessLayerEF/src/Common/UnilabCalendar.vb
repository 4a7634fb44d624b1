Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods


Namespace Common
    ''' <summary>
    ''' Implements the business layer to manage the unilab calendar
    ''' </summary>
    Public Class UnilabCalendar
        Inherits SessionObject
        Implements IUnilabCalendar

        ''' <summary>
        ''' All five counter methods share this one lock, so only one counter is read and increased
        ''' at a time within this process. Being a SyncLock, it does not coordinate other processes
        ''' using the same database.
        ''' </summary>
        Private Shared SGetNextDayCounterSyncObject As Object = New Object
        Private Shared Log As ILog = LogManager.GetLogger(GetType(UnilabCalendar))


        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


#Region "Public Methods"

        ''' <summary>
        ''' Returns the unilab week number for the given date
        ''' </summary>
        Public Function GetWeekNumber(ByVal aDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetWeekNumber

            '***** 1. Cut off the time - only dates are relevent here *****
            Dim lDate As Date = CutTimeFromDateTimeOffset(aDate)

            '***** 2. Get WeekNr according to the given date *****
            Dim lRndvWeekNr As RndvWeekNr = Session.Context.RndvWeekNr.FindFast(Session.Context, lDate)
            ' This throws BusinessException if the date has no calendar row, so the WEEK_NR read
            ' below never sees Nothing.
            CheckResult(lRndvWeekNr, lDate)

            Return lRndvWeekNr.WEEK_NR

        End Function


        ''' <summary>
        ''' Returns the unilab year number for a given date
        ''' </summary>
        Public Function GetYearNumber(ByVal aDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetYearNumber

            '***** 1. Cut off the time - only dates are relevent here *****
            Dim lDate As Date = CutTimeFromDateTimeOffset(aDate)

            '***** 2. Get WeekNr according to the given date *****
            Dim lRndvWeekNr As RndvWeekNr = Session.Context.RndvWeekNr.FindFast(Session.Context, lDate)
            CheckResult(lRndvWeekNr, lDate)

            Return lRndvWeekNr.YEAR_NR

        End Function


        ''' <summary>
        ''' Returns the unilab day of week for a given date
        ''' </summary>
        Public Function GetDayOfWeek(ByVal aDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetDayOfWeek

            '***** 1. Cut off the time - only dates are relevent here *****
            Dim lDate As Date = CutTimeFromDateTimeOffset(aDate)

            '***** 2. Get WeekNr according to the given date *****
            Dim lRndvWeekNr As RndvWeekNr = Session.Context.RndvWeekNr.FindFast(Session.Context, lDate)
            CheckResult(lRndvWeekNr, lDate)

            Return lRndvWeekNr.DAY_OF_WEEK

        End Function


        ''' <summary>
        ''' Increases the day counter for a given date an then returns the value of the counter.
        ''' </summary>
        Public Function GetNextDayCounter(ByVal aDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetNextDayCounter

            '***** 1. Cut off the time - only dates are relevent here *****
            Dim lDate As Date = CutTimeFromDateTimeOffset(aDate)

            ' This is declared outside the lock so the value can be returned after the lock is
            ' released.
            Dim lResult As Decimal

            '***** 2. Get DayCounter according to RndvWeekNr *****
            SyncLock SGetNextDayCounterSyncObject
                ' Counters are saved in a separate session created here rather than in Me.Session,
                ' with TransactionScopeOption.Suppress passed to the factory.
                Dim lLocalSession = GetLocalSession()
                Try
                    Dim lRndvWeekNr As RndvWeekNr = lLocalSession.Context.RndvWeekNr.FindFast(lLocalSession.Context, lDate)
                    CheckResult(lRndvWeekNr, lDate)

                    If (Not lRndvWeekNr.DAY_CNT.HasValue) Then
                        lRndvWeekNr.DAY_CNT = 0
                    End If

                    ' The value before the increase is returned. A row with no counter yet returns
                    ' 0 and stores 1, and the next call returns 1.
                    lResult = lRndvWeekNr.DAY_CNT.Value
                    lRndvWeekNr.DAY_CNT = lRndvWeekNr.DAY_CNT + 1

                    ' The save has to stay inside the lock so the next caller reads the increased
                    ' value.
                    lLocalSession.SaveChanges("GetNextDayCounter", False, False)

                Finally
                    ' This runs even when CheckResult throws, so the session is cleaned up and
                    ' nothing is saved for a missing date.
                    lLocalSession.CleanUp(False)
                End Try
            End SyncLock

            Return lResult

        End Function


        ''' <summary>
        ''' Returns the day counter
        ''' </summary>
        Public Function GetDayCounter(ByVal aReferenceDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetDayCounter

            Dim lResult As Decimal

            '***** 1. Get DayCounter according to RndvWeekNr *****
            SyncLock SGetNextDayCounterSyncObject
                Dim lLocalSession = GetLocalSession()
                Try
                    Dim lDate As Date = CutTimeFromDateTimeOffset(aReferenceDate)
                    Dim lRndvWeekNr As RndvWeekNr = lLocalSession.Context.RndvWeekNr.FindFast(lLocalSession.Context, lDate)
                    CheckResult(lRndvWeekNr, lDate)

                    If (Not lRndvWeekNr.DAY_CNT.HasValue) Then
                        lRndvWeekNr.DAY_CNT = 0
                    End If

                    ' Like GetNextDayCounter, this also increases and saves the day counter, and
                    ' it returns the value before the increase.
                    lResult = lRndvWeekNr.DAY_CNT.Value
                    lRndvWeekNr.DAY_CNT = lRndvWeekNr.DAY_CNT + 1

                    lLocalSession.SaveChanges("GetDayCounter", False, False)

                Finally
                    lLocalSession.CleanUp(False)
                End Try
            End SyncLock

            Return lResult

        End Function


        ''' <summary>
        ''' Returns the week counter
        ''' </summary>
        Public Function GetWeekCounter(ByVal aReferenceDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetWeekCounter

            Dim lResult As Decimal

            '***** 1. Get WeekCounter according to RndvWeekNr *****
            SyncLock SGetNextDayCounterSyncObject
                Dim lLocalSession = GetLocalSession()
                Try
                    Dim lDate As Date = CutTimeFromDateTimeOffset(aReferenceDate)
                    Dim lDayRndvWeekNr As RndvWeekNr = lLocalSession.Context.RndvWeekNr.FirstOrDefault(Function(aI) aI.DAY_OF_YEAR = lDate)
                    ' The week counter is kept only on the row with DAY_OF_WEEK 1 for the week and
                    ' year of the given date. That makes all days of one week share one counter.
                    Dim lRndvWeekNr As RndvWeekNr = lLocalSession.Context.RndvWeekNr.FirstOrDefault(Function(aI) aI.DAY_OF_WEEK = 1 AndAlso aI.WEEK_NR = lDayRndvWeekNr.WEEK_NR AndAlso aI.YEAR_NR = lDayRndvWeekNr.YEAR_NR)

                    If (Not lRndvWeekNr.WEEK_CNT.HasValue) Then
                        lRndvWeekNr.WEEK_CNT = 0
                    End If

                    lResult = lRndvWeekNr.WEEK_CNT.Value
                    lRndvWeekNr.WEEK_CNT = lRndvWeekNr.WEEK_CNT + 1

                    lLocalSession.SaveChanges("GetNextWeekCounter", False, False)

                Finally
                    lLocalSession.CleanUp(False)
                End Try
            End SyncLock

            Return lResult

        End Function


        ''' <summary>
        ''' Returns the month counter
        ''' </summary>
        Public Function GetMonthCounter(ByVal aReferenceDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetMonthCounter

            Dim lResult As Decimal

            '***** 1. Get MonthCounter according to RndvYearNr *****
            SyncLock SGetNextDayCounterSyncObject
                Dim lLocalSession = GetLocalSession()
                Try
                    Dim lDate As Date = CutTimeFromDateTimeOffset(aReferenceDate)
                    ' The month counter is kept on the RndvYearNr row for the first day of the
                    ' date's month. Any day of a month maps to that row.
                    Dim lRndvYearNr As RndvYearNr = lLocalSession.Context.RndvYearNr.FirstOrDefault(Function(aI) aI.MONTH_OF_YEAR.Year = lDate.Year AndAlso aI.MONTH_OF_YEAR.Month = lDate.Month AndAlso aI.MONTH_OF_YEAR.Day = 1)

                    If (Not lRndvYearNr.MONTH_CNT.HasValue) Then
                        lRndvYearNr.MONTH_CNT = 0
                    End If

                    lResult = lRndvYearNr.MONTH_CNT.Value
                    lRndvYearNr.MONTH_CNT = lRndvYearNr.MONTH_CNT + 1

                    lLocalSession.SaveChanges("GetNextMonthCounter", False, False)

                Finally
                    lLocalSession.CleanUp(False)
                End Try
            End SyncLock

            Return lResult

        End Function


        ''' <summary>
        ''' Returns the year counter
        ''' </summary>
        Public Function GetYearCounter(ByVal aReferenceDate As DateTimeOffset) As Decimal Implements IUnilabCalendar.GetYearCounter

            Dim lResult As Decimal

            '***** 1. Get YearCounter according to RndvYearNr *****
            SyncLock SGetNextDayCounterSyncObject
                Dim lLocalSession = GetLocalSession()
                Try
                    Dim lDate As Date = CutTimeFromDateTimeOffset(aReferenceDate)
                    ' The year counter is kept on the RndvYearNr row for the first of January of
                    ' the date's year.
                    Dim lRndvYearNr As RndvYearNr = lLocalSession.Context.RndvYearNr.FirstOrDefault(Function(aI) aI.MONTH_OF_YEAR.Year = lDate.Year AndAlso aI.MONTH_OF_YEAR.Month = 1 AndAlso aI.MONTH_OF_YEAR.Day = 1)

                    If (Not lRndvYearNr.YEAR_CNT.HasValue) Then
                        lRndvYearNr.YEAR_CNT = 0
                    End If

                    lResult = lRndvYearNr.YEAR_CNT.Value
                    lRndvYearNr.YEAR_CNT = lRndvYearNr.YEAR_CNT + 1

                    lLocalSession.SaveChanges("GetNextYearCounter", False, False)

                Finally
                    lLocalSession.CleanUp(False)
                End Try
            End SyncLock

            Return lResult

        End Function


        ''' <summary>
        ''' Returns all Weeknr-Entries between two given dates. In other words: A list of days.
        ''' </summary>
        ''' <param name="aEarlierDate">The earlier date</param>
        ''' <param name="aLaterDate">The later date</param>
        ''' <returns>The Weeknr-Entries in the given timerange.</returns>
        Public Function GetDaysBetween(ByVal aEarlierDate As Date, ByVal aLaterDate As Date) As IQueryable(Of RndvWeekNr) Implements IUnilabCalendar.GetDaysBetween

            ' Both bounds are inclusive and the result is sorted by day. The query is not run
            ' until it is enumerated, and it runs against Me.Session. Unlike the other methods,
            ' the bounds keep their time of day. If the earlier date is after the later one, the
            ' result is empty.
            Return (From wk As RndvWeekNr In Me.Session.Context.RndvWeekNr
                    Where wk.DAY_OF_YEAR >= aEarlierDate _
                    AndAlso wk.DAY_OF_YEAR <= aLaterDate
                    Order By wk.DAY_OF_YEAR)

        End Function


#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Logs and throws BusinessException(NO_CONTENT) when the calendar has no row for the date.
        ''' </summary>
        Private Shared Sub CheckResult(ByVal aInput As RndvWeekNr, ByVal aReferenceDate As DateTime)

            If (aInput Is Nothing) Then
                Log.Error($"The date {aReferenceDate.ToShortDateString} was not found in RndvWeekNr. Please check configuration!")
                Throw New BusinessException(BusinessError.NoRecords)
            End If

        End Sub


        ''' <summary>
        ''' Takes the calendar date in the value's own offset, not in UTC. For example, 00:30 at
        ''' +02:00 gives that day, even though in UTC it is still the previous day.
        ''' </summary>
        Private Function CutTimeFromDateTimeOffset(ByVal aDateTimeOffset As DateTimeOffset) As Date

            Return aDateTimeOffset.Date

        End Function


        Private Function GetLocalSession() As ISession(Of RnDConnection)

            Return SessionFactoryLocator.Factory.Create(Me.Session.ConnectionName, DatabaseAccessMode.ReadWrite, Me.Session.TimeZoneId, Transactions.TransactionScopeOption.Suppress, True, Nothing, Nothing, Me.Session, False)

        End Function


#End Region

    End Class
End Namespace
