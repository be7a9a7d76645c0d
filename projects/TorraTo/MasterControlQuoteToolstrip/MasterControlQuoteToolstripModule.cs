/*
 * Module entry point that validates the initialization arguments, creates the toolstrip view and
 * links it back to this module, and copies in both event aggregators. It then hands the view's
 * toolstrip out through the parameters object and only after that initializes the view.
 */
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using System;

namespace TorraTo.MasterControlQuoteToolstrip
{
    public class MasterControlQuoteToolstripModule: IModule
    {
        public void Initialize(IModuleInitializationInfo moduleInitializationInfo)
        {
            // This is a direct cast, so arguments of another type throw InvalidCastException,
            // while null passes the cast and is caught by the check below.
            var parameters = (CustomToolStripParameters)moduleInitializationInfo.ModuleInitializationArgs;
            if (parameters == null)
            {
                throw new Exception("The custom toolstrip parameters cannot be null.");
            }

            if (parameters.AppObject == null)
            {
                throw new Exception("The custom toolstrip parameter Application Object cannot be null.");
            }

            var masterControlQuoteToolstrip = new MasterControlQuoteToolstrip();
            View = masterControlQuoteToolstrip;
            masterControlQuoteToolstrip.Module = this;

            RegionEventAggregator = moduleInitializationInfo.RegionEventAggregator;
            GlobalEventAggregator = moduleInitializationInfo.GlobalEventAggregator;

            parameters.CustomToolstrip = masterControlQuoteToolstrip.CustomToolstrip;

            // This call must come last, because the view's subscriptions read
            // RegionEventAggregator through Module, and both are set only above.
            masterControlQuoteToolstrip.Initialize();
        }

        public IEventAggregator GlobalEventAggregator { get; set; }

        public IEventAggregator RegionEventAggregator { get; set; }

        public IView View { get; set; }

        public void Dispose()
        {
        }
    }
}
