' Date extensions: MonthsBetween turns the gap between two dates into a signed month count using
' DateTimeSpan.CompareDates, and Truncate drops ticks below a given resolution.
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF.Utilities

Namespace ExtensionMethods
Public Module DateExtensionMethods

    <Extension()>
    Public Function MonthsBetween(aDate1 As Date, aDate2 As Date) As Double

        ' The sign of this comparison becomes the sign of the result, so a later aDate1 gives a
        ' positive count.
        Dim lCompare As Integer = Date.Compare(aDate1, aDate2)
        Dim lMonths As Double
        If lCompare = 0 Then
            lMonths = 0
        Else
            Dim lSpan = DateTimeSpan.CompareDates(aDate1, aDate2)

            If aDate1.Day = aDate2.Day OrElse (aDate1.Day = Date.DaysInMonth(aDate1.Year, aDate1.Month) AndAlso aDate2.Day = Date.DaysInMonth(aDate2.Year, aDate2.Month)) Then
                ' Days left over are a month that AddMonths cut short at a month's end.
                Dim lWholeSpan = DateTimeSpan.CompareDates(aDate1.Date, aDate2.Date)
                lMonths = ((lWholeSpan.Years * 12) + lWholeSpan.Months + If(lWholeSpan.Days > 0, 1, 0)) * lCompare
            Else
                ' Leftover time becomes fractional days over a 31-day month; for example, 1 month,
                ' 15 days and 12 hours gives 1 + 15.5/31 = 1.5.
                lMonths = ((lSpan.Years * 12) + lSpan.Months + (lSpan.Days + (lSpan.Hours / 24) + (lSpan.Minutes / 1440) + (lSpan.Seconds / 86400) + (lSpan.Milliseconds / 86400000)) / 31) * lCompare
            End If
        End If

        Return lMonths

    End Function

    <Extension()>
    Public Function Truncate(aDate As Date, aResolution As Long) As Date
        ' Rounds down to a multiple of aResolution; for example, TimeSpan.TicksPerSecond drops the
        ' milliseconds. A zero resolution throws on Mod.
        Return aDate.AddTicks(-(aDate.Ticks Mod aResolution))
    End Function

End Module
End Namespace
