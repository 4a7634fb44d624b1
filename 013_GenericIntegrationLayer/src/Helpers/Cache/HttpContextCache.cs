/*
 * Stores and reads per-request values in HttpContext.Current.Items under string keys, three of
 * which are defined here as constants. Each method treats a missing HTTP context as "not cached",
 * so Add and Remove do nothing and GetOrDefault returns null. Add never overwrites an existing
 * entry; a second value for the same key is dropped.
 */
namespace GenericIntegrationLayer.Helpers.Cache
{
    using System.Web;

    public class HttpContextCache
    {
        public static readonly string CONN_STRING_KEY = "ConnectionString";
        public static readonly string EV_MGR_KEY = "EventManagerType";
        public static readonly string DATA_LANG_KEY = "DataLanguage";

        public static void Add(string key, object value)
        {
            bool isCached = IsCached(key);

            if (!isCached && HttpContext.Current != null)
            {
                HttpContext.Current.Items.Add(key, value);
            }
        }

        public static bool IsCached(string key)
        {
            return HttpContext.Current != null && HttpContext.Current.Items.Contains(key);
        }

        public static void Remove(string key)
        {
            bool isCached = IsCached(key);

            if (isCached)
            {
                HttpContext.Current.Items.Remove(key);
            }
        }

        /// <summary>
        /// A stored null and a missing key both yield null here.
        /// </summary>
        public static object GetOrDefault(string key)
        {
            bool isCached = IsCached(key);

            if (isCached)
            {
                return HttpContext.Current.Items[key];
            }
            else
            {
                return null;
            }
        }
    }
}
