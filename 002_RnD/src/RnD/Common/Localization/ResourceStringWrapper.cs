using System;
using System.Configuration;
using System.Resources;

namespace RnD.Common.Localization
{
    /// <summary>
    /// The product's display strings by key, read in the current UI culture from the "Resource"
    /// resources in the folder the "Resources" app setting names (the folder the business layer's
    /// own resources come from). A key with no string there, or no such folder, gives the key.
    /// </summary>
    public sealed class ResourceStringWrapper
    {
        private const string ResourceName = "Resource";
        private const string ResourceFolderSetting = "Resources";

        /// <summary>
        /// The one wrapper every caller shares.
        /// </summary>
        public static ResourceStringWrapper Instance { get; } = new ResourceStringWrapper();

        private ResourceStringWrapper()
        {
        }

        /// <summary>
        /// The string stored under aKey, or aKey itself when none can be read.
        /// </summary>
        public string GetResourceString(string aKey)
        {
            string lFolder = ConfigurationManager.AppSettings.Get(ResourceFolderSetting);
            if (string.IsNullOrEmpty(lFolder))
                return aKey;
            try
            {
                var lManager = ResourceManager.CreateFileBasedResourceManager(ResourceName, Environment.ExpandEnvironmentVariables(lFolder), null);
                return lManager.GetString(aKey) ?? aKey;
            }
            catch (MissingManifestResourceException)
            {
                return aKey;
            }
        }
    }
}
