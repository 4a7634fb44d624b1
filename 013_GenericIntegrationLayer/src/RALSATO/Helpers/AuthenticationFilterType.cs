namespace RALSATO.Helpers
{
    /// <summary>
    /// The names the "AuthenticationFilters" application setting may list, one per filter of
    /// RnD.Security.Filters.
    /// </summary>
    public enum AuthenticationFilterType
    {
        BasicAutenticationIntegrationUserFilter,
        BasicAuthenticationFilter
    }
}
