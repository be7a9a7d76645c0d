using TormeVex;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager, beside CallConfigurator's LoadConfiguratorPKCache. Preloads
    /// the configurator's data not held in the PK cache (CallConfigurator.PreloadData) for the
    /// current PK version, on the client's preload thread.
    /// </summary>
    public class PreloadConfiguratorData
    {
        private clsApplicationObject m_oAppObject;

        public PreloadConfiguratorData(clsApplicationObject AppObject)
        {
            this.m_oAppObject = AppObject;
        }

        public void Preload()
        {
            ConfiguratorStruct id = this.m_oAppObject.LocalDataAccess.GetVersionInfo(this.m_oAppObject.VersionIDNoAppDomain);
            new CallConfigurator(id, this.m_oAppObject, null, null, null).PreloadData();
        }
    }

    /// <summary>
    /// Written from WeltaRia.ThreadManager, beside CallConfigurator's LoadConfiguratorPKCache. Loads the
    /// configurator's translations (CallConfigurator.LoadTranslationsData) on the client's
    /// translations thread.
    /// </summary>
    public class LoadTranslationsData
    {
        private clsApplicationObject m_oAppObject;

        public LoadTranslationsData(clsApplicationObject AppObject)
        {
            this.m_oAppObject = AppObject;
        }

        public void LoadTranslations()
        {
            ConfiguratorStruct id = this.m_oAppObject.LocalDataAccess.GetVersionInfo(this.m_oAppObject.VersionIDNoAppDomain);
            new CallConfigurator(id, this.m_oAppObject, null, null, null).LoadTranslationsData();
        }
    }
}
