/*
 * Tests that starting a session to edit a line rebuilds the window group from the line's
 * serialized unit configuration. A group with one single-window set is built, serialized into a
 * line, and handed to the session through its parameters. A remoting proxy implements the data
 * access interface, so the session can ask for a blank standard group without a database. The test
 * then checks the loaded set, the original group returned as an out value, and the assessment
 * flag.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.Data;
using WeltaRia.WebServicesCommon;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The window group a session starts on.</summary>
    public class ConfigurationSessionHelperStartTests
    {
        /// <summary>An edited line's group is loaded from the line's text, apart from the untouched original.</summary>
        [Fact]
        public void AnEditedLineStartsOnItsOwnGroup()
        {
            // One app config and one library object are shared by the group, the set, the window
            // and every group the proxy returns.
            var appConfig = new ParadigmPlusAppConfig(string.Empty, System.IO.Path.GetTempPath());
            var library = new VSALibrary();
            AWindowGroup configured = new WindowGroup { ParadigmPlusAppConfig = appConfig, LibraryObject = library };
            var set = new Windowset { ParentWindowGroup = configured, ParadigmPlusAppConfig = appConfig, LibraryObject = library, Name = "Single", DisplayName = "Single", SeriesName = "S100" };
            var window = new Window { ParentWindowset = set, ParadigmPlusAppConfig = appConfig, LibraryObject = library, Dimensions = new DimensionList() };
            window.GridPositions.Add(new GridPosition(0, 0));
            set.Windows.Add(window);
            set.FillWindowsWrap();
            configured.WindowSets.Add(set);
            // The line is numbered 10 and carries the group's serialization. The loaded group must
            // match it by set ID and window count.
            var line = new clsLineItemMaster(10) { UnitConfiguration = configured.GetSerialization(false, false, 1, new PKSerializationParams()) };
            var configInfo = new ConfigurationSessionParameters(null, line, null, new clsQuotation(), false, false, null, null, null,
                ManufacturerMeasurementTypes.English, 0.125f, false, false, null, false, 1, false, false, false, false, null, null, null, null,
                null, null, null, false, null, false, null, null, null, false, null, null, false);
            // Every call on this interface reaches GroupDataAccess.Invoke.
            configInfo.MainDataAccess = (IAppDataAccess)new GroupDataAccess(appConfig, library).GetTransparentProxy();

            var windowGroup = ConfigurationSessionHelper.InitializeWindowGroup(ConfigurationSessionContexts.EditLine, configInfo, line, null,
                out var tag, out var forceAssessment, out var forceFavorite, out var original, out var originalCopy);

            var loaded = Assert.Single(windowGroup.WindowSets);
            Assert.Equal(set.ID, loaded.ID);
            Assert.Single(loaded.Windows);
            // The returned group is expected to be a separate object from the original that the
            // call hands out.
            Assert.NotSame(original, windowGroup);
            Assert.False(forceAssessment);
        }

        /// <summary>A data access that hands a new window group and answers every other call with nothing.</summary>
        private class GroupDataAccess : RealProxy
        {
            /// <summary>
            /// These are captured so that each group the proxy returns shares its config and
            /// library with the set built in the test.
            /// </summary>
            private readonly ParadigmPlusAppConfig _appConfig;
            private readonly VSALibrary _library;

            public GroupDataAccess(ParadigmPlusAppConfig appConfig, VSALibrary library) : base(typeof(IAppDataAccess))
            {
                _appConfig = appConfig;
                _library = library;
            }

            public override IMessage Invoke(IMessage msg)
            {
                // GetWindowGroupStandardObject gets a new, empty group. Every other method gets
                // the default of its value return type, such as 0 or false, or null for reference
                // types and void. The reply carries no out arguments.
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                var value = call.MethodName == "GetWindowGroupStandardObject" ? new WindowGroup { ParadigmPlusAppConfig = _appConfig, LibraryObject = _library }
                    : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }
    }
}
