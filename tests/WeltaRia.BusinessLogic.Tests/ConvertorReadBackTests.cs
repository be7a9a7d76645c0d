/*
 * Saves a one-window group as a line item's text with GetSerialization, reads it back through
 * Convertor.ConvertLIMToWG, and checks that the set's ID and WSID and a chosen answer survive
 * along with the line's number and quantity. The convertor's data access is a RealProxy over
 * IAppDataAccess, so every call the convertor makes through it lands in Invoke. There,
 * GetWindowGroupStandardObject yields a fresh, empty window group sharing the test's library and
 * config, and every other method yields its return type's default. SavedLine builds and serializes
 * the group, and the test compares five values in one array.
 */
using System;
using System.IO;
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
    /// <summary>A line's saved window group read back by the Convertor, as the session does for an edited line.</summary>
    public class ConvertorReadBackTests
    {
        /// <summary>
        /// Shared by every object here, so the saved group and the group read back use the same
        /// config and library; the config is built from an empty string and the temp folder.
        /// </summary>
        private static readonly ParadigmPlusAppConfig Config = new ParadigmPlusAppConfig(string.Empty, Path.GetTempPath());
        private static readonly VSALibrary Library = new VSALibrary();

        /// <summary>A brand's data access that hands out new, empty window groups.</summary>
        private class GroupDataAccess : RealProxy
        {
            public GroupDataAccess() : base(typeof(IAppDataAccess))
            {
            }

            /// <summary>
            /// Each interface call made through the transparent proxy arrives here as a method-call
            /// message.
            /// </summary>
            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                // Value return types other than void get a default instance from Activator;
                // reference types and void get null.
                var value = call.MethodName == "GetWindowGroupStandardObject" ? new WindowGroup { LibraryObject = Library, ParadigmPlusAppConfig = Config }
                    : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                // The reply carries the value with no out arguments, plus the call's own context
                // and message.
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        private static clsLineItemMaster SavedLine(out WindowGroup group)
        {
            // Every object gets the shared library and config, the same ones the proxy gives the
            // group it hands out.
            group = new WindowGroup { LibraryObject = Library, ParadigmPlusAppConfig = Config };
            var set = new Windowset { LibraryObject = Library, ParadigmPlusAppConfig = Config, WSID = 7, Name = "Twin", DisplayName = "Twin", SeriesName = "S100", Width = 72f, Height = 48f, NumberWide = 1, NumberHigh = 1 };
            // Parent links are set by hand: the set points at the group here and the window at the
            // set below.
            set.ParentWindowGroup = group;
            group.WindowSets.Add(set);
            var window = new Window { LibraryObject = Library, ParadigmPlusAppConfig = Config, ParentWindowset = set, WID = 1 };
            var color = new Question { QuestionID = Guid.NewGuid(), BackendName = "Color", DisplayName = "Color" };
            color.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = "Tan", DisplayName = "Tan" });
            color.CurrentAnswer = color.Answers[0];
            var options = new QuestionGroup { ID = Guid.NewGuid(), Name = "Options", BackendName = "Options" };
            options.Questions.Add(color);
            window.QuestionGroups.Add(options);
            // One width dimension of 72, matching the set's width.
            window.Dimensions = new DimensionList { new Dimension { DimensionID = Guid.NewGuid(), BackendName = "Width", Value = 72f } };
            // The window takes grid cell 0, 0 of the one-by-one set.
            window.GridPositions.Add(new GridPosition(0, 0));
            set.Windows.Add(window);
            // The line is numbered 30 with quantity 2, and UnitConfiguration holds the group
            // serialized at PK version 1; 30 and 2 are the values expected back as BaseNumber and
            // Quantity.
            return new clsLineItemMaster(30) { Quantity = 2, UnitConfiguration = group.GetSerialization(false, false, 1, new PKSerializationParams()) };
        }

        [Fact]
        public void ALinesSavedGroupReadsBackWithItsUnitsAndAnswers()
        {
            var line = SavedLine(out WindowGroup saved);
            // Through this proxy the convertor only ever gets empty groups, so the values compared
            // below must come from the line itself.
            var parameters = new ConvertLIMToWGParams { DataAccess = (IDataAccess)new GroupDataAccess().GetTransparentProxy() };

            var group = new Convertor(false, null, true).ConvertLIMToWG(line, parameters);

            // The read-back set's ID is compared with the saved one, so reading keeps the ID
            // rather than making a new one; the quantity comes back as the float 2.
            Assert.Equal(new object[] { saved.WindowSets[0].ID, 30, 2f, 7, "Tan" }, new object[] { group.WindowSets[0].ID, group.BaseNumber, group.Quantity,
                group.WindowSets[0].WSID, ((AWindow)group.WindowSets[0].Windows[0]).QuestionGroups[0].Questions[0].CurrentAnswer.DisplayName });
        }
    }
}
