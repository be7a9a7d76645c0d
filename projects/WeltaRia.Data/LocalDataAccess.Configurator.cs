using System;

namespace WeltaRia.Data
{
    public partial class LocalDataAccess
    {
        public ParadigmPlusAppConfig SeldaVexAppConfig
        {
            get { return ParadigmPlusAppConfig; }
        }

        /// <summary>An EDI window set kept for an integration database: the local store keeps none (as WeltaRia.Data's other local data access has it).</summary>
        public Guid AddEDIWindowset(Guid ID, string Desc, string Serialization, int WSID, string EDICode, string IntegrationDBConnectionString, string CustomerItemNumber, Guid ConfiguratorVersion)
        {
            throw new NotImplementedException("AddEDIWindowset");
        }
    }
}
