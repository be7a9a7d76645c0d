using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Views;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI.CustomUI
{
    /// <summary>What the client's shipping address screen hands its custom region (078's client shipping module).</summary>
    public class CustomClientShippingParameters
    {
        public ARemoteDataAccessSQL RemoteDataAccess { get; set; }
        public clsApplicationConfiguration AppConfig { get; set; }
    }

    public interface IClientShippingView : IView
    {
    }

    /// <summary>The shipping address shown; the region fills its fields from it.</summary>
    public class InitialClientShippingCustomRegionEventArgs
    {
        public ClientShipData ClientShipData { get; set; }
    }

    public class InitialClientShippingCustomRegionEvent : CustomUIEvent<InitialClientShippingCustomRegionEventArgs> { }

    /// <summary>The shipping address to be saved; the region writes its fields to it and says whether the save goes on.</summary>
    public class ValidateAndUpdateClientShippingDataEventArgs
    {
        public ClientShipData ClientShipData { get; set; }
        public bool ContinueSave { get; set; }
    }

    public class ValidateAndUpdateClientShippingDataEvent : CustomUIEvent<ValidateAndUpdateClientShippingDataEventArgs> { }
}
