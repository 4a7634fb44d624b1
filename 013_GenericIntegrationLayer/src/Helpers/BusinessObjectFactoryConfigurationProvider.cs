/*
 * Works out three per-request settings for building business object factories: the connection
 * string name, the event manager type and the data language. Each public getter first returns any
 * value already stored in HttpContextCache, then reads a request header, and only then falls back
 * to appSettings. The batch handler fills that cache, so inside a batch the batch-level values win
 * over any header on an inner request. Connection names and languages are checked on the way out
 * and throw when invalid, whichever source they came from.
 */
namespace GenericIntegrationLayer.Helpers
{
    using GenericIntegrationLayer.Helpers.Cache;
    using RALSATO.Common.Helpers.Constants;
    using RnD.Common.Enums;
    using System;
    using System.Configuration;
    using System.Globalization;
    using System.Linq;
    using System.Net.Http;

    public class BusinessObjectFactoryConfigurationProvider
    {
        /// <summary>
        /// Only a header value of "sync" in any letter case selects Synchronous; a missing header
        /// or any other value gives AsynchronousNoThreadedExecution.
        /// </summary>
        public static EventManagerType GetEventManagerType(HttpRequestMessage request)
        {
            if (HttpContextCache.IsCached(HttpContextCache.EV_MGR_KEY))
                return (EventManagerType)HttpContextCache.GetOrDefault(HttpContextCache.EV_MGR_KEY);

            if (IsDefinedInRequestHeader(request, RequestHeaderKeys.EVENT_MANAGER_TYPE))
            {
                string eventManagerType = GetValueFromRequestHeader(request, RequestHeaderKeys.EVENT_MANAGER_TYPE);
                // For example "SYNC" lowercases to "sync" and selects Synchronous, while "async"
                // falls through to the default below.
                if (eventManagerType.ToLower() == "sync")
                {
                    return EventManagerType.Synchronous;
                }
            }

            return EventManagerType.AsynchronousNoThreadedExecution;
        }
        public static string GetConnectionStringName(HttpRequestMessage request)
        {
            if (HttpContextCache.IsCached(HttpContextCache.CONN_STRING_KEY))
                return (string)HttpContextCache.GetOrDefault(HttpContextCache.CONN_STRING_KEY);

            // A header always takes precedence over the appSettings default, and a header naming
            // an unknown connection throws rather than falling back to the default.
            if (IsDefinedInRequestHeader(request, RequestHeaderKeys.DATABASE_HEADER))
            {
                return GetRequestHeaderValueByName(request, RequestHeaderKeys.DATABASE_HEADER);
            }

            return GetDefaultConnectionStringNameFromAppConfig(AppSettings.DEFAULT_CONN_STRING_APP_SETTINGS_KEY);
        }

        public static string GetDataLanguage(HttpRequestMessage request)
        {
            if (HttpContextCache.IsCached(HttpContextCache.DATA_LANG_KEY))
                return (string)HttpContextCache.GetOrDefault(HttpContextCache.DATA_LANG_KEY);

            if (IsDefinedInRequestHeader(request, RequestHeaderKeys.DATA_LANGUAGE_HEADER))
            {
                return GetRequestHeaderDataLanguageValueByName(request, RequestHeaderKeys.DATA_LANGUAGE_HEADER);
            }

            return GetDefaultDataLanguageFromAppConfig(AppSettings.DEFAULT_DATA_LANG_APP_SETTINGS_KEY);
        }

        /// <summary>
        /// The presence check must come before any read, because HttpHeaders.GetValues throws when
        /// the header is absent.
        /// </summary>
        private static bool IsDefinedInRequestHeader(HttpRequestMessage request, string name)
        {
            return request.Headers.Contains(name);
        }

        private static string GetDefaultConnectionStringNameFromAppConfig(string name)
        {
            string connectionString = ConfigurationManager.AppSettings[name];

            if (IsValidConnectionString(connectionString))
            {
                return connectionString;
            }

            return string.Empty;
        }

        private static string GetRequestHeaderValueByName(HttpRequestMessage request, string name)
        {
            string connectionString = GetValueFromRequestHeader(request, name);

            if (IsValidConnectionString(connectionString))
            {
                return connectionString;
            }

            return string.Empty;
        }

        private static string GetValueFromRequestHeader(HttpRequestMessage request, string name)
        {
            // When the header is sent more than once, only its first value is used.
            return request.Headers.GetValues(name).FirstOrDefault();
        }

        /// <summary>
        /// Failure is reported by throwing, not by returning false, so the name must be non-empty
        /// and must exist in the connectionStrings section.
        /// </summary>
        private static bool IsValidConnectionString(string name)
        {
            if ((string.IsNullOrEmpty(name) || ConfigurationManager.ConnectionStrings[name] == null))
            {
                throw new Exception("Invalid Connection Configuration");
            }

            return true;
        }

        private static string GetRequestHeaderDataLanguageValueByName(HttpRequestMessage request, string name)
        {
            string dataLanguage = GetValueFromRequestHeader(request, name);

            if (IsValidDataLanguage(dataLanguage))
            {
                return dataLanguage;
            }

            return string.Empty;
        }

        private static string GetDefaultDataLanguageFromAppConfig(string name)
        {
            string dataLanguage = ConfigurationManager.AppSettings[name];

            if (IsValidDataLanguage(dataLanguage))
            {
                return dataLanguage;
            }

            return string.Empty;
        }

        /// <summary>
        /// As with connection names, an empty value or an unknown culture throws instead of
        /// returning false.
        /// </summary>
        private static bool IsValidDataLanguage(string name)
        {
            if (string.IsNullOrEmpty(name) || !IsValidCulture(name))
            {
                throw new Exception("Invalid Data Language");
            }

            return true;
        }

        private static bool IsValidCulture(string name)
        {
            try
            {
                // CultureInfo.GetCultureInfo throws CultureNotFoundException for a name it does
                // not recognise, which is turned into false here; a name such as "en-US" passes.
                var _ = CultureInfo.GetCultureInfo(name);
                return true;
            }
            catch (CultureNotFoundException)
            {
                return false;
            }
        }
    }
}
