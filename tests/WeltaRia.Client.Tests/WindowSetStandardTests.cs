/*
 * Checks UpdateWindowSetStandard on a configurator whose data access is a proxy. The proxy gives
 * an empty set of WSID 4, builds and records a window for each WID asked, and returns the stored
 * text for each window standard ID. The test serializes a two-window set whose windows point at
 * standards of widths 30 and 31. It expects the same text back, the set's standard hash, and
 * recorded windows with those widths in that order. A second test calls the private MessageCount
 * by reflection with a three-change message text.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TormeVex;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.Client.Tests
{
    /// <summary>A window set standard loaded back by the configurator (WeltaRia.Client's UpdateWindowSetStandard).</summary>
    public class WindowSetStandardTests
    {
        private static readonly ParadigmPlusAppConfig AppConfig = new ParadigmPlusAppConfig(string.Empty, System.IO.Path.GetTempPath());

        /// <summary>The brand's data access: an empty set of WSID 4, a window of each WID, each window standard's text; nothing else.</summary>
        private class BrandDataAccess : RealProxy
        {
            public IAppDataAccess Self;
            /// <summary>
            /// Every window GetWindow built, in call order, so the test can read the widths loaded
            /// into them.
            /// </summary>
            public readonly List<Window> Windows = new List<Window>();
            /// <summary>
            /// Standard text keyed by StandardID; asking GetWindowStandard for an ID never added
            /// throws KeyNotFoundException from the dictionary.
            /// </summary>
            public readonly Dictionary<Guid, string> WindowStandards = new Dictionary<Guid, string>();

            public BrandDataAccess() : base(typeof(IAppDataAccess))
            {
            }

            /// <summary>
            /// Only the three named calls get built values; any other value-type return gets its
            /// default, and every other reference return is null.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                object value = null;
                if (call.MethodName == "GetWindowSet")
                    value = new Windowset(Self) { ParadigmPlusAppConfig = AppConfig, WSID = 4 };
                else if (call.MethodName == "GetWindow")
                {
                    // The WID is the call's first argument, cast to int.
                    var window = new Window { WID = (int)call.Args[0], DataAccess = Self, ParadigmPlusAppConfig = AppConfig, Dimensions = new DimensionList() };
                    Windows.Add(window);
                    value = window;
                }
                else if (call.MethodName == "GetWindowStandard")
                    value = WindowStandards[(Guid)call.Args[0]];
                else if (type.IsValueType && type != typeof(void))
                    value = Activator.CreateInstance(type);
                return new ReturnMessage(value, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// Sets the configurator's oDA field, so its data calls go to the proxy.
        /// </summary>
        private class Configurator : WindowAndDoorConfigurator
        {
            public Configurator(IAppDataAccess dataAccess)
            {
                oDA = dataAccess;
            }
        }

        [Fact]
        public void AWindowSetStandardLoadsItsWindowsWithTheirStandardsAtTheirGridPositions()
        {
            var proxy = new BrandDataAccess();
            proxy.Self = (IAppDataAccess)proxy.GetTransparentProxy();
            var set = new Windowset { ParadigmPlusAppConfig = AppConfig, WSID = 4 };
            // Column 0 gets WID 7 and width 30, column 1 gets WID 8 and width 31, each at row 0 of
            // its own column.
            for (int column = 0; column < 2; column++)
            {
                var standard = new Window { WID = 7 + column, Width = 30 + column, ParadigmPlusAppConfig = AppConfig, Dimensions = new DimensionList(), ParentWrapping = new VSAWrapping(), LibraryObject = new VSALibrary() };
                var window = new Window { WID = 7 + column, StandardID = Guid.NewGuid(), ParentWindowset = set, ParadigmPlusAppConfig = AppConfig, Dimensions = new DimensionList() };
                window.GridPositions.Add(new GridPosition(0, column));
                // Stored under the set window's new StandardID, which is the key GetWindowStandard
                // receives.
                proxy.WindowStandards[window.StandardID] = standard.GetSerialization(true, false);
                set.Windows.Add(window);
            }
            string xml = set.GetStandardSerialization();
            // The text goes in by ref, so a separate copy lets the test compare what comes back
            // with what was sent.
            string loaded = xml;
            float height = 0, width = 0;
            int hash = 0;

            Assert.True(new Configurator(proxy.Self).UpdateWindowSetStandard(ref loaded, ref height, ref width, ref hash, 4));

            Assert.Equal(xml, loaded);
            Assert.Equal(set.CalculateWindowSetStandardHashCode(), hash);
            // Widths 30 and 31, in that order, show each recorded window loaded its own standard.
            Assert.Equal(new[] { 30f, 31f }, proxy.Windows.ConvertAll(w => w.Width));
        }

        [Fact]
        public void OnlyTheMessagesOfTheAskedLevelAreCounted()
        {
            // A product knowledge update is good while its messages hold no fatal one, whatever warnings they hold.
            string messages = "<Changes><Change Value=\"a\" ErrorLevel=\"1\" Message=\"\" /><Change Value=\"b\" ErrorLevel=\"3\" Message=\"\" /><Change Value=\"c\" ErrorLevel=\"1\" Message=\"\" /></Changes>";
            // MessageCount is a non-public instance method, so it is reached by reflection.
            MethodInfo count = typeof(WindowAndDoorConfigurator).GetMethod("MessageCount", BindingFlags.Instance | BindingFlags.NonPublic);

            // One change has ErrorLevel 3 and two have ErrorLevel 1. The expected counts are 1
            // when asking for Fatal and 0 when asking for Error, so changes at another level are
            // not counted toward the asked one.
            Assert.Equal(1, count.Invoke(new WindowAndDoorConfigurator(), new object[] { messages, PKConversionErrorLevels.Fatal }));
            Assert.Equal(0, count.Invoke(new WindowAndDoorConfigurator(), new object[] { messages, PKConversionErrorLevels.Error }));
        }
    }
}
