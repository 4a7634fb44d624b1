/*
 * Carries request fields for an update, each tagged with a CustomizationProperty name. Every
 * property is a string or nullable type, so any field can be left null.
 */
using RALSATO.Common.Attributes;
using System;

namespace RALSATO.Models
{
    public class UpdateRqArguments
    {
        [CustomizationProperty(Name = "Description")]
        public string DESCRIPTION { get; set; }
        /// <summary>
        /// RESPONSIBLE is tagged with the name ResponsableForHandlingOfRequest exactly as written.
        /// </summary>
        [CustomizationProperty(Name = "ResponsableForHandlingOfRequest")]
        public decimal? RESPONSIBLE { get; set; }
        [CustomizationProperty(Name = "Priority")]
        public decimal? PRIORITY { get; set; }
        /// <summary>
        /// The due date and the five numbered dates are DateTimeOffset values, so they carry their
        /// UTC offset.
        /// </summary>
        [CustomizationProperty(Name = "DueDate")]
        public DateTimeOffset? DUE_DATE { get; set; }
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
