/*
 * Configures application startup for the UI framework: logging is turned off, and after the base
 * region mappings, four modules from the TorraTo assembly are mapped to named regions.
 */
using ZALDETIA.CustomUIFramework;
using ZALDETIA.CustomUIFramework.Modularity;

namespace GarvaFen
{
    public class CustomBootstrapper : ABootstrapper
    {
        /// <summary>
        /// The flag is set before base.Initialize so it is already in place while the base
        /// initialization runs.
        /// </summary>
        public override void Initialize()
        {
            EnableLogging = false;
            base.Initialize();
        }

        /// <summary>
        /// Calls the base first so its mappings exist before these four are added.
        /// </summary>
        protected override void ConfigureModuleRegionMapCatalog()
        {
            base.ConfigureModuleRegionMapCatalog();

            // Each ModuleInfo gives the module name, its assembly and its fully qualified class;
            // the following mapping ties it to one region name.
            var masterControlQuoteToolstripModuleInfo = new ModuleInfo
            {
                ModuleName = "TorraTo.MasterControlQuoteToolstrip",
                AssemblyName = "TorraTo",
                ClassName = "TorraTo.MasterControlQuoteToolstrip.MasterControlQuoteToolstripModule"
            };
            ModuleRegionMapCatalog.AddMapping(new ModuleRegionMap()
            {
                ModuleInfo = masterControlQuoteToolstripModuleInfo,
                RegionName = "MasterControlQuoteToolstrip"
            });

            var lineItemContainerBottomModuleInfo = new ModuleInfo
            {
                ModuleName = "TorraTo.LineItemContainerBottomModule",
                AssemblyName = "TorraTo",
                ClassName = "TorraTo.LineItemContainerBottomModule.LineItemContainerBottomModule"
            };
            ModuleRegionMapCatalog.AddMapping(new ModuleRegionMap()
            {
                ModuleInfo = lineItemContainerBottomModuleInfo,
                RegionName = "LineItemContainerBottom"
            });

            var customclientshippinginfo = new ModuleInfo
            {
                ModuleName = "TorraTo.Modules.ClientShipping",
                AssemblyName = "TorraTo",
                ClassName =
                    "TorraTo.Modules.ClientShipping.ClientShippingModule"

            };
            ModuleRegionMapCatalog.AddMapping(new ModuleRegionMap()
            {
                ModuleInfo = customclientshippinginfo,
                RegionName = "CustomClientShippingModule",

            });

            var customworkflowInfo = new ModuleInfo
            {
                ModuleName = "TorraTo.Workflow.WorkflowTaskModule",
                AssemblyName = "TorraTo",
                ClassName = "TorraTo.Workflow.WorkflowTaskModule"

            };

            ModuleRegionMapCatalog.AddMapping(new ModuleRegionMap()
            {
                ModuleInfo = customworkflowInfo,
                RegionName = "WorkflowTaskTabPage"
            });
        }
    }
}
