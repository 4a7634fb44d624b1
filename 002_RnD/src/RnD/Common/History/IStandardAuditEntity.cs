/*
 * Audit record of who acted, what was done, why, when and in which language, with free-text
 * details.
 */
using System;

namespace RnD.Common.History
{
    public interface IStandardAuditEntity : IAuditEntity
    {
        decimal WHO { get; set; }
        string WHO_DESCRIPTION { get; set; }
        string WHAT_DESCRIPTION { get; set; }
        string WHY { get; set; }
        decimal? LANG_ID { get; set; }
        /// <summary>
        /// A DateTimeOffset keeps the offset along with the time.
        /// </summary>
        DateTimeOffset LOGDATE { get; set; }
        string WHAT { get; set; }
        string DETAILS { get; set; }
    }
}
