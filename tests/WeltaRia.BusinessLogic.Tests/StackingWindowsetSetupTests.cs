/*
 * Runs side-by-side stacking and window set sync against the brand's PK library, loaded from the
 * build output. A remoting proxy implements the brand's data access interface so the group's
 * VSALibrary can fetch PK library classes. Helpers build such a group and single-window units that
 * carry a chosen Performance answer.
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
    /// The brand's window set set-up (WeltaRia.PKLibrary's WindowsetInitialSetup, from the build) run by
    /// the session's stacking and sync, through the group's library as a loaded brand has it.
    /// </summary>
    public class StackingWindowsetSetupTests
    {
        /// <summary>
        /// Four levels above the test's base directory, then its bin folder, which is where the
        /// class factory looks for the PK library.
        /// </summary>
        private static readonly string BuildOutput = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"));

        /// <summary>A brand's data access that hands out its PK library classes through the class factory.</summary>
        private class BrandLibraries : RealProxy
        {
            private readonly TelvoTia _factory = new TelvoTia();

            public BrandLibraries() : base(typeof(WeltaRia.Data.IDataAccess))
            {
                _factory.Initialize(false, null, BuildOutput, "Company", BuildOutput, null, (int)CompiledPKDLLTypes.VBNET, null, null,
                    -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            }

            /// <summary>
            /// Every interface call returns a default result: zero-initialised for value types, and
            /// null for reference types and void. The exception is GetPKLibrary, whose first two
            /// arguments go to the class factory to create the named PK library object.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                object value = type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                if (call.MethodName == "GetPKLibrary")
                    value = _factory.GetObject("pklibrary", call.Args[0].ToString(), (string)call.Args[1], 0);
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        private static WindowGroup BrandGroup()
        {
            return new WindowGroup { LibraryObject = new VSALibrary { DataAccess = (WeltaRia.Data.IDataAccess)new BrandLibraries().GetTransparentProxy() } };
        }

        private static Windowset Unit(AWindowGroup group, string performance)
        {
            var question = new Question { BackendName = "Performance" };
            question.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = performance });
            question.CurrentAnswer = question.Answers[0];
            var performanceGroup = new QuestionGroup { BackendName = "Performance" };
            performanceGroup.Questions.Add(question);
            // The PropertyBag must be a live Hashtable because sync stores its source link there,
            // as the second test shows.
            var set = new Windowset { Name = "Picture", ParentWindowGroup = group, Width = 36, Height = 48, PropertyBag = new Hashtable() };
            var window = new Window { ParentWindowset = set };
            window.QuestionGroups.Add(performanceGroup);
            set.Windows.Add(window);
            return set;
        }

        [Fact]
        public void AUnitStackedBesideABlastUnitIsOfferedNoMullAndJoinsItWithTheMullTheSetUpCleared()
        {
            var group = BrandGroup();
            var blast = Unit(group, "Blast Mitigation");
            group.WindowSets.Add(blast);
            var added = Unit(group, string.Empty);

            // The mulling site places the added unit on the blast unit's right. The call returns
            // true, the set-up leaves all four factory and field mull options hidden on the added
            // unit, and the group gains exactly one mull, of type Unknown.
            Assert.True(ConfigurationSessionHelper.PerformSideBySideStackingLogic(added, false, -1,
                new MullingSiteList { new MullingSite { Windowset = blast, OnRight = true } }, false, null,
                BeforeStackingRulesDisplayedParameters.StackingRulesMode.Standard, new AddFormBusinessLogic(null, null, true), group, null, null));

            Assert.True(added.HideVerticalFactoryMull && added.HideVerticalFieldMull && added.HideHorizontalFactoryMull && added.HideHorizontalFieldMull);
            Assert.Equal(MullTypes.Unknown, Assert.Single(group.mulls).MullType);
        }

        [Fact]
        public void AWindowSetSyncedBeforeItHasUnitsIsLinkedToItsSourceForTheSetUp()
        {
            var group = BrandGroup();
            var source = Unit(group, string.Empty);
            AWindowset target = new Windowset { PropertyBag = new Hashtable() };

            // The target has no windows yet. Sync stores the source in the target's PropertyBag
            // under the target's ID plus a fixed suffix, and the model hooks tests show the layout
            // wrap removing that key.
            SyncWindowSetObjects.SyncWindowSetData(group, source, ref target, false, "Call Width", "Call Height", false, false,
                SynchronizationContext.ChangeSelection);

            Assert.Same(source, target.PropertyBag[target.ID.ToString() + "Linked SourceWS by TargetWS for SyncWSData"]);
        }
    }
}
