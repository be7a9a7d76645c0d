/*
 * Drives the combined product selection and editing dialog, and its configuration session, over a
 * line that holds one window. The brand data access is a transparent proxy whose Invoke answers
 * each call by method name. EditConfiguration builds a fresh window group and serializes it onto a
 * line item. It also wires the proxy into a new configuration. Each test calls it first, so no
 * proxy or line is shared between tests. One test finishes the dialog with OK and expects the
 * view-only message with nothing accepted; the other saves a session's state, restores it into a
 * second configuration and checks the product list tile.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.DECGraphic;
using WeltaRia.WebServicesCommon;
using Xunit;

namespace WeltaRia.Client.Tests
{
    /// <summary>The combined dialog's finish (172 opens it to edit a line), over a session on a line of one window.</summary>
    public class CombinedDialogFinishTests
    {
        /// <summary>
        /// Built once and given to every group, set, window and data access the tests and the proxy
        /// create, so all of them read the same configuration.
        /// </summary>
        private static readonly ParadigmPlusAppConfig AppConfig = new ParadigmPlusAppConfig(string.Empty, System.IO.Path.GetTempPath());
        /// <summary>
        /// One library shared by every built object; because its class functions all return null,
        /// any library call made by the code under test yields null.
        /// </summary>
        private static readonly VSALibrary Library = new BrandLibrary();

        /// <summary>The brand's PK library, whose classes do nothing.</summary>
        private class BrandLibrary : VSALibrary
        {
            /// <summary>
            /// Returns null for any library, class, function and parameters.
            /// </summary>
            public override object RunPKLibraryClassFunction(int LibraryID, string ClassName, string FunctionName, params object[] Parameters)
            {
                return null;
            }
        }

        /// <summary>
        /// An empty subclass that gives the proxy's mull window group a wrapping object.
        /// </summary>
        private class Wrapping : AVSAWrapping
        {
        }

        /// <summary>The brand's data access (as WeltaRia.BusinessLogic.Tests' edit session): a new window group, a unit of wrap 1 for each window, its common and wrapping; nothing else.</summary>
        private class BrandDataAccess : RealProxy
        {
            /// <summary>
            /// Must be set to this instance's transparent proxy before any call. The objects Invoke
            /// builds take it as their DataAccess, so their own data calls come back through
            /// Invoke.
            /// </summary>
            public IAppDataAccess Self;

            public BrandDataAccess() : base(typeof(IAppDataAccess))
            {
            }

            /// <summary>
            /// Picks the return value from the method name. An unnamed method with a value-type
            /// return gets its default (0, false or an empty struct). A list-typed return with a
            /// parameterless constructor gets a new empty list. Everything else, void included,
            /// gets null.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                // GetWindow always gives wrap 1, and GetMullWindowGroup gets a new Guid on every
                // call, so no two calls return the same group ID.
                object value = call.MethodName == "GetWindowGroupStandardObject" ? new WindowGroup { ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, DataAccess = Self }
                    : call.MethodName == "GetWindow" ? new Window { WrapID = 1, DataAccess = Self, ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, Dimensions = new DimensionList() }
                    : call.MethodName == "GetMullWindowGroup" ? new MullWindowGroups { ID = Guid.NewGuid(), CommonDLL = new VSACommon(), WrappingDLL = new Wrapping() }
                    : call.MethodName == "get_ParadigmPlusAppConfig" ? AppConfig
                    : call.MethodName == "GetProductLists" ? new System.Collections.Generic.List<ProductListInfo> { new ProductListInfo { ID = 3, BackendName = "Casements" } }
                    : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type)
                    : typeof(System.Collections.IList).IsAssignableFrom(type) && type.GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(type) : null;
                var args = call.Args;
                // LoadProductList hands back its tiles and questions through argument slots 2 and
                // 3, so those entries are replaced before the array is returned. The single tile
                // named Casement is the one the restore test loads.
                if (call.MethodName == "LoadProductList")
                {
                    args[2] = new System.Collections.Generic.List<ProductListTile> { new ProductListTile { BackendName = "Casement" } };
                    args[3] = new System.Collections.Generic.List<ProductListQuestion>();
                }
                // The whole argument array goes back as out arguments, so by-ref parameters
                // receive the values written above and others keep what the caller passed.
                return new ReturnMessage(value, args, args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>The configuration WindowAndDoorConfigurator builds to edit a line of one window.</summary>
        private static CombinedProductSelectionAndDECConfiguration EditConfiguration()
        {
            AWindowGroup configured = new WindowGroup { ParadigmPlusAppConfig = AppConfig, LibraryObject = Library };
            var set = new Windowset { ParentWindowGroup = configured, ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, Name = "Single", DisplayName = "Single", SeriesName = "S100" };
            var window = new Window { ParentWindowset = set, ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, Dimensions = new DimensionList() };
            window.GridPositions.Add(new GridPosition(0, 0));
            set.Windows.Add(window);
            // Called once the window is in the set, so that window is covered before the group is
            // serialized.
            set.FillWindowsWrap();
            configured.WindowSets.Add(set);
            // The line carries the group only as this serialized text, made with the flags false,
            // false and 1.
            var line = new clsLineItemMaster(10) { UnitConfiguration = configured.GetSerialization(false, false, 1, new PKSerializationParams()) };
            var proxy = new BrandDataAccess();
            var dataAccess = (IAppDataAccess)proxy.GetTransparentProxy();
            // Assigned right after the proxy is taken and before the configuration exists, so no
            // call reaches Invoke with Self still null.
            proxy.Self = dataAccess;
            // The same proxy is passed both directly and inside the multi-brand data access, so
            // every data call from the configuration or dialog ends in Invoke.
            var configuration = new CombinedProductSelectionAndDECConfiguration(null, line, new ConfiguratorAppObject(System.IO.Path.GetTempPath(), AppConfig, null), new clsQuotation(),
                false, false, dataAccess, new MultiBrandDataAccess(dataAccess), "Main", null, "Edit", ManufacturerMeasurementTypes.English, 0.125f, false, false, new ConfiguratorVersionInfo(),
                false, 1, false, false, false, true, null, null, null, null, null, null, new TormeVex.PerformanceData.ConfigurationSessionPerformanceInfo(), false, IntPtr.Zero, null, false, null, null, null);
            return configuration;
        }

        [Fact]
        public void AReadOnlyLineIsNotFinishedAndTheDialogStaysOpenWithTheSessionsMessage()
        {
            var configuration = EditConfiguration();
            using (var dialog = new CombinedProductSelectionAndDEC(configuration, ConfigurationSessionContexts.GeneralEditConfigurationFlow))
            {
                dialog.Show();
                // With OK set before Close, the close is an attempt to finish the line.
                // MessageBoxCloser.Run calls Close and returns the text of the message shown
                // during it.
                dialog.DialogResult = DialogResult.OK;

                Assert.Equal(WeltaRia.BusinessLogic.Resources.Strings.ViewOnlyLineMessage, MessageBoxCloser.Run(dialog.Close));

                // The message stops the close: the form stays visible, FormWasAccepted is neither
                // true nor false, and no output line is produced.
                Assert.True(dialog.Visible);
                Assert.Null(dialog.FormWasAccepted);
                Assert.Empty(configuration.OutputLineItemMasters);
            }
        }

        /// <summary>
        /// The product list tile WindowAndDoorConfigurator hands its configuration reaches the session: the saved state keeps it and a restore
        /// loads it again from the brand's lists (the configuration hid the session's selections under another type).
        /// </summary>
        [Fact]
        public void TheProductListTileHandedToTheConfigurationIsKeptInTheSessionsSavedState()
        {
            var configuration = EditConfiguration();
            // The selections are loaded through the configuration's own data access, so the
            // proxy's GetProductLists and LoadProductList supply the Casements list and Casement
            // tile.
            configuration.InitialProductListSelections = BusinessLogicProductLists.LoadProductListSelections(new ProductListSelectionParameters { ProductListBackendName = "Casements",
                ProductListTileBackendName = "Casement", ProductListTileDisplayName = "Casement", ProductListSearchText = string.Empty, SelectedAnswers = string.Empty }, configuration.AllDataAccess);
            var session = new ConfigurationSession(configuration, ConfigurationSessionContexts.EditLine);

            // A second fresh configuration with no initial selections, so only the restore can
            // fill them in.
            var restored = EditConfiguration();
            // Only the constructor's effect on restored matters: it writes the saved selections
            // back onto that configuration, and the session object itself is dropped.
            new ConfigurationSession(restored, session.CreateStateForRestore());

            Assert.Equal("Casement", restored.InitialProductListSelections.InputParameters.ProductListTileBackendName);
        }
    }
}
