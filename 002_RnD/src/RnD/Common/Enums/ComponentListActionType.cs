namespace RnD.Common.Enums
{
    /// <summary>
    /// Component list action types.
    /// </summary>
    public enum ComponentListActionType
    {
        /// <summary>
        /// Cell edit.
        /// </summary>
        CellEdit,
        /// <summary>
        /// Add component.
        /// </summary>
        AddComponent,
        /// <summary>
        /// Remove component.
        /// </summary>
        RemoveComponent,
        /// <summary>
        /// Component order change.
        /// </summary>
        ComponentOrderChange,
        /// <summary>
        /// Add allergen.
        /// </summary>
        AddAllergen,
        /// <summary>
        /// Remove allergen.
        /// </summary>
        RemoveAllergen
    }
}
