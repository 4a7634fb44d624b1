/*
 * Computes the next run of a recurring schedule from a unit string, an amount and the last run,
 * working in a given time zone. GetNextDate steps the last run forward by whole increments until
 * it passes now, then takes one more step if now already lies in the upfront-warning-to-grace
 * window of that date. GetNextTimeOutDate instead steps until the date's grace end is after now.
 * GetNextUpfrontStartDate and GetNextGraceEndDate shift a date back or forward by a warning or
 * grace amount and define the window that FallsDuringValidationPeriod tests. Now comes from the
 * overridable GetCurrentDateTime, and an unknown unit throws BusinessException.
 */
using System;
using RnD.Common.Enums;
using RnD.Common.Exceptions;

namespace RnD.Common.Schedulers
{
    public class TimeBasedScheduler
    {
        /// <summary>
        /// Example with Days, value 2, no warning or grace: last run Monday 10:00, now Wednesday
        /// 11:00. The first step gives Wednesday 10:00, which is not after now, so one more step
        /// gives Friday 10:00, which is returned after the time-zone correction.
        /// </summary>
        public DateTimeOffset GetNextDate(string aFrequencyUnit, decimal aFrequencyValue, DateTimeOffset? aLastScheduled,
            TimeZoneInfo aSchedulingTimeZone,
            NullableBool aWarnUpfront, string aUpfrontUnit, decimal? aUpfrontValue, NullableBool aWarnGrace, string aGraceUnit, decimal? aGraceValue)
        {
            // Despite the name, this holds the current instant expressed in the scheduling zone's
            // offset; DateTimeOffset comparisons use the instant, so the offset only matters for
            // the wall-clock arithmetic and the DayOfWeek checks below.
            var vUtcNow = TimeZoneInfo.ConvertTime(GetCurrentDateTime(), aSchedulingTimeZone);
            // Without a previous run the schedule starts from now, so the first result is one
            // increment after now.
            var vLastScheduled = TimeZoneInfo.ConvertTime(aLastScheduled.HasValue ? aLastScheduled.Value : vUtcNow, aSchedulingTimeZone);
            // Days, hours and minutes accept fractions through this double, for example 1.5 days
            // adds 36 hours; months and years use truncated integers instead.
            var vIncrement = decimal.ToDouble(aFrequencyValue);

            // A future last date is returned as is unless now already sits inside its
            // upfront-to-grace window; in that case the code falls through and moves to a later
            // occurrence.
            if (vLastScheduled > vUtcNow && !FallsDuringValidationPeriod(vUtcNow, vLastScheduled, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                return vLastScheduled;

            DateTimeOffset vNextDate;
            // Each branch steps forward by whole increments until past now. A zero or negative
            // increment makes these loops never end unless the branch rejects it first.
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Days.GetDescription()))
            {
                vNextDate = vLastScheduled.AddDays(vIncrement);
                // Throws only when the first step is not after now; if it already is, a
                // non-positive increment is accepted and the loop below never runs.
                RejectIncrementThatNeverPassesNow(vIncrement, vNextDate, vUtcNow, aFrequencyValue);
                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddDays(vIncrement);
                }

                // When now lies inside the warning or grace window around the chosen date, that
                // date is skipped by one more increment.
                if (FallsDuringValidationPeriod(vUtcNow, vNextDate, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                    vNextDate = vNextDate.AddDays(vIncrement);

                return ConvertDateToCorrectTimeZoneIfNeeded(vNextDate, aSchedulingTimeZone);
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Hours.GetDescription()))
            {
                vNextDate = vLastScheduled.AddHours(vIncrement);
                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddHours(vIncrement);
                }

                if (FallsDuringValidationPeriod(vUtcNow, vNextDate, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                    vNextDate = vNextDate.AddHours(vIncrement);

                return ConvertDateToCorrectTimeZoneIfNeeded(vNextDate, aSchedulingTimeZone);
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Minutes.GetDescription()))
            {
                vNextDate = vLastScheduled.AddMinutes(vIncrement);
                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddMinutes(vIncrement);
                }

                if (FallsDuringValidationPeriod(vUtcNow, vNextDate, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                    vNextDate = vNextDate.AddMinutes(vIncrement);

                return ConvertDateToCorrectTimeZoneIfNeeded(vNextDate, aSchedulingTimeZone);
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Months.GetDescription()))
            {
                // Months and years truncate the decimal toward zero, so 1.5 becomes 1 and 0.5
                // becomes 0, which is rejected when stepping is needed.
                var vMonthIncrement = decimal.ToInt32(aFrequencyValue);
                vNextDate = vLastScheduled.AddMonths(vMonthIncrement);
                RejectIncrementThatNeverPassesNow(vMonthIncrement, vNextDate, vUtcNow, aFrequencyValue);
                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddMonths(vMonthIncrement);
                }

                if (FallsDuringValidationPeriod(vUtcNow, vNextDate, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                    vNextDate = vNextDate.AddMonths(vMonthIncrement);

                return ConvertDateToCorrectTimeZoneIfNeeded(vNextDate, aSchedulingTimeZone);
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Weeks.GetDescription()))
            {
                // Zero or one gives a one-day step; any other value n gives (n - 1) * 8 days, so 2
                // gives 8 and 3 gives 16. Starting on a Monday with value 2, adding 8 days lands
                // on a Tuesday and the Monday snap below adds six more, two weeks in all.
                var vWeekIncrement = (vIncrement.Equals(0) || vIncrement.Equals(1)) ? 1 : (vIncrement - 1) * 8;
                vNextDate = vLastScheduled.AddDays(vWeekIncrement);
                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddDays(vWeekIncrement);
                }

                // Moves forward at most six days to the next Monday, or not at all if the date is
                // already a Monday, so the result stays after now.
                while (vNextDate.DayOfWeek != DayOfWeek.Monday)
                {
                    vNextDate = vNextDate.AddDays(1);
                }

                if (FallsDuringValidationPeriod(vUtcNow, vNextDate, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                {
                    vNextDate = vNextDate.AddDays(vWeekIncrement);
                    // The extra step can leave Monday, so the date is snapped again.
                    while (vNextDate.DayOfWeek != DayOfWeek.Monday)
                    {
                        vNextDate = vNextDate.AddDays(1);
                    }
                }

                return ConvertDateToCorrectTimeZoneIfNeeded(vNextDate, aSchedulingTimeZone);
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Years.GetDescription()))
            {
                var vYearIncrement = decimal.ToInt32(aFrequencyValue);
                vNextDate = vLastScheduled.AddYears(vYearIncrement);
                RejectIncrementThatNeverPassesNow(vYearIncrement, vNextDate, vUtcNow, aFrequencyValue);
                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddYears(vYearIncrement);
                }

                if (FallsDuringValidationPeriod(vUtcNow, vNextDate, aWarnUpfront, aUpfrontUnit, aUpfrontValue, aWarnGrace, aGraceUnit, aGraceValue))
                    vNextDate = vNextDate.AddYears(vYearIncrement);

                return ConvertDateToCorrectTimeZoneIfNeeded(vNextDate, aSchedulingTimeZone);
            }
            // Units are matched with ordinal, case-sensitive string.Equals against the
            // FrequencyUnit descriptions, so any other spelling or casing ends here.
            throw new BusinessException(string.Format("{0} is not a valid frequency unit for a time based scheduler", aFrequencyUnit));
        }

        /// <summary>
        /// Finds the next occurrence whose grace period has not ended yet, so the result may lie
        /// before now while its grace still runs. Unlike GetNextDate, results here are not passed
        /// through ConvertDateToCorrectTimeZoneIfNeeded and no warning window is considered.
        /// </summary>
        public DateTimeOffset GetNextTimeOutDate(string aFrequencyUnit, decimal aFrequencyValue, DateTimeOffset? aLastScheduled,
            TimeZoneInfo aSchedulingTimeZone,
            NullableBool aWarnGrace, string aGraceUnit, decimal? aGraceValue)
        {
            var vUtcNow = TimeZoneInfo.ConvertTime(GetCurrentDateTime(), aSchedulingTimeZone);
            var vLastScheduled = TimeZoneInfo.ConvertTime(aLastScheduled.HasValue ? aLastScheduled.Value : vUtcNow, aSchedulingTimeZone);
            // Grace end of the last run; without grace enabled it equals the last run itself.
            var vGraceEnd = (aWarnGrace == NullableBool.True && aGraceValue.HasValue) ? GetNextGraceEndDate(vLastScheduled, aGraceUnit, aGraceValue.Value) : vLastScheduled;
            var vIncrement = decimal.ToDouble(aFrequencyValue);

            // While the last run's grace is still open, the last run remains the current timeout
            // date.
            if (vGraceEnd > vUtcNow)
                return vLastScheduled;

            DateTimeOffset vNextDate;
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Days.GetDescription()))
            {
                vNextDate = vLastScheduled.AddDays(vIncrement);
                RejectIncrementThatNeverPassesNow(vIncrement, vNextDate, vUtcNow, aFrequencyValue);
                // Example with Days, value 1, grace 2 hours: last run yesterday 09:00, now today
                // 10:00. The last grace end, yesterday 11:00, is past, so the next date is today
                // 09:00 with grace end today 11:00, which is after now; today 09:00 is returned
                // even though it is before now.
                if (aWarnGrace == NullableBool.True && aGraceValue.HasValue)
                {
                    var vGraceEndDate = GetNextGraceEndDate(vNextDate, aGraceUnit, aGraceValue.Value);
                    // The grace end is advanced by the frequency increment rather than recomputed
                    // from the grace unit.
                    while (vGraceEndDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddDays(vIncrement);
                        vGraceEndDate = vGraceEndDate.AddDays(vIncrement);
                    }
                    return vNextDate;
                }

                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddDays(vIncrement);
                }
                return vNextDate;
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Hours.GetDescription()))
            {
                vNextDate = vLastScheduled.AddHours(vIncrement);
                if (aWarnGrace == NullableBool.True && aGraceValue.HasValue)
                {
                    var vGraceEndDate = GetNextGraceEndDate(vNextDate, aGraceUnit, aGraceValue.Value);
                    while (vGraceEndDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddHours(vIncrement);
                        vGraceEndDate = vGraceEndDate.AddHours(vIncrement);
                    }
                    return vNextDate;
                }

                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddHours(vIncrement);
                }
                return vNextDate;
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Minutes.GetDescription()))
            {
                vNextDate = vLastScheduled.AddMinutes(vIncrement);
                if (aWarnGrace == NullableBool.True && aGraceValue.HasValue)
                {
                    var vGraceEndDate = GetNextGraceEndDate(vNextDate, aGraceUnit, aGraceValue.Value);
                    while (vGraceEndDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddMinutes(vIncrement);
                        vGraceEndDate = vGraceEndDate.AddMinutes(vIncrement);
                    }
                    return vNextDate;
                }

                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddMinutes(vIncrement);
                }
                return vNextDate;
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Months.GetDescription()))
            {
                var vMonthIncrement = decimal.ToInt32(aFrequencyValue);
                vNextDate = vLastScheduled.AddMonths(vMonthIncrement);
                RejectIncrementThatNeverPassesNow(vMonthIncrement, vNextDate, vUtcNow, aFrequencyValue);
                if (aWarnGrace == NullableBool.True && aGraceValue.HasValue)
                {
                    var vGraceEndDate = GetNextGraceEndDate(vNextDate, aGraceUnit, aGraceValue.Value);
                    while (vGraceEndDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddMonths(vMonthIncrement);
                        vGraceEndDate = vGraceEndDate.AddMonths(vMonthIncrement);
                    }
                    return vNextDate;
                }

                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddMonths(vMonthIncrement);
                }
                return vNextDate;
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Weeks.GetDescription()))
            {
                var vWeekIncrement = (vIncrement.Equals(0) || vIncrement.Equals(1)) ? 1 : (vIncrement - 1) * 8;
                vNextDate = vLastScheduled.AddDays(vWeekIncrement);
                if (aWarnGrace == NullableBool.True && aGraceValue.HasValue)
                {
                    var vGraceEndDate = GetNextGraceEndDate(vNextDate, aGraceUnit, aGraceValue.Value);
                    while (vGraceEndDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddDays(vWeekIncrement);
                        vGraceEndDate = vGraceEndDate.AddDays(vWeekIncrement);
                    }
                }
                else
                {
                    while (vNextDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddDays(vWeekIncrement);
                    }
                }
                
                // The Monday snap comes after either loop, so in the grace path the date can move
                // forward up to six days past the one whose grace end was checked.
                while (vNextDate.DayOfWeek != DayOfWeek.Monday)
                {
                    vNextDate = vNextDate.AddDays(1);
                }
                
                return vNextDate;
            }
            if (string.Equals(aFrequencyUnit, FrequencyUnit.Years.GetDescription()))
            {
                var vYearIncrement = decimal.ToInt32(aFrequencyValue);
                vNextDate = vLastScheduled.AddYears(vYearIncrement);
                RejectIncrementThatNeverPassesNow(vYearIncrement, vNextDate, vUtcNow, aFrequencyValue);
                if (aWarnGrace == NullableBool.True && aGraceValue.HasValue)
                {
                    var vGraceEndDate = GetNextGraceEndDate(vNextDate, aGraceUnit, aGraceValue.Value);
                    while (vGraceEndDate <= vUtcNow)
                    {
                        vNextDate = vNextDate.AddYears(vYearIncrement);
                        vGraceEndDate = vGraceEndDate.AddYears(vYearIncrement);
                    }
                    return vNextDate;
                }

                while (vNextDate <= vUtcNow)
                {
                    vNextDate = vNextDate.AddYears(vYearIncrement);
                }
                return vNextDate;
            }
            throw new BusinessException(string.Format("{0} is not a valid frequency unit for a time based scheduler", aFrequencyUnit));
        }

        /// <summary>
        /// Moves the date back by the warning amount. Days, hours and minutes keep fractions;
        /// months and years truncate the negated value toward zero, so 1.9 months moves back one
        /// month.
        /// </summary>
        public DateTimeOffset GetNextUpfrontStartDate(DateTimeOffset aNextDate, string aUpfrontUnit, decimal aUpfrontValue)
        {
            var vUpfrontValue = decimal.Negate(aUpfrontValue);
            var vUpfrontOffset = decimal.ToDouble(vUpfrontValue);
            if (string.Equals(aUpfrontUnit, FrequencyUnit.Days.GetDescription()))
                return aNextDate.AddDays(vUpfrontOffset);
            if (string.Equals(aUpfrontUnit, FrequencyUnit.Hours.GetDescription()))
                return aNextDate.AddHours(vUpfrontOffset);
            if (string.Equals(aUpfrontUnit, FrequencyUnit.Minutes.GetDescription()))
                return aNextDate.AddMinutes(vUpfrontOffset);
            if (string.Equals(aUpfrontUnit, FrequencyUnit.Months.GetDescription()))
                return aNextDate.AddMonths(decimal.ToInt32(vUpfrontValue));
            if (string.Equals(aUpfrontUnit, FrequencyUnit.Weeks.GetDescription()))
            {
                var vWeekValue = decimal.ToDouble(aUpfrontValue);
                if (vWeekValue.Equals(0))
                    vWeekValue = 1;
                // Zero and one both give no shift before snapping; 2 moves back 8 days. From a
                // Wednesday with value 2, 8 days back is a Tuesday, then one more day back reaches
                // Monday.
                var vWeekOffset = (vWeekValue - 1) * 8;
                var vAdjustedValue = aNextDate.AddDays(vWeekOffset * -1);
                // Snapping goes backward here, so the start lies on or before the shifted date.
                while (vAdjustedValue.DayOfWeek != DayOfWeek.Monday)
                {
                    vAdjustedValue = vAdjustedValue.AddDays(-1);
                }
                return vAdjustedValue;
            }
            if (string.Equals(aUpfrontUnit, FrequencyUnit.Years.GetDescription()))
                return aNextDate.AddYears(decimal.ToInt32(vUpfrontValue));
            throw new BusinessException(string.Format("{0} is not a valid upfront frequency unit for a time based scheduler", aUpfrontUnit));
        }
        
        /// <summary>
        /// Mirror of GetNextUpfrontStartDate that moves forward by the grace amount, with the same
        /// truncation for months and years.
        /// </summary>
        public DateTimeOffset GetNextGraceEndDate(DateTimeOffset aNextDate, string aGraceUnit, decimal aGraceValue)
        {
            var vGraceOffset = decimal.ToDouble(aGraceValue);
            if (string.Equals(aGraceUnit, FrequencyUnit.Days.GetDescription()))
                return aNextDate.AddDays(vGraceOffset);
            if (string.Equals(aGraceUnit, FrequencyUnit.Hours.GetDescription()))
                return aNextDate.AddHours(vGraceOffset);
            if (string.Equals(aGraceUnit, FrequencyUnit.Minutes.GetDescription()))
                return aNextDate.AddMinutes(vGraceOffset);
            if (string.Equals(aGraceUnit, FrequencyUnit.Months.GetDescription()))
                return aNextDate.AddMonths(decimal.ToInt32(aGraceValue));
            if (string.Equals(aGraceUnit, FrequencyUnit.Weeks.GetDescription()))
            {
                if (vGraceOffset.Equals(0))
                    vGraceOffset = 1;
                // Value 1 gives no shift, so a Friday date snaps forward to the following Monday;
                // value 2 adds 8 days before snapping forward.
                var vWeekOffset = (vGraceOffset - 1) * 8;
                var vAdjustedValue = aNextDate.AddDays(vWeekOffset);
                while (vAdjustedValue.DayOfWeek != DayOfWeek.Monday)
                {
                    vAdjustedValue = vAdjustedValue.AddDays(1);
                }
                return vAdjustedValue;
            }
            if (string.Equals(aGraceUnit, FrequencyUnit.Years.GetDescription()))
                return aNextDate.AddYears(decimal.ToInt32(aGraceValue));
            throw new BusinessException(string.Format("{0} is not a valid grace frequency unit for a time based scheduler.", aGraceUnit));
        }

        /// <summary>
        /// The window runs from the upfront start to the grace end, inclusive at both ends. With
        /// neither option enabled it shrinks to aNextDate alone, so the result is true only when
        /// now equals that date exactly. Example: next 12:00, 30-minute warning, no grace: now
        /// 11:45 gives true, 12:01 gives false.
        /// </summary>
        protected bool FallsDuringValidationPeriod(DateTimeOffset aUtcNow, DateTimeOffset aNextDate,
            NullableBool aWarnUpfront, string aUpfrontUnit, decimal? aUpfrontValue,
            NullableBool aWarnGrace, string aGraceUnit, decimal? aGraceValue)
        {
            var vUpfrontStart = (aWarnUpfront == NullableBool.True && aUpfrontValue.HasValue)? GetNextUpfrontStartDate(aNextDate, aUpfrontUnit, aUpfrontValue.Value) : aNextDate;
            var vGraceEnd = (aWarnGrace == NullableBool.True && aGraceValue.HasValue) ? GetNextGraceEndDate(aNextDate, aGraceUnit, aGraceValue.Value) : aNextDate;
            return vUpfrontStart <= aUtcNow && aUtcNow <= vGraceEnd;
        }

        /// <summary>
        /// A zero or negative increment never steps a date that is not after now past it.
        /// </summary>
        private static void RejectIncrementThatNeverPassesNow(double aIncrement, DateTimeOffset aNextDate, DateTimeOffset aUtcNow, decimal aFrequencyValue)
        {
            // Example: Months with value 0.5 truncates to 0, so the first step equals the last
            // date; if that is not after now, the stepping loop could never end, so this throws
            // instead.
            if (aIncrement <= 0 && aNextDate <= aUtcNow)
                throw new BusinessException(string.Format("{0} is not a valid frequency value for a time based scheduler", aFrequencyValue));
        }

        /// <summary>
        /// Subclasses can override this to supply another clock; the UTC DateTime converts to an
        /// offset of zero.
        /// </summary>
        protected virtual DateTimeOffset GetCurrentDateTime()
        {
            return DateTime.UtcNow;
        }

        /// <summary>
        /// Stepping keeps the starting date's offset, so a result across a daylight-saving change
        /// is first re-expressed in the zone and then shifted by one hour to restore the original
        /// wall-clock time. Example: 10:00+01:00 converts to 11:00+02:00; the offset grew, so one
        /// hour is subtracted to give 10:00+02:00. The correction is always one hour, whatever the
        /// size of the offset difference.
        /// </summary>
        private DateTimeOffset ConvertDateToCorrectTimeZoneIfNeeded(DateTimeOffset aDate, TimeZoneInfo aSchedulingTimeZone)
        {
            var vBeforeOffset = aDate.Offset;
            aDate = TimeZoneInfo.ConvertTime(aDate, aSchedulingTimeZone);
            var vAfterOffset = aDate.Offset;
            if (vBeforeOffset > vAfterOffset)
            {
                aDate = aDate.AddHours(1);   
            }
            else if (vBeforeOffset < vAfterOffset)
            {
                aDate = aDate.AddHours(-1);
            }
            return aDate;
        }
    }
}
