/*
 * Checks that a pricing rule passes through the script generator into PK library entry 135,
 * compiles, loads through the class factory and prices a one-unit common. Each test builds a
 * PricingRuleAction and calls three helpers in order. Generated turns the borrowed
 * white-direct-set filter rule into a pricing rule, runs the generator against in-memory editor
 * data and returns the saved script. Loaded compiles that script and copies it into a new client
 * folder as PK135.dll. Priced builds the common, runs Pricing and reads back the Labor modifier.
 * Lookup tests set DataAccess on the loaded pricing between Loaded and Priced, and afterwards read
 * SizeTable.Last.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using WeltaRia;
using Xunit;

namespace WeltaRiaEditor.PKScriptGenerator.Tests
{
    /// <summary>A price book's rule written by the orchestrator into the PK library's pricing entry, compiled and priced through the class factory.</summary>
    public class PricingRuleTests
    {
        /// <summary>
        /// The borrowed condition is a white direct set. A white unit therefore gets Labor 25, and
        /// a bronze unit gets no Labor modifier at all.
        /// </summary>
        [Fact]
        public void APriceRuleWithoutAStandardVariableIsWrittenFromItsAdderAndPricesAUnitWhereItsConditionHolds()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Unit, MaxValue = 1000, Temporary = false };
            // With no value variable, lookup or modifier, the value comes only from the Adder. The
            // script resets fVal to 0 and adds 25, as the asserts below check.
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.Set, Adder = 25 });

            Assert.Contains("tmpCondition = winProps.iPType = ProductTypes.DirectSet AndAlso winProps.QV2_Options_ColorAnswer = \"White\"", script);
            Assert.Contains("fVal = 0.0F", script);
            Assert.Contains("fVal = fVal + 25", script);
            var pricing = Loaded(script, "PK135");
            Assert.Equal("25", Priced(pricing, "White"));
            // The result is null rather than "0": the bronze unit fails the condition, so no Labor
            // entry reaches PricingModifiers and SingleOrDefault returns null.
            Assert.Null(Priced(pricing, "Bronze"));
        }

        /// <summary>
        /// TimesQuantity reads the target modifier's quantity through GetPriceModQuantity. With
        /// DefaultQuantity 3 and Adder 25, the white unit prices 3 × 25 = 75.
        /// </summary>
        [Fact]
        public void AQuantityRuleMultipliesItsAdderByTheModifiersDefaultQuantity()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Unit, MaxValue = 1000, Temporary = false, DefaultQuantity = 3 };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.TimesQuantity, Adder = 25 });

            Assert.Contains(".GetPriceModQuantity(\"Labor\")", script);
            // Another assembly name than the first test's: the runtime keeps the first PK135 it loaded.
            Assert.Equal("75", Priced(Loaded(script, "PK135Quantity"), "White"));
        }

        /// <summary>
        /// The target is a windowset modifier, and its value is the quantity of the temporary unit
        /// modifier Hours. That quantity is read from the list of unit price-mod containers kept
        /// for the windowset, so DefaultQuantity 3 prices as "3".
        /// </summary>
        [Fact]
        public void AWindowsetRuleReadsItsUnitsThroughTheWindowsetsListOfUnitContainers()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Windowset, MaxValue = 1000, Temporary = false };
            var hours = new PriceMod { ID = 2, Name = "Hours", Type = PriceModTypes.Unit, MaxValue = 1000, Temporary = true, DefaultQuantity = 3 };
            // Hours goes in as an extra modifier, so it is in the support records beside the
            // target.
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.Set, ValuePriceModID = 2, ValuePriceMod = hours, ValuePriceModProperty = PriceModProperties.Quantity }, hours);

            Assert.Contains("lwindowsetUnitPMC = m_lWindowsetUnitPriceMods(iWindowset)", script);
            Assert.Contains("lwindowsetUnitPMC.GetPriceModQuantity(\"Hours\")", script);
            var pricing = Loaded(script, "PK135Windowset");
            Assert.Equal("3", Priced(pricing, "White", true));
        }

        /// <summary>
        /// Standard PK version 1035.0.0.0 replaces the default 3.5.1020.0. The generated script
        /// then names the modifier's category, Promotion here.
        /// </summary>
        [Fact]
        public void AStandardPK1035ModifierIsWrittenWithItsCategoryAndPrices()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Unit, MaxValue = 1000, Temporary = false, Category = PriceModCategory.Promotion };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.Set, Adder = 25 }, "1035.0.0.0");

            Assert.Contains("ScriptPriceModCategory.Promotion", script);
            Assert.Equal("25", Priced(Loaded(script, "PK135Category"), "White"));
        }

        [Fact]
        public void AnAreaPricingVariableRoundsTheSizesBeforeAndTheAreaAfterAsItsRoundingSays()
        {
            // Pre-rounding applies to each size and post-rounding to the computed area.
            var area = new CustomCalculation { ID = 1, Name = "Area", Variable = CustomCalculationVariables.Area, Dimension = CustomCalculationDimensions.Unit,
                PreRoundingDirection = RoundingDirectionsApplication.Up, PreRoundingPrecision = 1, PostRoundingDirection = RoundingDirectionsApplication.Nearest, PostRoundingPrecision = 10 };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set, ValuePricingVariable = area });

            // 35 1/2 by 47 1/4 rounded up to 36 by 48 is 1728, and to the nearest 10 is 1730.
            Assert.Equal("1730", Priced(Loaded(script, "PK135Area"), "White", false, 35.5f, 47.25f));
        }

        /// <summary>
        /// With no rounding set, the area is the raw product: 35.5 × 47.25 = 1677.375, printed with
        /// its fraction.
        /// </summary>
        [Fact]
        public void AnAreaPricingVariableWithoutRoundingPricesTheSizesAsTheyAre()
        {
            var area = new CustomCalculation { ID = 1, Name = "Area", Variable = CustomCalculationVariables.Area, Dimension = CustomCalculationDimensions.Unit };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set, ValuePricingVariable = area });

            Assert.Equal("1677.375", Priced(Loaded(script, "PK135AreaUnrounded"), "White", false, 35.5f, 47.25f));
        }

        [Fact]
        public void AUnitedInchPricingVariableAddsTheRoundedSizesAndRoundsTheSum()
        {
            var unitedInch = new CustomCalculation { ID = 1, Name = "UI", Variable = CustomCalculationVariables.UnitedInch, Dimension = CustomCalculationDimensions.Unit,
                PreRoundingDirection = RoundingDirectionsApplication.Up, PreRoundingPrecision = 1, PostRoundingDirection = RoundingDirectionsApplication.Nearest, PostRoundingPrecision = 10 };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set, ValuePricingVariable = unitedInch });

            // 35 1/2 and 47 1/4 rounded up are 36 and 48, 84 united inches, 80 to the nearest 10.
            Assert.Equal("80", Priced(Loaded(script, "PK135UnitedInch"), "White", false, 35.5f, 47.25f));
        }

        /// <summary>
        /// The sizes round up to 36 and 48, and the diagonal is √(36² + 48²) = √3600 = 60. No
        /// post-rounding is set, so 60 stands.
        /// </summary>
        [Fact]
        public void ADiagonalPricingVariableIsTheHypotenuseOfTheRoundedSizes()
        {
            var diagonal = new CustomCalculation { ID = 1, Name = "Diagonal", Variable = CustomCalculationVariables.Diagonal, Dimension = CustomCalculationDimensions.Unit,
                PreRoundingDirection = RoundingDirectionsApplication.Up, PreRoundingPrecision = 1 };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set, ValuePricingVariable = diagonal });

            Assert.Equal("60", Priced(Loaded(script, "PK135Diagonal"), "White", false, 35.5f, 47.25f));
        }

        /// <summary>
        /// Priced gives the windowset the unit's own size. The windowset area is therefore 35.5 ×
        /// 47.25 rounded up to 36 × 48 = 1728, and the script builds it through
        /// WindowsetPricingCalculationParams.
        /// </summary>
        [Fact]
        public void AWindowsetsPricingVariableIsCalculatedOnTheWindowsetsSize()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Windowset, MaxValue = 100000, Temporary = false };
            var area = new CustomCalculation { ID = 1, Name = "Area", Variable = CustomCalculationVariables.Area, Dimension = CustomCalculationDimensions.Unit,
                PreRoundingDirection = RoundingDirectionsApplication.Up, PreRoundingPrecision = 1 };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.Set, ValuePricingVariable = area });

            Assert.Contains("CalculateArea(New WindowsetPricingCalculationParams(windowsetPMC.ContainingWindowset", script);
            Assert.Equal("1728", Priced(Loaded(script, "PK135WindowsetArea"), "White", true, 35.5f, 47.25f));
        }

        /// <summary>
        /// SizeTable prices a size as width × height and records what it was asked. The windowset's
        /// 36 × 48 yields 1728, and Last shows the table name "Sizes", price book 1 and that size.
        /// </summary>
        [Fact]
        public void AWindowsetsDimensionalLookupLooksUpTheWindowsetsSizeInThePriceBook()
        {
            var labor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Windowset, MaxValue = 100000, Temporary = false };
            var table = new RuleLookup { Name = "Sizes", LookupType = RuleLookupTypes.Dimensional, CalcDimension = CustomCalculationDimensions.Unit, LookupMethod = RuleDimLookupRoundingOrders.InterpolateThenWidth };
            string script = Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = labor, Action = SRActions.Set, ValuePricingLookup = table });

            var pricing = Loaded(script, "PK135WindowsetLookup");
            // The script calls its lookup through DataAccess during pricing, so this must be set
            // after loading and before Priced.
            pricing.DataAccess = (WeltaRia.Data.IDataAccess)new SizeTable().GetTransparentProxy();
            Assert.Equal("1728", Priced(pricing, "White", true, 36f, 48f));
            Assert.Equal("Sizes 1: 36 x 48", SizeTable.Last);
        }

        /// <summary>
        /// The common's wrapping group supplies the overall sizes. The rough opening area is 40.5 ×
        /// 50.5 = 2045.25 and the overall unit (frame) area is 40 × 50 = 2000. Neither equals the
        /// unit's own 1677.375, which shows that the overall sizes are used.
        /// </summary>
        [Fact]
        public void AnOverallPricingVariableIsCalculatedOnTheCommonsOverallDimensions()
        {
            var overall = new WeltaRia.QuestionGroup { BackendName = "Overall Dimensions" };
            foreach (var size in new[] { ("Overall Rough Opening Width", 40.5f), ("Overall Rough Opening Height", 50.5f), ("Overall Frame Width", 40f), ("Overall Frame Height", 50f) })
                overall.Questions.Add(new WeltaRia.Question { BackendName = size.Item1, CurrentFloatValue = size.Item2 });
            // This runs inside Priced after the unit is added, just before pricing.
            Action<VSACommon, AWindow> withOverall = (common, unit) => common.WrappingQuestionGroups = new QuestionGroupList { overall };

            Assert.Equal("2045.25", Priced(Loaded(Generated(AreaOf(CustomCalculationDimensions.OverallRoughOpening)), "PK135AreaRO"), "White", false, 35.5f, 47.25f, withOverall));
            Assert.Equal("2000", Priced(Loaded(Generated(AreaOf(CustomCalculationDimensions.OverallUnit)), "PK135AreaOverallUnit"), "White", false, 35.5f, 47.25f, withOverall));
        }

        /// <summary>
        /// The group hangs off WindowSets[0], which exists only when inAWindowset is true. Its area
        /// is 72 × 60 = 4320.
        /// </summary>
        [Fact]
        public void AWindowGroupPricingVariableIsCalculatedOnTheGroupsWidthAndHeightDimensions()
        {
            Action<VSACommon, AWindow> inAGroup = (common, unit) =>
            {
                var group = new WindowGroup();
                group.Dimensions.Add(new WeltaRia.Dimension { MeasurementKind = MeasurementTypes.Width, Value = 72 });
                group.Dimensions.Add(new WeltaRia.Dimension { MeasurementKind = MeasurementTypes.Height, Value = 60 });
                common.WindowSets[0].ParentWindowGroup = group;
            };

            Assert.Equal("4320", Priced(Loaded(Generated(AreaOf(CustomCalculationDimensions.WindowGroup)), "PK135AreaWindowGroup"), "White", true, 35.5f, 47.25f, inAGroup));
            // The standard WindowGroupWidth variable needs no custom calculation. Generated's 72
            // also goes into the condition's WindowGroupWidth, so the rule holds only for that
            // width.
            var groupWidth = new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set, ValueStandardPricingVariable = StandardCalculations.WindowGroupWidth };
            // The rule holds where the group's width is 72 (the simple rules' window group width) and prices that width.
            Assert.Equal("72", Priced(Loaded(Generated(groupWidth, "3.5.1020.0", 72f), "PK135WindowGroupWidth"), "White", true, 35.5f, 47.25f, inAGroup));
        }

        /// <summary>
        /// A per-sash target prices each sub-unit on its own size: 30 × 40 = 1200, not the parent's
        /// 35.5 × 47.25.
        /// </summary>
        [Fact]
        public void ASubUnitPricingVariableIsCalculatedOnEachSubUnitsSize()
        {
            var sashLabor = new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.PerSash, MaxValue = 100000, Temporary = false };
            // AreaOf returns a new action each call, so replacing its target affects only this
            // test.
            var action = AreaOf(CustomCalculationDimensions.SubUnit);
            action.TargetPriceMod = sashLabor;
            Action<VSACommon, AWindow> withASash = (common, unit) =>
            {
                // A white direct set sash, as the rule's condition reads the sub-unit's own answers.
                var sash = (AWindow)typeof(ScriptGeneratorTests).GetMethod("Unit", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { "White" });
                sash.SubUnitType = WeltaRia.SubUnitTypes.Sash;
                sash.ParentWindow = unit;
                sash.Width = 30;
                sash.Height = 40;
                unit.SubUnits.Add(sash);
            };

            Assert.Equal("1200", Priced(Loaded(Generated(action), "PK135AreaSubUnit"), "White", false, 35.5f, 47.25f, withASash));
        }

        /// <summary>
        /// A unit target with a WindowSet dimension looks up the windowset's size. arrange widens
        /// the windowset to 72 while the height stays 48, so the lookup gets 72 × 48 = 3456 and
        /// Last shows 72, not the unit's 36.
        /// </summary>
        [Fact]
        public void AUnitsWindowSetLookupLooksUpTheWindowSetsSizeInTheQuotesPriceBook()
        {
            var table = new RuleLookup { Name = "Sizes", LookupType = RuleLookupTypes.Dimensional, CalcDimension = CustomCalculationDimensions.WindowSet, LookupMethod = RuleDimLookupRoundingOrders.InterpolateThenWidth };
            var pricing = Loaded(Generated(new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set, ValuePricingLookup = table }), "PK135UnitsWindowSetLookup");
            pricing.DataAccess = (WeltaRia.Data.IDataAccess)new SizeTable().GetTransparentProxy();

            Assert.Equal("3456", Priced(pricing, "White", true, 36f, 48f, (common, unit) => common.WindowSets[0].Width = 72));
            Assert.Equal("Sizes 1: 72 x 48", SizeTable.Last);
        }

        /// <summary>A data access whose dimension price table prices a size at its width by its height, and keeps the table, book and size it was asked for.</summary>
        private class SizeTable : System.Runtime.Remoting.Proxies.RealProxy
        {
            /// <summary>
            /// This is static, so it is shared by every instance and overwritten on each
            /// LookupPricingDim call. Tests read it right after pricing.
            /// </summary>
            public static string Last;
            public SizeTable() : base(typeof(WeltaRia.Data.IAppDataAccess)) { }
            /// <summary>
            /// Only LookupPricingDim gets a value: argument 2 (width) times argument 3 (height),
            /// both unboxed as float. Arguments 0 and the last one go into Last with the size.
            /// Every other call returns null.
            /// </summary>
            public override System.Runtime.Remoting.Messaging.IMessage Invoke(System.Runtime.Remoting.Messaging.IMessage msg)
            {
                var call = (System.Runtime.Remoting.Messaging.IMethodCallMessage)msg;
                object result = null;
                if (call.MethodName == "LookupPricingDim")
                {
                    Last = call.Args[0] + " " + call.Args[call.ArgCount - 1] + ": " + call.Args[2] + " x " + call.Args[3];
                    result = (float)call.Args[2] * (float)call.Args[3];
                }
                // The call's arguments go back unchanged as its out arguments.
                return new System.Runtime.Remoting.Messaging.ReturnMessage(result, call.Args, call.ArgCount, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// This builds a Set action whose value is an unrounded Area calculation on the given
        /// dimension, aimed at a fresh Unit Labor modifier. Callers may swap the target.
        /// </summary>
        private static PricingRuleAction AreaOf(CustomCalculationDimensions dimension) => new PricingRuleAction { RuleActionID = 1, PriceBookID = 1, TargetPriceModID = 1, TargetPriceMod = AreaLabor, Action = SRActions.Set,
            ValuePricingVariable = new CustomCalculation { ID = 1, Name = "Area", Variable = CustomCalculationVariables.Area, Dimension = dimension } };

        /// <summary>
        /// This property builds a new modifier on every read, so no test shares or alters another's
        /// instance.
        /// </summary>
        private static PriceMod AreaLabor => new PriceMod { ID = 1, Name = "Labor", Type = PriceModTypes.Unit, MaxValue = 100000, Temporary = false };

        /// <summary>The pricing entry (PK library 135) the generator writes for the rule 'white direct set' with that action.</summary>
        private static string Generated(PricingRuleAction action, params PriceMod[] otherMods) => Generated(action, "3.5.1020.0", otherMods);

        /// <summary>
        /// The window group width defaults to null, leaving the condition without one.
        /// </summary>
        private static string Generated(PricingRuleAction action, string standardPKVersion, params PriceMod[] otherMods) => Generated(action, standardPKVersion, null, otherMods);

        /// <summary>
        /// The borrowed rule is turned into a pricing rule carrying the action. The in-memory data
        /// holds the target and extra modifiers and a minimal Pricing class stored as entry 135.
        /// The generator runs with GenerateAllPricing and saves its result back into Scripts[135],
        /// which is returned.
        /// </summary>
        private static string Generated(PricingRuleAction action, string standardPKVersion, float? windowGroupWidth, params PriceMod[] otherMods)
        {
            // The rule is reached by reflection because it is private in ScriptGeneratorTests.
            var rule = (RuleDefinition)typeof(ScriptGeneratorTests).GetMethod("HideColonialWhereWhite", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            rule.ConditionInformation.WindowGroupWidth = windowGroupWidth;
            rule.RuleType = SimpleRuleTypes.Pricing;
            rule.ActionInformation = action;
            var data = new ScriptGeneratorTests.RulesInMemory { StandardPKVersion = standardPKVersion };
            // The target goes into the support records first and the extra modifiers after it.
            data.Support.PriceMods.Add(action.TargetPriceMod);
            data.Support.PriceMods.AddRange(otherMods);
            data.Rules[SimpleRuleTypes.Pricing] = new RuleDefinitionList { rule };
            // The generator writes its pricing over this stored entry, which inherits
            // NonCS_Pricing.
            data.Scripts[135] = "Imports WeltaRia.PKLibrary\nImports WeltaRia.Data\nPublic Class Pricing\n    Inherits NonCS_Pricing\nEnd Class\n";
            var messages = new List<string>();
            var generator = new ScriptGenerator(new GenerateScriptOptions { GenerateAllPricing = true }, (WeltaRiaEditor.Data.IEditorDataAccess)data.GetTransparentProxy());
            generator.StatusMessage += (caller, args) => messages.Add(args.Message);
            // Status messages collected during generation become the failure text if
            // GenerateScript returns false.
            Assert.True(generator.GenerateScript(null), string.Join(Environment.NewLine, messages));
            return data.Scripts[135];
        }

        /// <summary>The script compiled as PK135.dll in a client folder's library folder, where the class factory looks, and its Pricing class from the factory.</summary>
        private static WeltaRia.PKLibrary.NonCS_Pricing Loaded(string script, string assemblyName)
        {
            // Each call gets a new GUID-named temp folder, so every PK135.dll lands in its own
            // client folder.
            string client = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(Path.Combine(client, "library"));
            // The assembly name varies per test, but the file is always named PK135.dll, since
            // that is where the class factory looks.
            File.Copy(ScriptGeneratorTests.CompiledLibrary(script, "WeltaRia.PKLibrary", assemblyName), Path.Combine(client, "library", "PK135.dll"));
            var factory = new TelvoTia();
            // The client folder is passed for both folder arguments, with VB.NET as the compiled
            // PK type.
            factory.Initialize(false, null, client, "Company", client, null, (int)CompiledPKDLLTypes.VBNET, null, null, -1, false, false, string.Empty, false, false, PKCacheLogLevels.None, false);
            // This asks the factory for class Pricing of library 135.
            return (WeltaRia.PKLibrary.NonCS_Pricing)factory.GetObject("pklibrary", "135", "Pricing", 0);
        }

        /// <summary>The Labor modifier the pricing gives a common holding one unit of that color, in price book 1; null when it gives none.</summary>
        private static string Priced(WeltaRia.PKLibrary.NonCS_Pricing pricing, string color, bool inAWindowset = false, float width = 0, float height = 0, Action<VSACommon, AWindow> arrange = null)
        {
            // The quote's price book 1 matches the rule's PriceBookID and the one book the
            // in-memory data lists.
            var common = new VSACommon { LibraryObject = new VSALibrary { Quote = new TormeVex.Quotation.clsQuotation { PriceBook = 1 } } };
            var unit = (AWindow)typeof(ScriptGeneratorTests).GetMethod("Unit", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { color });
            unit.Width = width;
            unit.Height = height;
            common.Windows.Add(unit);
            // The windowset copies the unit's size, so windowset variables see the same 35.5 ×
            // 47.25.
            if (inAWindowset)
            {
                var windowset = new AWindowset { Width = width, Height = height };
                windowset.Windows.Add(unit);
                unit.ParentWindowset = windowset;
                common.WindowSets.Add(windowset);
            }
            // arrange runs after the windowset is attached, so callbacks can reach WindowSets[0]
            // and the unit's parents.
            arrange?.Invoke(common, unit);
            pricing.Pricing(common);
            // SingleOrDefault returns null when there is no Labor modifier and throws if there are
            // two.
            return common.PricingModifiers.Cast<TormeVex.NameValue.clsNameValueVisible>().Where(m => m.Name == "Labor").Select(m => m.Value).SingleOrDefault();
        }
    }
}
