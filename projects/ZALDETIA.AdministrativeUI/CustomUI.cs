using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Views;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.AdministrativeUI.CustomUI
{
    /// <summary>What the client's shipping address screen hands its custom region (TorraTo's client shipping module).</summary>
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
    /// <summary>What the client form hands its custom tab's region (formNewClient's LoadCustomTab); the region may name the tab.</summary>
    public class CustomClientParameters
    {
        public CustomClientParameters(ZALDETIA.ApplicationObject.clsApplicationObject AppObject)
        {
            this.AppObject = AppObject;
        }

        public ZALDETIA.ApplicationObject.clsApplicationObject AppObject { get; private set; }
        public string TabPageDisplayName { get; set; }
    }

    /// <summary>The client shown; the region fills its fields for it.</summary>
    public class InitialClientCustomRegionEventArgs
    {
        public System.Guid ClientID { get; set; }
    }

    public class InitialClientCustomRegionEvent : CustomUIEvent<InitialClientCustomRegionEventArgs> { }

    /// <summary>The client is about to be saved; a subscriber stops the save by clearing ContinueSave.</summary>
    public class ValidateClientDataEventArgs
    {
        public bool ContinueSave { get; set; }
    }

    public class ValidateClientDataEvent : CustomUIEvent<ValidateClientDataEventArgs> { }

    /// <summary>The client is being saved; the region saves its own fields.</summary>
    public class UpdateClientDataEventArgs
    {
    }

    public class UpdateClientDataEvent : CustomUIEvent<UpdateClientDataEventArgs> { }
}
