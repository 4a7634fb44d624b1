// Stand-in for Telerik's scheduler recurrence rule (Telerik.Web.UI, not served): only the members
// 016's scheduler calls. It does the real work: it parses the iCalendar text the scheduler builds
// (DTSTART, DTEND, RRULE, EXDATE; dates as yyyyMMddTHHmmss, UTC when followed by Z) and enumerates
// the occurrences of FREQ MINUTELY to YEARLY with INTERVAL, COUNT, UNTIL, BYDAY (with ordinals),
// BYMONTHDAY, BYMONTH and BYSETPOS.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Telerik.Web.UI
{
    /// <summary>The span of a recurring series: its start, the length of each occurrence and its end.</summary>
    public class RecurrenceRange
    {
        public DateTime Start { get; set; }
        public TimeSpan EventDuration { get; set; }
        /// <summary>The last moment of the series; DateTime.MaxValue when it never ends.</summary>
        public DateTime RecursUntil { get; set; } = DateTime.MaxValue;
        public int MaxOccurrences { get; set; } = int.MaxValue;
    }

    /// <summary>A parsed recurrence rule and the occurrences (start times, UTC) it gives.</summary>
    public class RecurrenceRule
    {
        /// <summary>
        /// One concrete class keeps the frequency as text, unlike Telerik, whose RecurrenceRule is
        /// abstract with a subclass for each frequency.
        /// </summary>
        private string mFrequency;
        private int mInterval = 1;
        private readonly List<KeyValuePair<int, DayOfWeek>> mByDay = new List<KeyValuePair<int, DayOfWeek>>();
        private readonly List<int> mByMonthDay = new List<int>();
        private readonly List<int> mByMonth = new List<int>();
        private readonly List<int> mBySetPos = new List<int>();
        private readonly HashSet<DateTime> mExceptions = new HashSet<DateTime>();

        public RecurrenceRange Range { get; } = new RecurrenceRange();

        /// <summary>The start times of the occurrences, exceptions left out, up to the range's end.</summary>
        public IEnumerable<DateTime> Occurrences
        {
            get { return Enumerate().Where(x => !mExceptions.Contains(x)); }
        }

        /// <summary>The rule in the text, or null when the text holds no valid rule.</summary>
        public static RecurrenceRule TryParse(string aText)
        {
            // Returns the rule, or null on failure, unlike Telerik, whose RecurrenceRule.TryParse
            // returns a bool and gives the rule through an out parameter.
            if (string.IsNullOrWhiteSpace(aText)) return null;
            var lRule = new RecurrenceRule();
            DateTime? lStart = null, lEnd = null, lUntil = null;
            int? lCount = null;
            foreach (var lRawLine in aText.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var lLine = lRawLine.Trim();
                var lColon = lLine.IndexOf(':');
                if (lColon < 0) continue;
                var lName = lLine.Substring(0, lColon).Split(';')[0].ToUpperInvariant();
                var lValue = lLine.Substring(lColon + 1);
                switch (lName)
                {
                    case "DTSTART": lStart = ParseDate(lValue); if (lStart == null) return null; break;
                    case "DTEND": lEnd = ParseDate(lValue); break;
                    case "EXDATE":
                        foreach (var lPart in lValue.Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
                        {
                            var lDate = ParseDate(lPart);
                            if (lDate != null) lRule.mExceptions.Add(lDate.Value);
                        }
                        break;
                    case "RRULE":
                        foreach (var lPart in lValue.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                        {
                            var lPair = lPart.Split('=');
                            if (lPair.Length != 2) return null;
                            var lKey = lPair[0].Trim().ToUpperInvariant();
                            var lVal = lPair[1].Trim().ToUpperInvariant();
                            switch (lKey)
                            {
                                case "FREQ": lRule.mFrequency = lVal; break;
                                case "INTERVAL": if (!int.TryParse(lVal, out lRule.mInterval) || lRule.mInterval < 1) return null; break;
                                case "COUNT": if (!int.TryParse(lVal, out var lC) || lC < 1) return null; lCount = lC; break;
                                case "UNTIL": lUntil = ParseDate(lVal); if (lUntil == null) return null; break;
                                case "BYDAY":
                                    foreach (var lDay in lVal.Split(','))
                                    {
                                        var lDayOfWeek = ParseDay(lDay.Substring(Math.Max(0, lDay.Length - 2)));
                                        if (lDayOfWeek == null) return null;
                                        var lOrdinalText = lDay.Substring(0, lDay.Length - 2);
                                        int lOrdinal = 0;
                                        if (lOrdinalText.Length > 0 && !int.TryParse(lOrdinalText, out lOrdinal)) return null;
                                        lRule.mByDay.Add(new KeyValuePair<int, DayOfWeek>(lOrdinal, lDayOfWeek.Value));
                                    }
                                    break;
                                case "BYMONTHDAY": if (!ParseNumbers(lVal, lRule.mByMonthDay)) return null; break;
                                case "BYMONTH": if (!ParseNumbers(lVal, lRule.mByMonth)) return null; break;
                                case "BYSETPOS": if (!ParseNumbers(lVal, lRule.mBySetPos)) return null; break;
                            }
                        }
                        break;
                }
            }
            if (lStart == null || lRule.mFrequency == null) return null;
            if (Step(lRule.mFrequency, lStart.Value, 0) == null) return null;

            lRule.Range.Start = lStart.Value;
            lRule.Range.EventDuration = lEnd.HasValue && lEnd.Value > lStart.Value ? lEnd.Value - lStart.Value : TimeSpan.Zero;
            if (lCount.HasValue) lRule.Range.MaxOccurrences = lCount.Value;
            if (lUntil.HasValue) lRule.Range.RecursUntil = lUntil.Value;
            else if (lCount.HasValue)
            {
                var lLast = lRule.Enumerate().Last();
                lRule.Range.RecursUntil = lLast + lRule.Range.EventDuration;
            }
            return lRule;
        }

        /// <summary>The occurrences in order, COUNT and UNTIL applied, exceptions included (RFC 5545 counts them).</summary>
        private IEnumerable<DateTime> Enumerate()
        {
            var lStart = Range.Start;
            var lCount = 0;
            for (var lPeriod = 0; ; lPeriod++)
            {
                var lPeriodStart = Step(mFrequency, lStart, lPeriod * (long)mInterval);
                if (lPeriodStart == null || lPeriodStart.Value.Year > 9998) yield break;
                foreach (var lCandidate in Candidates(lPeriodStart.Value))
                {
                    if (lCandidate < lStart) continue;
                    if (lCandidate > Range.RecursUntil || lCount >= Range.MaxOccurrences) yield break;
                    lCount++;
                    yield return lCandidate;
                }
            }
        }

        /// <summary>The occurrences within one period of the frequency, in order.</summary>
        private IEnumerable<DateTime> Candidates(DateTime aPeriodStart)
        {
            var lTime = Range.Start.TimeOfDay;
            var lResult = new List<DateTime>();
            switch (mFrequency)
            {
                case "WEEKLY":
                    var lWeekStart = aPeriodStart.Date.AddDays(-(((int)aPeriodStart.DayOfWeek + 6) % 7));
                    var lDays = mByDay.Count > 0 ? mByDay.Select(x => x.Value) : new[] { Range.Start.DayOfWeek };
                    lResult.AddRange(lDays.Select(x => lWeekStart.AddDays(((int)x + 6) % 7) + lTime));
                    break;
                case "MONTHLY":
                    lResult.AddRange(DaysOfMonth(aPeriodStart.Year, aPeriodStart.Month).Select(x => x + lTime));
                    break;
                case "YEARLY":
                    var lMonths = mByMonth.Count > 0 ? mByMonth : new List<int> { Range.Start.Month };
                    foreach (var lMonth in lMonths)
                        lResult.AddRange(DaysOfMonth(aPeriodStart.Year, lMonth).Select(x => x + lTime));
                    break;
                default:
                    if ((mByDay.Count == 0 || mByDay.Any(x => x.Value == aPeriodStart.DayOfWeek)) &&
                        (mByMonth.Count == 0 || mByMonth.Contains(aPeriodStart.Month)) &&
                        (mByMonthDay.Count == 0 || mByMonthDay.Contains(aPeriodStart.Day)))
                        lResult.Add(aPeriodStart);
                    break;
            }
            lResult = lResult.Distinct().OrderBy(x => x).ToList();
            if (mBySetPos.Count > 0)
                lResult = mBySetPos.Select(x => x > 0 ? x - 1 : lResult.Count + x).Where(x => x >= 0 && x < lResult.Count)
                                   .Select(x => lResult[x]).Distinct().OrderBy(x => x).ToList();
            return lResult;
        }

        /// <summary>The days of a month the rule selects: BYMONTHDAY, else BYDAY (an ordinal picks the n-th, a negative one counts from the end), else the start's day.</summary>
        private IEnumerable<DateTime> DaysOfMonth(int aYear, int aMonth)
        {
            var lDaysInMonth = DateTime.DaysInMonth(aYear, aMonth);
            var lFirst = new DateTime(aYear, aMonth, 1, 0, 0, 0, Range.Start.Kind);
            if (mByMonthDay.Count > 0)
                return mByMonthDay.Select(x => x > 0 ? x : lDaysInMonth + x + 1).Where(x => x >= 1 && x <= lDaysInMonth).Select(x => lFirst.AddDays(x - 1));
            if (mByDay.Count > 0)
            {
                var lDays = new List<DateTime>();
                foreach (var lByDay in mByDay)
                {
                    var lMatches = Enumerable.Range(0, lDaysInMonth).Select(x => lFirst.AddDays(x)).Where(x => x.DayOfWeek == lByDay.Value).ToList();
                    if (lByDay.Key == 0) lDays.AddRange(lMatches);
                    else
                    {
                        var lIndex = lByDay.Key > 0 ? lByDay.Key - 1 : lMatches.Count + lByDay.Key;
                        if (lIndex >= 0 && lIndex < lMatches.Count) lDays.Add(lMatches[lIndex]);
                    }
                }
                return lDays;
            }
            return Range.Start.Day <= lDaysInMonth ? new[] { lFirst.AddDays(Range.Start.Day - 1) } : new DateTime[0];
        }

        /// <summary>The start of the period aSteps frequency units after aStart (months and years from the first of the month), or null for an unknown frequency or a date out of range.</summary>
        private static DateTime? Step(string aFrequency, DateTime aStart, long aSteps)
        {
            try
            {
                switch (aFrequency)
                {
                    case "MINUTELY": return aStart.AddMinutes(aSteps);
                    case "HOURLY": return aStart.AddHours(aSteps);
                    case "DAILY": return aStart.AddDays(aSteps);
                    case "WEEKLY": return aStart.AddDays(7 * aSteps);
                    case "MONTHLY": return new DateTime(aStart.Year, aStart.Month, 1, 0, 0, 0, aStart.Kind).AddMonths((int)aSteps);
                    case "YEARLY": return new DateTime(aStart.Year, 1, 1, 0, 0, 0, aStart.Kind).AddYears((int)aSteps);
                    default: return null;
                }
            }
            catch (ArgumentOutOfRangeException)
            {
                return null;
            }
        }

        private static DateTime? ParseDate(string aText)
        {
            var lText = aText.Trim();
            var lUtc = lText.Length > 15 && char.ToUpperInvariant(lText[15]) == 'Z';
            string[] lFormats = { "yyyyMMdd'T'HHmmss", "yyyyMMdd" };
            var lBody = lText.Length >= 15 ? lText.Substring(0, 15) : lText;
            if (!DateTime.TryParseExact(lBody, lFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var lDate)) return null;
            return DateTime.SpecifyKind(lDate, lUtc ? DateTimeKind.Utc : DateTimeKind.Unspecified);
        }

        private static DayOfWeek? ParseDay(string aText)
        {
            switch (aText)
            {
                case "SU": return DayOfWeek.Sunday;
                case "MO": return DayOfWeek.Monday;
                case "TU": return DayOfWeek.Tuesday;
                case "WE": return DayOfWeek.Wednesday;
                case "TH": return DayOfWeek.Thursday;
                case "FR": return DayOfWeek.Friday;
                case "SA": return DayOfWeek.Saturday;
                default: return null;
            }
        }

        private static bool ParseNumbers(string aText, List<int> aTarget)
        {
            foreach (var lPart in aText.Split(','))
            {
                if (!int.TryParse(lPart, out var lNumber) || lNumber == 0) return false;
                aTarget.Add(lNumber);
            }
            return true;
        }
    }
}
