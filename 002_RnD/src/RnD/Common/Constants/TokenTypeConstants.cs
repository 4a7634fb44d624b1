namespace RnD.Common.Constants
{
    /// <summary>
    /// Token type constants.
    /// </summary>
    public static class TokenTypeConstants
    {
        /// <summary>
        /// STRING token type.
        /// </summary>
        public const string STRING = "String";

        /// <summary>
        /// COMPONENT token type.
        /// </summary>
        public const string COMPONENT = "Component";

        /// <summary>
        /// SUBCOMPONENT token type.
        /// </summary>
        public const string SUBCOMPONENT = "Subcomponent";

        /// <summary>
        /// ALLERGEN token type.
        /// </summary>
        public const string ALLERGEN = "Allergen";

        /// <summary>
        /// CROSS_CONTAMINANT token type.
        /// </summary>
        public const string CROSS_CONTAMINANT = "Cross Contaminant";

        /// <summary>
        /// QUANTITY token type.
        /// </summary>
        public const string QUANTITY = "Quantity";

        /// <summary>
        /// GROUP token type.
        /// </summary>
        public const string GROUP = "Group";

        /// <summary>
        /// FUNCTION token type.
        /// </summary>
        public const string FUNCTION = "Function";
    }
}
