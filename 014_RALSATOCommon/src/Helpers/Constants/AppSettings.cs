/*
 * Holds the names of app-settings keys, not the setting values. Being static readonly rather than
 * const, they cannot appear in switch cases or attribute arguments.
 */
namespace RALSATO.Common.Helpers.Constants
{
    public static class AppSettings
    {
        public static readonly string DEFAULT_CONN_STRING_APP_SETTINGS_KEY = "DefaultConnectionStringName";

        public static readonly string DEFAULT_DATA_LANG_APP_SETTINGS_KEY = "DefaultDataLanguageName";

        public static readonly string TEST_DATA_CONN_STRING_APP_SETTINGS_KEY = "TestDataConnectionString";

        public static readonly string MAX_ODATA_TOP = "MaxODataTop";
        public static readonly string AUTHENTICATION_FILTERS = "AuthenticationFilters";
    }
}
