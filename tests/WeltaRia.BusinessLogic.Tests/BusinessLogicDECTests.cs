/*
 * Tests BusinessLogicDEC's static helpers on groups built in memory. BrandDataAccess is a
 * RealProxy over IAppDataAccess that answers only the current brand ID, which is enough to filter
 * preferences by brand. SetOf, Asking and WindowAsking build window sets with linked windows,
 * questions with their answers, and windows holding one question group. The tests cover unit
 * selection, unit deletion with its mulls, limitation stops, answering a new line from an
 * assessment, the brand's preferences and line defaults, bill of materials XML read back through
 * its own parser, and which unit a copy takes.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Xml.Linq;
using TormeVex;
using WeltaRia.Data;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The DEC mode logic the configuration session (WeltaRia.BusinessLogic) drives.</summary>
    public class BusinessLogicDECTests
    {
        /// <summary>A brand's data access that knows only its brand ID.</summary>
        private class BrandDataAccess : RealProxy
        {
            /// <summary>
            /// This is the value returned for CurrentBrandID.
            /// </summary>
            private readonly int _brandID;

            public BrandDataAccess(int brandID) : base(typeof(IAppDataAccess))
            {
                _brandID = brandID;
            }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                // Any other member gets its return type's default: zero or false for value types,
                // null for reference types and void.
                var value = call.MethodName == "get_CurrentBrandID" ? _brandID
                    : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }

            /// <summary>
            /// Casting the transparent proxy is what lets it stand wherever an IAppDataAccess is
            /// expected.
            /// </summary>
            public static IAppDataAccess Of(int brandID)
            {
                return (IAppDataAccess)new BrandDataAccess(brandID).GetTransparentProxy();
            }
        }

        /// <summary>
        /// Each window is pointed back at its set as it is added, so the window-to-set link and the
        /// set-to-window link always agree.
        /// </summary>
        private static Windowset SetOf(params Window[] windows)
        {
            var set = new Windowset();
            foreach (var window in windows)
            {
                window.ParentWindowset = set;
                set.Windows.Add(window);
            }
            return set;
        }

        /// <summary>
        /// Each answer gets a fresh ID, and answers keep the order given, so Answers[1] is the
        /// second name.
        /// </summary>
        private static Question Asking(string name, params string[] answers)
        {
            var question = new Question { BackendName = name };
            foreach (var answer in answers)
                question.Answers.Add(new Answer { BackendName = answer, ID = Guid.NewGuid() });
            return question;
        }

        /// <summary>
        /// All the questions go into one group named "Unit", in the order given.
        /// </summary>
        private static Window WindowAsking(params Question[] questions)
        {
            var window = new Window();
            var group = new QuestionGroup { BackendName = "Unit" };
            group.Questions.AddRange(questions);
            window.QuestionGroups.Add(group);
            return window;
        }

        [Fact]
        public void TheProductShownForChangeIsTheOneWindowSetTheSelectedUnitsStandIn()
        {
            var a = new Window();
            var b = new Window();
            var group = new WindowGroup();
            group.WindowSets.Add(SetOf(a));
            group.WindowSets.Add(SetOf(b));

            // Selecting b's ID picks the set that holds b, which is at index 1.
            Assert.True(BusinessLogicDEC.DetermineSelectedWindowset(group, true, new List<Guid> { b.ID }, out var selected, out var index));
            Assert.Same(group.WindowSets[1], selected);
            Assert.Equal(1, index);
            // Two selected windows in different sets are not one window set, so the result is
            // false, null and -1.
            Assert.False(BusinessLogicDEC.DetermineSelectedWindowset(group, true, new List<Guid> { a.ID, b.ID }, out selected, out index));
            Assert.Null(selected);
            Assert.Equal(-1, index);
            // With the second argument false, the result is false even with no selection list.
            Assert.False(BusinessLogicDEC.DetermineSelectedWindowset(group, false, null, out selected, out _));
        }

        [Fact]
        public void ADeletedUnitTakesItsMullsAndTheLastUnitMayNotBeDeleted()
        {
            var left = new Window();
            var right = new Window();
            var group = new WindowGroup();
            group.WindowSets.Add(SetOf(left));
            group.WindowSets.Add(SetOf(right));
            var mull = new Mull(MullOrientations.Vertical);
            mull.LeftWindows.Add(left);
            mull.RightWindows.Add(right);
            group.mulls.Add(mull);
            // The mull is recorded in three places: the group, the left set's RightMulls and the
            // right set's LeftMulls. Deleting the unit must clear each of them.
            group.WindowSets[0].RightMulls.Add(mull);
            group.WindowSets[1].LeftMulls.Add(mull);

            // An allowed deletion leaves the message null.
            Assert.True(BusinessLogicDEC.CanDeleteWindowset(group, group.WindowSets[1], out var message));
            Assert.Null(message);
            BusinessLogicDEC.DeleteUnit(group, group.WindowSets[1]);

            Assert.Single(group.WindowSets);
            Assert.Empty(group.mulls);
            Assert.Empty(group.WindowSets[0].RightMulls);
            // The only remaining unit may not be deleted, and the reason is the
            // CannotDeleteTheOnlyUnit resource string.
            Assert.False(BusinessLogicDEC.CanDeleteWindowset(group, group.WindowSets[0], out message));
            Assert.Equal(Resources.Strings.CannotDeleteTheOnlyUnit, message);
        }

        [Fact]
        public void SoftStopsAreClearedBeforeFinishingAndAHardLimitationStopsTheLine()
        {
            var group = new WindowGroup();
            var unit = new MullWindowGroups { CommonDLL = new VSACommon() };
            unit.CommonDLL.LimitationErrors.Add(new Limitations { LimitationLevel = LimitationLevels.Soft });
            unit.CommonDLL.LimitationErrors.Add(new Limitations { LimitationLevel = LimitationLevels.Note });
            group.mullWindowGroups.Add(unit);

            // Soft limitations are removed and the Note stays, leaving one entry.
            BusinessLogicDEC.ClearSoftStops(group);
            Assert.Single(unit.CommonDLL.LimitationErrors);
            // A Note alone is not a hard stop.
            Assert.False(BusinessLogicDEC.CheckForHardStop(group, false, out var sunroom));

            unit.CommonDLL.LimitationErrors.Add(new Limitations { LimitationLevel = LimitationLevels.Hard, LimitationType = LimitationTypes.Window });
            // A Hard limitation of type Window is a hard stop, and sunroom stays false because its
            // type is Window.
            Assert.True(BusinessLogicDEC.CheckForHardStop(group, false, out sunroom));
            Assert.False(sunroom);
            // With the second argument true, the check returns false even though a hard limitation
            // is present.
            Assert.False(BusinessLogicDEC.CheckForHardStop(group, true, out _));
            // This group has not been through BetweenInitialProductSelectionAndDEC. The next test
            // expects true after that call.
            Assert.False(BusinessLogicDEC.HaveCustomLine(group));
        }

        [Fact]
        public void ANewLineTakesTheAssessmentsAnswersTheBrandsActivePreferencesAndTheLineDefaults()
        {
            var color = Asking("Color", "White", "Tan");
            var screen = Asking("Screen", "Full", "Half");
            var glass = Asking("Glass", "Clear", "LowE");
            var window = WindowAsking(color, screen, glass);
            // Brand 7 is reported as current, so only brand 7's preferences can apply.
            var group = new WindowGroup { DataAccess = BrandDataAccess.Of(7) };
            group.WindowSets.Add(SetOf(window));
            group.mullWindowGroups.Add(new MullWindowGroups { CommonDLL = new VSACommon() });

            // The assessment answers Glass with "Tinted", which the line's Glass question (Clear,
            // LowE) does not offer. Glass stays unanswered and one message names Tinted.
            var assessed = Asking("Glass", "Clear", "Tinted");
            assessed.CurrentAnswer = assessed.Answers[1];
            var assessment = new WindowGroup();
            assessment.WindowSets.Add(SetOf(WindowAsking(assessed)));

            // " color " still answers Color, so names are matched trimmed and regardless of case.
            // Screen's brand 7 entry is inactive and the brand 8 entry is another brand's, so
            // neither applies.
            var preferences = new GlobalChangeList
            {
                new GlobalChange { Name = " color ", MatchUnanswered = true, ReplacementValue = "Tan", BrandID = 7, TreatAsPreference = true, PreferenceIsActive = true },
                new GlobalChange { Name = "Screen", MatchUnanswered = true, ReplacementValue = "Half", BrandID = 7, TreatAsPreference = true, PreferenceIsActive = false },
                new GlobalChange { Name = "Screen", MatchUnanswered = true, ReplacementValue = "Half", BrandID = 8, TreatAsPreference = true, PreferenceIsActive = true },
            };
            // The line default answers Screen with Full, which is recorded as answered by
            // GlobalChanges.
            var lineDefaults = new GlobalChangeList { new GlobalChange { Name = "Screen", MatchUnanswered = true, ReplacementValue = "Full" } };
            int windowPreferences = 0, grillePreferences = 0;

            BusinessLogicDEC.BetweenInitialProductSelectionAndDEC(group, assessment, out var messages, true, ref windowPreferences, ref grillePreferences,
                NomenclatureRoles.BuildFromAssessment, lineDefaults, preferences, false);

            Assert.Equal("Tan", color.CurrentAnswer.BackendName);
            Assert.Equal(AnsweredBy.Preferences, color.AnsweredBy);
            Assert.Equal("Full", screen.CurrentAnswer.BackendName);
            Assert.Equal(AnsweredBy.GlobalChanges, screen.AnsweredBy);
            Assert.Null(glass.CurrentAnswer);
            // Only Color was answered by a preference, so the window count is 1. No grille
            // preference applied.
            Assert.Equal(1, windowPreferences);
            Assert.Equal(0, grillePreferences);
            Assert.Contains("Tinted", Assert.Single(messages).Message);
            Assert.True(BusinessLogicDEC.HaveCustomLine(group));
        }

        [Fact]
        public void AFavoriteKeepsItsOwnAnswersOverThePreferences()
        {
            var color = Asking("Color", "White", "Tan");
            var group = new WindowGroup { DataAccess = BrandDataAccess.Of(7) };
            group.WindowSets.Add(SetOf(WindowAsking(color)));
            var preferences = new GlobalChangeList { new GlobalChange { Name = "Color", MatchUnanswered = true, ReplacementValue = "Tan", BrandID = 7, TreatAsPreference = true, PreferenceIsActive = true } };
            int windowPreferences = 0, grillePreferences = 0;

            // With the last argument true and no assessment, the active brand 7 preference is not
            // applied, nothing is counted, and no message is produced.
            BusinessLogicDEC.BetweenInitialProductSelectionAndDEC(group, null, out var messages, false, ref windowPreferences, ref grillePreferences,
                NomenclatureRoles.Parent, null, preferences, true);

            Assert.Null(color.CurrentAnswer);
            Assert.Equal(0, windowPreferences);
            Assert.Empty(messages);
        }

        [Fact]
        public void TheBillOfMaterialsListsEachUnitsAssembliesWithTheirParts()
        {
            var group = new WindowGroup();
            var unit = new MullWindowGroups { ID = Guid.NewGuid(), CommonDLL = new VSACommon() };
            var frame = new MultilevelBom("Frame", 2);
            frame.Parts.Add(new MultilevelBomPart("P-100", 4));
            unit.CommonDLL.MultiLevelBOM.Add(frame);
            var window = new Window();
            window.MultiLevelBOM.Add(new MultilevelBom("Sash", 2) { BomAssemblyType = BomAssemblyTypes.Sash });
            ((MultilevelBom)window.MultiLevelBOM[0]).Instructions.Add(new MultilevelBomInstruction("Width", 30, InstructionTypes.CutLength));
            unit.Windows.Add(window);
            group.mullWindowGroups.Add(unit);

            // The document as the readers of a line's bill take it (MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM).
            var xml = BusinessLogicDEC.GetMultiBOMXML(group);
            // The XML is parsed back with the bill of materials reader, which yields one line for
            // the single mull window group.
            var line = Assert.Single(MultilevelBom.GetMultilevelBillOfMaterialsForLine(xml));

            // The line item ID is the unit's Guid in its default string form.
            Assert.Equal(unit.ID.ToString(), line.LineItemID);
            var common = (MultilevelBom)Assert.Single(line.CommonAssemblies);
            // Tuple equality checks the assembly name, the part ID and the part value (4 as a
            // double) in one assert.
            Assert.Equal(("Frame", "P-100", 4d), (common.Name, ((MultilevelBomPart)common.Parts[0]).ID, ((MultilevelBomPart)common.Parts[0]).Value));
            // Window assemblies are nested per window: the outer Single is the one window and the
            // inner Single is its Sash assembly.
            var sash = (MultilevelBom)Assert.Single(Assert.Single(line.WindowAssemblies));
            Assert.Equal(("Sash", BomAssemblyTypes.Sash, InstructionTypes.CutLength), (sash.Name, sash.BomAssemblyType, sash.Instructions["Width"].InstructionType));
            // WeltaRia.LineItemOptions stores an assembly's type as the number it parses.
            Assert.Equal("5", XElement.Parse(xml).Element("LineItemBOMs").Element("LineItemBOM").Element("Windows").Element("Window").Element("BOMS").Element("BOM").Element("multilevelbom").Element("bomassemblytype").Value);
        }

        [Fact]
        public void AMullAndCopyCopiesTheWholeSingleOrTheOneWindowSelected()
        {
            var a = new Window();
            var b = new Window();
            var pair = SetOf(a, b);
            var single = SetOf(new Window());

            // In a set of two windows, selecting one copies only that window, and no whole set is
            // returned.
            BusinessLogicDEC.GetUnitToCopyFromCurrentSelection(pair, new List<Guid> { b.ID }, null, out var setToCopy, out var windowToCopy);
            Assert.Null(setToCopy);
            Assert.Same(b, windowToCopy);
            // A set with one window is copied whole even with an empty selection.
            BusinessLogicDEC.GetUnitToCopyFromCurrentSelection(single, new List<Guid>(), null, out setToCopy, out windowToCopy);
            Assert.Same(single, setToCopy);
            Assert.Null(windowToCopy);
        }
    }
}
