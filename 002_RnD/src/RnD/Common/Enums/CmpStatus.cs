namespace RnD.Common.Enums
{
    /// <summary>
    /// Ids (RNDV_SS.SS) of the statuses of the component objects (allergens, groups, functions,
    /// synonyms, regulations).
    /// </summary>
    public enum CmpStatus
    {
        /// <summary>The status a component object's life cycle starts from (1000006, as Allergen, Group, Synonym and Regulation look it up).</summary>
        DocumentPrepare = 1000006,
    }
}
