/*
 * Checks that the local data store has the PK for the current configurator version, then builds a
 * CallConfigurator for that version and asks it to create the PK cache. The application object
 * given to the constructor supplies both the data access and the version ID. Callers learn of
 * either failure only through an exception.
 */
using System;

using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.IDataAccess;
using WeltaRia;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Provides the code necessary to load the configurator PK cache.
    /// </summary>
    public class LoadConfiguratorPKCache
    {
        private clsApplicationObject m_oAppObject;

        public LoadConfiguratorPKCache(clsApplicationObject AppObject)
        {
            this.m_oAppObject = AppObject;
        }

        /// <summary>
        /// Loads the cache.
        /// Throws an exception if the cache fails to load for any reason.
        /// </summary>
        public void LoadCache()
        {
            ConfiguratorPKCacheList cacheObjects = new ConfiguratorPKCacheList();

            // The returned struct supplies the configurator ID and PK version for the check below,
            // and is also passed to CallConfigurator.
            ConfiguratorStruct id = this.m_oAppObject.LocalDataAccess.GetVersionInfo(this.m_oAppObject.VersionIDNoAppDomain);
            bool pkFilesStatus = this.m_oAppObject.LocalDataAccess.CheckForPKVersion(id.ConfiguratorID, id.PKVersion, false, true, null);

            if (pkFilesStatus)
            {
                CallConfigurator cfgCaller = new CallConfigurator(id, this.m_oAppObject, null, null, null);

                // A false result becomes an exception, so a normal return from LoadCache means the
                // cache was created.
                if (!cfgCaller.CreatePKCache())
                {
                    throw new Exception("The cache could not be loaded. " +
                                        "The cache cannot be used if each run of the configurator uses its own app domain.");
                }
            }
            else
            {
                throw new Exception("The cache could not be loaded because the current PK version is missing required files.");
            }
        }

    }
}
