/*
 * Arguments for changing a parameter spec set in one call, with separate lists for items to
 * update, add and remove. Removal items are keyed by PR_SEQUENCE through SpecSetIdentifier, and so
 * are update items through UpdateSpecSetArgument. Additions carry PR and PR_VERSION plus the
 * SpecSetProperties limits and new attributes.
 */
using System.Collections.Generic;

namespace RALSATO.Common.Models
{
    public class UpdateParameterSpecSetArguments
    {
        /// <summary>
        /// None of the three lists is initialized, so any of them may be null when not sent.
        /// </summary>
        public List<UpdateSpecSetArgument> ItemsToUpdate { get; set; }
        public List<AddSpecSetArgument> ItemsToAdd { get; set; }
        public List<SpecSetIdentifier> ItemsToRemove { get; set; }
    }

    public class SpecSetIdentifier
    {
        public decimal PR_SEQUENCE { get; set; }
    }

    public class AddSpecSetArgument : SpecSetProperties
    {
        public decimal PR { get; set; }
        public decimal PR_VERSION { get; set; }
        public List<NewAttribute> Attributes { get; set; }
    }

    /// <summary>
    /// Limits and specs are nullable decimals, so a missing value is distinguishable from 0.
    /// REL_LOW_DEV and REL_HIGH_DEV are strings, not numbers.
    /// </summary>
    public class SpecSetProperties
    {
        public string FORMAT { get; set; }
        public string UNIT { get; set; }
        public decimal? HIGH_LIMIT { get; set; }
        public decimal? LOW_LIMIT { get; set; }
        public decimal? LOW_SPEC { get; set; }
        public decimal? HIGH_SPEC { get; set; }
        public decimal? LOW_DEV { get; set; }
        public string REL_LOW_DEV { get; set; }
        public decimal? TARGET { get; set; }
        public decimal? HIGH_DEV { get; set; }
        public string REL_HIGH_DEV { get; set; }
        public string VALUE_S { get; set; }
    }
}
