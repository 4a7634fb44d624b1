Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The values DateAsString, DateTimeAsString and TimeAsString result as UTC time IN STRING FORMAT to be
''' used for example directly in comparisons. If you need UTC time as Date object use a method property instead.
''' To process/modify Date objects to achieve this kind of string you might use the other modifiers.
''' </summary>
''' <remarks></remarks>
Public Enum DateModifiers
    ''' <summary>
    ''' There are no explicit values, so members number from 0 in declaration order. Adding a member
    ''' anywhere but the end changes the numbers of the members after it.
    ''' </summary>
    TimeOnly
    DateOnly
    LocalPrefix
    DateTimeString
    DateString
    TimeString
    DateTimeDisplayString
    DateDisplayString
    TimeDisplayString
    DateStringLocal
    DateTimeExcelModifier
    DateExcelModifier
    DateTimeOADateModifier
    DateOADateModifier
    YearsBetween
    DateTimeWithHoursAndMinutesOnly
    DateTimeWithMinutesOnly
    DateWithHoursAndMinutesOnly
    TimeOnlyLocal
    HoursAndMinutesOnly
    DateTimeWithoutMilliseconds
    FullDay
End Enum
