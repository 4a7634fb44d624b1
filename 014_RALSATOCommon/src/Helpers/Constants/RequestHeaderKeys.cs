/*
 * Holds request header names as literal strings, unlike Actions, so renaming a field keeps the
 * header text unchanged.
 */
namespace RALSATO.Common.Helpers.Constants
{
    public static class RequestHeaderKeys
    {
        public static readonly string DATABASE_HEADER = "Database";

        public static readonly string EVENT_MANAGER_TYPE = "EventManager";
        
        public static readonly string DATA_LANGUAGE_HEADER = "DataLanguage";
    }
}
