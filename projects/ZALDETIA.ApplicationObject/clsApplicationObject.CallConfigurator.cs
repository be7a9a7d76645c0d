using System;
using System.Collections.Generic;
using System.Xml.Linq;
using TormeVex;
using TormeVex.ABTesting;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>What the configurator bridge (ZALDETIA.CallOldParadigm's CallConfigurator) keeps on and reads from the application object.</summary>
    public partial class clsApplicationObject
    {
        private ABTestDefinitionCollection abTestDefinitions;

        /// <summary>The PK caches configurators built for the whole application.</summary>
        public static ConfiguratorPKCacheList ConfiguratorPKCaches { get; set; }

        /// <summary>The latest PK version of each configurator type, once looked up.</summary>
        public ConfiguratorLatestVersionList ConfiguratorLatestVersions { get; set; }

        /// <summary>The brand version filtering rules of clients by client ID, when they were loaded ahead.</summary>
        public Dictionary<Guid, List<VersionFilterRule>> CurrentBrandVersionFilterRules { get; set; }

        /// <summary>The configurator version that runs in the application's own AppDomain (its PK cache's).</summary>
        public Guid VersionIDNoAppDomain { get; set; }

        /// <summary>The A/B tests, read once from the server database; none without one.</summary>
        public ABTestDefinitionCollection GetABTestDefinitions()
        {
            if (abTestDefinitions == null)
                abTestDefinitions = RemoteDataAccessSQL != null ? RemoteDataAccessSQL.GetAllABTests() : new ABTestDefinitionCollection();
            return abTestDefinitions;
        }

        /// <summary>
        /// The application object as text for a configurator in another AppDomain, with the application
        /// configuration and the user when the caller does not hand those over itself.
        /// </summary>
        public string GetSerialization(bool includeAppConfig, bool includeUser)
        {
            XElement root = new XElement("ApplicationObject",
                new XElement("AppPath", AppPath),
                new XElement("NetworkIsAvailable", NetworkIsAvailable),
                new XElement("VersionIDNoAppDomain", VersionIDNoAppDomain));
            if (includeAppConfig && AppConfig != null)
                root.Add(new XElement("AppConfig", AppConfig.GetSerialization()));
            if (includeUser && User != null)
                root.Add(new XElement("User", User.GetSerialization()));
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
