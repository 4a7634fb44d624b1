namespace RnD.Common.Constants
{
    /// <summary>
    /// All token-related constants.
    /// </summary>
    public static class TokenConstants
    {
        /// <summary>
        /// INGREDIENTS text.
        /// </summary>
        public const string INGREDIENTS = "Ingredients";

        /// <summary>
        /// CONTAINS text.
        /// </summary>
        public const string CONTAINS = "Contains";

        /// <summary>
        /// MAY_CONTAIN text for the rendered text, i.e. "may contain".
        /// </summary>
        public const string PERCENT_RULE_MAY_CONTAIN = "MayContain";

        /// <summary>
        /// MAY_CONTAIN_CROSS_CONTAMINANTS text for the rendered text.
        /// </summary>
        public const string CROSS_CONTAMINANTS_MAY_CONTAIN = "MayContainCrossContaminants";

        /// <summary>
        /// DOT sign, i.e. .
        /// </summary>
        public const string DOT = ".";

        /// <summary>
        /// COMMA sign, i.e. ,
        /// </summary>
        public const string COMMA = ",";

        /// <summary>
        /// SPACE sign, i.e. " "
        /// </summary>
        public const string SPACE = " ";

        /// <summary>
        /// PERCENT sign, i.e. %
        /// </summary>
        public const string PERCENT = "%";

        /// <summary>
        /// COLON sign, i.e. :
        /// </summary>
        public const string COLON = ":";

        /// <summary>
        /// OPENING_BRACKET_SQUARE bracket, i.e. [
        /// </summary>
        public const string OPENING_BRACKET_SQUARE = "[";

        /// <summary>
        /// CLOSING_BRACKET_SQUARE bracket, i.e. ]
        /// </summary>
        public const string CLOSING_BRACKET_SQUARE = "]";

        /// <summary>
        /// OPENING_BRACKET_ROUND bracket, i.e. (
        /// </summary>
        public const string OPENING_BRACKET_ROUND = "(";

        /// <summary>
        /// CLOSING_BRACKET_ROUND bracket, i.e. )
        /// </summary>
        public const string CLOSING_BRACKET_ROUND = ")";

        /// <summary>
        /// NEWLINE characters, i.e. carriage return and line feed.
        /// </summary>
        public const string NEWLINE = "\r\n";
    }
}
