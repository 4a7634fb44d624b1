/*
 * Describes a material's use at a location on top of the description pair. It covers issue unit,
 * scrap rates, lead time offset, costing relevance, bulk and category text, issue location,
 * discontinuation, operational step and status fields.
 */
using System;

namespace RnD.Common.Interfaces
{
    public interface IMaterialLocationFull : IHasDescriptionsDTO
    {
        string IssueUOM { get; set; }
        /// <summary>
        /// Both scrap values are nullable, so an unset rate stays distinct from zero.
        /// </summary>
        decimal? AssemblyScrap { get; set; }
        decimal? ComponentScrap { get; set; }
        decimal? LeadTimeOffset { get; set; }
        string RelevencyToCosting { get; set; }
        string BulkMaterial { get; set; }
        string ItemCategory { get; set; }
        string IssueLocation { get; set; }
        string DiscontinuationIndicator { get; set; }
        DateTimeOffset? DiscontinuationDate { get; set; }
        decimal? OperationalStep { get; set; }
        string ComponentScrapSync { get; set; }
        string ActualStatus { get; set; }
        string PlannedStatus { get; set; }

    }
}
