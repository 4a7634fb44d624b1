/*
 * Builds the Web API authentication filter chain from a comma-separated app setting. Each
 * recognised name becomes a filter, numbered in the order it appears. A filter that fails
 * unauthenticated requests is always appended last.
 */
namespace RALSATO.Helpers
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Linq;
    using Constants = RALSATO.Common.Helpers.Constants;
    using RnD.Security.Filters;
    using System.Web.Http.Filters;

    public static class RALSATOAuthenticationHelper
    {
        public static List<IAuthenticationFilter> GetFilters()
        {
            var lFilters = new List<IAuthenticationFilter>();

            var lAppSettingFilters = ConfigurationManager.AppSettings[Constants.AppSettings.AUTHENTICATION_FILTERS];

            if (lAppSettingFilters == null)
            {
                throw new ConfigurationErrorsException("No authentication configured.");
            }

            // For example, " BasicAuthenticationFilter ,Foo" gives ["BasicAuthenticationFilter",
            // "Foo"].
            var lFilterNames = lAppSettingFilters.Split(',').Select(p => p.Trim()).ToList();

            var lFilterIndex = 0;
            foreach (var lFilterName in lFilterNames)
            {
                // Names must match an AuthenticationFilterType member exactly, and unknown names
                // are skipped without error.
                if (!Enum.IsDefined(typeof(AuthenticationFilterType), lFilterName)) continue;

                switch ((AuthenticationFilterType)Enum.Parse(typeof(AuthenticationFilterType), lFilterName))
                {
                    case AuthenticationFilterType.BasicAutenticationIntegrationUserFilter:
                        // The pre-increment numbers the filters from 1 and counts only recognised
                        // names, so "Foo, BasicAuthenticationFilter" gives index 1. A repeated
                        // name adds a second filter.
                        lFilters.Add(new BasicAutenticationIntegrationUserFilter(++lFilterIndex));
                        break;
                    
                    case AuthenticationFilterType.BasicAuthenticationFilter:
                        lFilters.Add(new BasicAuthenticationFilter(++lFilterIndex));
                        break;
                }
            }

            // A setting that is empty or holds only unknown names fails in the same way as a
            // missing one.
            if (lFilters.Count < 1)
            {
                throw new ConfigurationErrorsException("No authentication configured.");
            }
            
            // This filter is added after the count check, so it never counts as configured
            // authentication.
            lFilters.Add(new FailIfNotAuthenticatedFilter());

            return lFilters;
        }
    }
}
