/*
 * Runs model entry points that call into the brand's PK library, which a class factory loads from
 * a client folder, and checks their effects on plain model objects. A remoting proxy implements
 * the data access interface so a VSALibrary can fetch PK library classes. The tests cover a window
 * set's initialize and layout wraps, a group's saved XML and the group-wide lite count, and a
 * helper draws grille bars as closed outlines.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using TormeVex;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>
    /// The model's own points that run the brand's PK library (from the build): a window set's
    /// initialize and layout wraps run WeltaRia.PKLibrary's WindowsetInitialSetup, and a group's combined grille
    /// gives the lite count of PK 1008's grid filter.
    /// </summary>
    public class WindowsetModelHooksTests
    {
        /// <summary>
        /// Four levels above the base directory, then bin. It is internal, as is Library, so both
        /// are visible across the test assembly.
        /// </summary>
        internal static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        /// <summary>A brand's data access whose PK library classes the class factory makes from a client folder.</summary>
        private class BrandLibraries : RealProxy
        {
            private readonly TelvoTia _factory = new TelvoTia();

            public BrandLibraries(string clientFolder) : base(typeof(WeltaRia.Data.IDataAccess))
            {
                _factory.Initialize(false, null, clientFolder, "Company", clientFolder, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                    -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            }

            /// <summary>
            /// A factory failure is returned as an exception message. Remoting then rethrows it to
            /// whoever called the data access method, while other calls still get default results.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                try
                {
                    if (call.MethodName == "GetPKLibrary")
                        value = _factory.GetObject("pklibrary", call.Args[0].ToString(), (string)call.Args[1], 0);
                }
                catch (Exception ex)
                {
                    return new ReturnMessage(ex, call);
                }
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        internal static VSALibrary Library(string clientFolder)
        {
            return new VSALibrary { DataAccess = (WeltaRia.Data.IDataAccess)new BrandLibraries(clientFolder).GetTransparentProxy() };
        }

        /// <summary>
        /// Adds a one-answer Number Wide question to the window set's layout questions and returns
        /// it so its visibility can be checked after initialization.
        /// </summary>
        private static Question NumberWide(Windowset windowset)
        {
            var numberWide = new Question { BackendName = "Number Wide" };
            numberWide.Answers.Add(new Answer { BackendName = "1" });
            windowset.LayoutQuestions.Add(numberWide);
            return numberWide;
        }

        [Fact]
        public void AWindowSetInitializedThroughTheModelRunsTheBrandsSetUpAndABrandWithoutItRunsNone()
        {
            var windowset = new Windowset { LibraryObject = Library(BuildOutput) };
            var numberWide = NumberWide(windowset);

            windowset.InitializeWrap();

            // WeltaRia.PKLibrary hides a Number Wide that offers one answer.
            Assert.False(numberWide.Visible);

            // A fresh temp folder holding only an empty library subfolder gives the factory no PK
            // library to load. Initialization then runs no brand set-up and the question stays
            // visible.
            string emptyClient = Path.Combine(Path.GetTempPath(), "NoPK205_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(emptyClient, "library"));
            var plain = new Windowset { LibraryObject = Library(emptyClient) };
            var shown = NumberWide(plain);
            plain.InitializeWrap();
            Assert.True(shown.Visible);
        }

        [Fact]
        public void AWindowSetLaidOutThroughTheModelUsesItsSyncLinkBeforeAndClearsAGridUnitsGrowSizeAfter()
        {
            var source = new Windowset { Name = "Picture", PropertyBag = new Hashtable() };
            var target = new Windowset { Name = "Picture", LibraryObject = Library(BuildOutput), PropertyBag = new Hashtable(), Shape = WindowTypes.GridUnit, GrowSize = true, KeepGrowVisible = true };
            // The same key that sync writes: the target's ID followed by the fixed suffix.
            string link = target.ID.ToString() + "Linked SourceWS by TargetWS for SyncWSData";
            target.PropertyBag[link] = source;

            // After the wrap, the link is gone from the PropertyBag and both grow flags of the
            // grid unit are false.
            target.ApplyLayoutChangesWrap();

            Assert.False(target.PropertyBag.Contains(link));
            Assert.False(target.GrowSize || target.KeepGrowVisible);
        }

        [Fact]
        public void ADividedHeadUnitSavedThroughTheModelCarriesTheBrandsStickyHeight()
        {
            var library = Library(BuildOutput);
            var config = new ParadigmPlusAppConfig(string.Empty, Path.GetTempPath());
            var group = new WindowGroup { LibraryObject = library, ParadigmPlusAppConfig = config };
            var set = new Windowset { Name = "Picture", DisplayName = "Picture", SeriesName = "S100", LibraryObject = library, ParadigmPlusAppConfig = config, ParentWindowGroup = group };
            // A single divided-head window with StickyHeight set. The group, the set and the
            // window share one library and one app config.
            set.Windows.Add(new Window { LibraryObject = library, ParadigmPlusAppConfig = config, ParentWindowset = set, SubUnitType = SubUnitTypes.None, ProductConfiguration = ProductConfigurations.DividedHead, StickyHeight = true });
            group.WindowSets.Add(set);

            // The group's saved XML carries the window's sticky height as a lowercase stickyheight
            // element whose text is True.
            string xml = group.GetSerialization(false, false, 1, new WeltaRia.WebServicesCommon.PKSerializationParams());

            Assert.Contains("<stickyheight>True</stickyheight>", xml);
        }

        private static GrilleBar Bar(float x1, float y1, float x2, float y2)
        {
            var bar = new GrilleBar(GrilleBarTypes.FullBar) { DrawStartX = x1, DrawStartY = y1, DrawEndX = x2, DrawEndY = y2 };
            // A bar with equal x ends is vertical and gets a half-width of 0.5 in x; every other
            // bar is offset 0.5 in y. The four segments trace a closed one-unit-wide outline
            // around the centre line. For example, Bar(15, 0, 15, 40) outlines x 14.5 to 15.5 and
            // y 0 to 40.
            float w = x1 == x2 ? 0.5f : 0f, h = x1 == x2 ? 0f : 0.5f;
            bar.GrilleBarSegments.AddLineSegment(x1 - w, y1 - h, x2 - w, y2 - h);
            bar.GrilleBarSegments.AddLineSegment(x2 - w, y2 - h, x2 + w, y2 + h);
            bar.GrilleBarSegments.AddLineSegment(x2 + w, y2 + h, x1 + w, y1 + h);
            bar.GrilleBarSegments.AddLineSegment(x1 + w, y1 + h, x1 - w, y1 - h);
            return bar;
        }

        [Fact]
        public void TheGroupWideLiteCountCountsFourLitesWhereTwoBarsCross()
        {
            var library = Library(BuildOutput);
            var group = new WindowGroup { LibraryObject = library };
            var windowset = new Windowset { ParentWindowGroup = group };
            var pane = new Glass { Width = 30, Height = 40 };
            // The pane's outline is a closed 30 by 40 rectangle starting at the origin.
            pane.DOSegments.AddLineSegment(0, 0, 0, 40);
            pane.DOSegments.AddLineSegment(0, 40, 30, 40);
            pane.DOSegments.AddLineSegment(30, 40, 30, 0);
            pane.DOSegments.AddLineSegment(30, 0, 0, 0);
            var lites = new Question { BackendName = "Number of Lites" };
            pane.Questions.Add(lites);
            var unit = new Window { ParentWindowset = windowset, Width = 30, Height = 40, Grillepattern = new clsGrillePattern { GPI = 1 } };
            unit.glass.Add(pane);
            unit.Grillepattern.GrilleBars.Add(Bar(15, 0, 15, 40));
            unit.Grillepattern.GrilleBars.Add(Bar(0, 20, 30, 20));
            windowset.Windows.Add(unit);
            group.WindowSets.Add(windowset);

            // The vertical bar at x 15 and the horizontal bar at y 20 cross once inside the pane,
            // cutting it into four 15 by 20 lites. The PK function writes that count to the pane's
            // Number of Lites question.
            library.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "calcGrilleLites", group);

            Assert.Equal(4f, lites.CurrentFloatValue);
        }
    }
}
