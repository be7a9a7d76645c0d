/*
 * Builds the ClientShipping view when the framework initialises this module and wires it to the
 * module's event aggregators. Initialize casts the initialisation arguments and rejects null. It
 * then stores the aggregators, passes the data access and configuration to the view, and
 * subscribes the view last, because SubscribeEvents reads RegionEventAggregator through the view's
 * Module.
 */
using ZALDETIA.AdministrativeUI.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using System;

namespace TorraTo.Modules.ClientShipping
{
    class ClientShippingModule : IModule
    {
        #region IModule Members

        public IEventAggregator GlobalEventAggregator
        {
            get;
            set;
        }

        public IEventAggregator RegionEventAggregator
        {
            get;
            set;
        }

        public IView View
        {
            get;
            set;
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
        }

        #endregion

        public void Initialize(IModuleInitializationInfo moduleInitializationInfo)
        {
            // The direct cast throws InvalidCastException for arguments of another type, while
            // null passes the cast and reaches the check below.
            CustomClientShippingParameters customClientShippingParameters = (CustomClientShippingParameters)moduleInitializationInfo.ModuleInitializationArgs;

            if (customClientShippingParameters == null)
            {
                throw new Exception("The Client Shipping module parameters cannot be null.");
            }

            ClientShipping module = new ClientShipping();
            View = module;
            RegionEventAggregator = moduleInitializationInfo.RegionEventAggregator;
            GlobalEventAggregator = moduleInitializationInfo.GlobalEventAggregator;
            module.Module = this;
            module.RemoteDataAccess = customClientShippingParameters.RemoteDataAccess;
            // Setting AppConfig loads the delivery zones from the database right away.
            module.AppConfig = customClientShippingParameters.AppConfig;
            module.SubscribeEvents();
        }
    }
}
