using TormeVex;
using ZALDETIA.CustomContactSearch;

namespace ZALDETIA.Contacts.Tests
{
    /// <summary>A configured install-at search: it answers install-at requests with a site of its own.</summary>
    public class InstallAtSearch : ICustomContactSearch
    {
        public bool RequestServicesAvailable(CustomContactSearchParameters Parameters)
        {
            return Parameters.Request == RequestType.InstallAt;
        }

        public void DoRequest(CustomContactSearchParameters Parameters)
        {
            Parameters.CustomerInfo = new ClientsStruct { JobName = "Site of " + Parameters.CustomerInfo.ShipName };
            Parameters.OptionalSuccessFlag = true;
        }
    }
}
