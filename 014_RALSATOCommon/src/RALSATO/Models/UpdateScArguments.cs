/*
 * Carries sample fields for an update with the same tags as UpdateRqArguments for description,
 * priority and the five dates. It has no responsible or due-date fields.
 */
using RALSATO.Common.Attributes;
using System;

namespace RALSATO.Models
{
    public class UpdateScArguments
    {
        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }
        [CustomizationProperty(Name = "Priority")]
        public decimal? PRIORITY { get; set; }
        [CustomizationProperty(Name = "Date1")]
        public DateTimeOffset? DATE1 { get; set; }
        [CustomizationProperty(Name = "Date2")]
        public DateTimeOffset? DATE2 { get; set; }
        [CustomizationProperty(Name = "Date3")]
        public DateTimeOffset? DATE3 { get; set; }
        [CustomizationProperty(Name = "Date4")]
        public DateTimeOffset? DATE4 { get; set; }
        [CustomizationProperty(Name = "Date5")]
        public DateTimeOffset? DATE5 { get; set; }
    }

}
