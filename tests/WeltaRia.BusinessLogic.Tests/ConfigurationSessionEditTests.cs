using System;
using System.Linq;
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
    /// <summary>A configuration session (WeltaRia.BusinessLogic) on a line of the quote, as the configurator (WeltaRia.Client) edits one.</summary>
    public class ConfigurationSessionEditTests
    {
        private static readonly ParadigmPlusAppConfig AppConfig = new ParadigmPlusAppConfig(string.Empty, System.IO.Path.GetTempPath());
        private static readonly VSALibrary Library = new BrandLibrary();

        /// <summary>The brand's PK library, whose classes (the window drawing among them) do nothing.</summary>
        private class BrandLibrary : VSALibrary
        {
            public override object RunPKLibraryClassFunction(int LibraryID, string ClassName, string FunctionName, params object[] Parameters)
            {
                return null;
            }
        }

        private class Wrapping : AVSAWrapping
        {
        }

        /// <summary>The brand's data access: a new window group, a unit of wrap 1 for each window, its common and wrapping; nothing else.</summary>
        private class BrandDataAccess : RealProxy
        {
            public IAppDataAccess Self;
            public int BrandID;

            public BrandDataAccess() : base(typeof(IAppDataAccess))
            {
            }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                object value = call.MethodName == "GetWindowGroupStandardObject" ? new WindowGroup { ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, DataAccess = Self }
                    : call.MethodName == "GetWindow" ? new Window { WrapID = 1, DataAccess = Self, ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, Dimensions = new DimensionList() }
                    : call.MethodName == "GetMullWindowGroup" ? new MullWindowGroups { ID = Guid.NewGuid(), CommonDLL = new VSACommon(), WrappingDLL = new Wrapping() }
                    : call.MethodName == "get_ParadigmPlusAppConfig" ? AppConfig
                    : call.MethodName == "get_CurrentBrandID" ? (object)BrandID
                    : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type)
                    : typeof(System.Collections.IList).IsAssignableFrom(type) && type.GetConstructor(Type.EmptyTypes) != null ? Activator.CreateInstance(type) : null;
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        private static ConfigurationSessionParameters EditParameters(int brandID = 0)
        {
            AWindowGroup configured = new WindowGroup { ParadigmPlusAppConfig = AppConfig, LibraryObject = Library };
            var set = new Windowset { ParentWindowGroup = configured, ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, Name = "Single", DisplayName = "Single", SeriesName = "S100" };
            var window = new Window { ParentWindowset = set, ParadigmPlusAppConfig = AppConfig, LibraryObject = Library, Dimensions = new DimensionList() };
            window.GridPositions.Add(new GridPosition(0, 0));
            set.Windows.Add(window);
            set.FillWindowsWrap();
            configured.WindowSets.Add(set);
            var line = new clsLineItemMaster(10) { UnitConfiguration = configured.GetSerialization(false, false, 1, new PKSerializationParams()), BrandID = brandID };
            var proxy = new BrandDataAccess { BrandID = brandID };
            var dataAccess = (IAppDataAccess)proxy.GetTransparentProxy();
            proxy.Self = dataAccess;
            return new ConfigurationSessionParameters(null, line, new ConfiguratorAppObject(System.IO.Path.GetTempPath(), AppConfig, null), new clsQuotation(),
                false, false, dataAccess, new MultiBrandDataAccess(dataAccess), "Main", ManufacturerMeasurementTypes.English, 0.125f, false, false, new ConfiguratorVersionInfo(), false, 1,
                false, false, false, false, null, null, null, null, null, null, new TormeVex.PerformanceData.ConfigurationSessionPerformanceInfo(), false, null, false, null, null, null, false, null, null, false);
        }

        private static ConfigurationSession EditLineOfOneWindow()
        {
            return new ConfigurationSession(EditParameters(), ConfigurationSessionContexts.EditLine);
        }

        /// <summary>The session's line number is the edited line's number (the line's NumberForDisplay was set by nothing, so every line read 0).</summary>
        [Fact]
        public void AnEditedLineOpensOnItsUnitsInDECMode()
        {
            var session = EditLineOfOneWindow();

            Assert.Equal(CurrentConfiguratorState.DEC, session.CurrentConfiguratorState);
            Assert.Equal("Single", session.WindowSetName);
            Assert.Single(session.WindowGroup.mullWindowGroups);
            Assert.Equal(10, session.LineNumber);
        }

        /// <summary>An edited line counts as booked by its item's order date, not its product group's start order date (which took every mulling action from a dated product's line); the line's serialization carries the date and its special order status, and a plain line has none.</summary>
        [Fact]
        public void AnEditedLineIsBookedByItsOrderDateAndHasOnlyItsOwnSpecialOrderStatus()
        {
            var parameters = EditParameters();
            parameters.EditedLIM.LineItems.Add(new clsLineItem { StartOrderDate = DateTime.Today });
            var plain = new ConfigurationSession(parameters, ConfigurationSessionContexts.EditLine);
            Assert.False(plain.WasBooked);
            // A line item that is no special order has none (it had Test, and the top text named it a special order).
            Assert.Equal(SpecialOrderStatus.None, plain.SpecialOrderStatus);

            // An ordered special order line, handed to the configurator in its serialization as ZALDETIA.CallOldParadigm hands it.
            parameters = EditParameters();
            parameters.EditedLIM.LineItems.Add(new clsLineItem { OrderDate = DateTime.Today, specialOrderStatus = SpecialOrderStatus.Approved });
            var handed = new clsLineItemMaster();
            handed.LoadSerialization(parameters.EditedLIM.GetSerialization());
            parameters.EditedLIM = handed;
            var session = new ConfigurationSession(parameters, ConfigurationSessionContexts.EditLine);
            Assert.True(session.WasBooked);
            Assert.Equal(SpecialOrderStatus.Approved, session.SpecialOrderStatus);
        }

        /// <summary>A chosen grille app answer lets the grille patterns be truncated anew (the session passed the window set refresh flag instead).</summary>
        [Fact]
        public void AChosenGrilleAppAnswerResetsTheGrilleTruncations()
        {
            var session = EditLineOfOneWindow();
            var style = new Question { BackendName = "Style", DisplayName = "Style", QuestionType = QuestionTypes.Answer };
            var colonial = new Answer { ID = Guid.NewGuid(), BackendName = "Colonial", DisplayName = "Colonial" };
            var prairie = new Answer { ID = Guid.NewGuid(), BackendName = "Prairie", DisplayName = "Prairie" };
            style.Answers.Add(colonial);
            style.Answers.Add(prairie);
            style.CurrentAnswer = colonial;
            var unit = session.WindowGroup.WindowSets[0].Windows[0];
            unit.Grilleapp = new clsGrilleApp();
            unit.Grilleapp.Questions.Add(style);
            unit.Grillepattern = new clsGrillePattern();
            unit.Grillepattern.TruncationHistory.Add("head");

            Assert.Null(session.ApplyMultichoiceAnswer(new QuestionInformation { Question = style, QuestionClass = QuestionClass.WindowQuestion }, new AnswerTag(prairie), false));

            Assert.Same(prairie, style.CurrentAnswer);
            Assert.Empty(unit.Grillepattern.TruncationHistory);
        }
    

        /// <summary>A conflict notification (an answer a rule changed while another was answered) leaves the session's messages when a breakout change refreshes the questions (LimitationList.Remove(object) called itself).</summary>
        [Fact]
        public void AConflictNotificationLeavesTheMessagesWhenTheQuestionsAreRefreshed()
        {
            var session = EditLineOfOneWindow();
            Func<string, Question> question = name => new Question { BackendName = name, DisplayName = name, QuestionID = Guid.NewGuid(), QuestionType = QuestionTypes.Answer };
            var glass = question("Glass");
            var grid = question("Grid");
            foreach (var answer in new[] { "Clear", "Tinted" })
                glass.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = answer, DisplayName = answer });
            foreach (var answer in new[] { "None", "Colonial" })
                grid.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = answer, DisplayName = answer });
            glass.CurrentAnswer = glass.Answers[0];
            grid.CurrentAnswer = grid.Answers[0];
            var group = new QuestionGroup { BackendName = "Unit" };
            group.Questions.AddRange(new[] { glass, grid });
            session.WindowGroup.WindowSets[0].Windows[0].QuestionGroups.Add(group);
            // ZALDETIA.CallOldParadigm calls the configurator with no web context, one that shows conflict notifications.
            session.WindowGroup.WebContext = WebConfiguratorContext.None;
            var gridInfo = new QuestionInformation { Question = grid, QuestionClass = QuestionClass.WindowQuestion };
            var allMessages = typeof(ConfigurationSession).GetProperty("AllMessages", BindingFlags.NonPublic | BindingFlags.Instance);

            Assert.Null(session.ApplyMultichoiceAnswer(gridInfo, new AnswerTag(grid.Answers[1]), false));
            glass.CurrentAnswer = glass.Answers[1];
            Assert.Null(session.ApplyMultichoiceAnswer(gridInfo, new AnswerTag(grid.Answers[0]), false));
            var notification = Assert.Single(session.ConflictNotificationMessages);
            Assert.Contains(notification, (LimitationList)allMessages.GetValue(session));

            session.SetQuestionBreakoutMode(gridInfo, true, false);

            Assert.Empty(session.ConflictNotificationMessages);
            Assert.DoesNotContain(notification, (LimitationList)allMessages.GetValue(session));
        }

        /// <summary>A product change's failure messages are among the session's messages once it enters DEC (UpdateTheWorld dropped the messages handed to it).</summary>
        [Fact]
        public void AProductChangesFailureMessagesAreShownInDEC()
        {
            var parameters = EditParameters();
            var failure = new Limitations { LimitationType = LimitationTypes.InformationalMessage, LimitationLevel = LimitationLevels.Informational, Message = "No product matches", ReferenceToSource = string.Empty };
            parameters.ChangeProductFailureMessages = new LimitationList { failure };

            var session = new ConfigurationSession(parameters, ConfigurationSessionContexts.EditLine);

            Assert.Contains(failure, (LimitationList)typeof(ConfigurationSession).GetProperty("AllMessages", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(session));
        }

        /// <summary>A restored session replays its steps; a quantity set past its hidden field (as build-more sets it) is set again (replay checked the field's visibility).</summary>
        [Fact]
        public void ARestoredSessionReplaysTheQuantitySet()
        {
            var session = EditLineOfOneWindow();
            Assert.True(session.TrySetQuantity(3, true, out var error, true));

            var restored = new ConfigurationSession(EditParameters(), session.CreateStateForRestore());

            Assert.Equal(CurrentConfiguratorState.DEC, restored.CurrentConfiguratorState);
            Assert.Equal(3, restored.WindowGroup.Quantity);
        }
    

        /// <summary>The quantity takes whole positive numbers (below a million when capped), and the finished line hands it back.</summary>
        [Fact]
        public void AnEditedLineFinishesWithTheWholeQuantitySet()
        {
            var session = EditLineOfOneWindow();
            foreach (var refused in new[] { 0f, -1f, 2.5f, float.NaN, 1000000f })
            {
                Assert.False(session.TrySetQuantity(refused, true, out var error, true));
                Assert.NotNull(error);
            }
            Assert.False(session.TrySetQuantity(2, true, out _, false));
            Assert.True(session.TrySetQuantity(2, true, out _, true));
            session.WindowGroup.mullWindowGroups[0].CommonDLL.BasePrice = 200;

            Assert.Null(session.FinishLine(FinishTypes.FinishAndExit));

            var line = Assert.Single(session.Parameters.OutputLineItemMasters.Cast<clsLineItemMaster>());
            Assert.Equal(10, line.Number);
            Assert.Equal(2, line.Quantity);
            Assert.Equal(ConfiguratorReturnCode.Finished, session.Parameters.ReturnCode);
            Assert.True(session.HasEnded);
            // The line's item is the line's quantity of units (a one-item line takes its quantity from its item, as ZALDETIA.UpdatePK reads it), its dealer price extended by it.
            clsLineItem item = Assert.Single(line.LineItems);
            Assert.Equal(new[] { 2.0, 400.0 }, new[] { item.Quantity, item.DealerExtendedPrice });
        }
    

        /// <summary>A line of brand 2 finishes as brand 2's line, at the configurator's PK version (ZALDETIA.CallOldParadigm and ZALDETIA.UpdatePK read both to open and check it again).</summary>
        [Fact]
        public void AnEditedLineKeepsItsBrandAndTakesTheConfiguratorsPKVersion()
        {
            var parameters = EditParameters(2);
            parameters.VersionInfo.OverallVerionNumber = 5;
            var session = new ConfigurationSession(parameters, ConfigurationSessionContexts.EditLine);

            Assert.Null(session.FinishLine(FinishTypes.FinishAndExit));

            var line = Assert.Single(session.Parameters.OutputLineItemMasters.Cast<clsLineItemMaster>());
            Assert.Equal(new[] { 2, 5 }, new[] { line.BrandID, line.ProductKnowledgeVer });
        }

        /// <summary>The finished line's item carries what its unit worked out, as WeltaRia.Client's conversion sets it: limitations, lead time, colors, charges, notes, glass count, modifiers and discounts, and a dealer price of the base price and modifiers less the discounts.</summary>
        [Fact]
        public void AFinishedLineItemCarriesWhatItsUnitWorkedOut()
        {
            var session = EditLineOfOneWindow();
            session.WindowGroup.WindowSets[0].Windows[0].LeadTime = 12;
            AVSACommon common = session.WindowGroup.mullWindowGroups[0].CommonDLL;
            common.BasePrice = 200;
            common.PricingModifiers.Add(new TormeVex.NameValue.clsNameValueVisible("Grilles", "50", true));
            common.Discounts.Add(new TormeVex.NameValue.clsNameValueVisible("Dealer", "30", true));
            common.CustomerPricingModifiers.Add(new TormeVex.NameValue.clsNameValueVisible("Markup", "40", true));
            common.LineColors.Add("FF0000FF");
            common.PackingCharge = 15;
            common.PKNotes = "Tempered";
            common.GlassCount = 2;
            common.LimitationErrors.Add(new Limitations { LimitationLevel = LimitationLevels.Note, Message = "Check clearance" });

            Assert.Null(session.FinishLine(FinishTypes.FinishAndExit));

            clsLineItem item = Assert.Single(Assert.Single(session.Parameters.OutputLineItemMasters.Cast<clsLineItemMaster>()).LineItems);
            Assert.Equal(new object[] { 220.0, 12, "FF0000FF", 15.0, "Tempered", "2", "1", "Markup", "Dealer" },
                new object[] { item.DealerPrice, item.LeadTime, item.LineColors.Single(), item.PackingCharge, item.PKNotes, item.ExtraFields[9], item.ExtraFields[8],
                    item.PricingModifiersCustomer.Single().Name, item.Discounts.Single().Name });
            Assert.Contains("Check clearance", item.Limitations);
            Assert.NotNull(item.SerializedDrawingPrimes);
        }

        /// <summary>Build more (WeltaRia.Client's NewQuickProject): the unchanged edited line is finished, then a copy of it for each line asked for, with its quantity and room.</summary>
        [Fact]
        public void BuildMoreMakesACopyOfTheEditedLineForEachLineAskedFor()
        {
            var session = EditLineOfOneWindow();
            var lines = new System.Collections.Generic.List<BuildMoreLine>
            {
                new BuildMoreLine { Quantity = 2, RoomComment = "Kitchen", QuestionAnswers = new System.Collections.Generic.List<BuildMoreQuestionAnswer>() },
                new BuildMoreLine { Quantity = 3, RoomComment = "Den", QuestionAnswers = new System.Collections.Generic.List<BuildMoreQuestionAnswer>() },
            };

            Assert.Null(session.CreateLinesForBuildMore(lines));

            var output = session.Parameters.OutputLineItemMasters.Cast<clsLineItemMaster>().ToList();
            Assert.Equal(3, output.Count);
            Assert.Equal(10, output[0].Number);
            Assert.Equal(new[] { 2f, 3f }, output.Skip(1).Select(l => (float)l.Quantity));
            Assert.Equal(new[] { "Kitchen", "Den" }, output.Skip(1).Select(l => l.Room));
            Assert.All(output.Skip(1), l => Assert.Equal(InitialConfigurationMethods.BuildMore, l.InitialConfigurationMethod));
            Assert.True(session.HasEnded);
        }
    

        /// <summary>The brand's library letting a line's tag (text) and width (a number) differ between the lines built, both required.</summary>
        private class BuildMoreLibrary : BrandLibrary
        {
            public override void GetBuildMoreInfo(BuildMoreParameters parameters)
            {
                parameters.Questions.Add(new BuildMoreQuestion { CommonDescriptor = "Tag", DisplayName = "Tag", QuestionDisplayType = BuildMoreQuestionDisplayType.Text, Required = true });
                parameters.Questions.Add(new BuildMoreQuestion { CommonDescriptor = "Width", DisplayName = "Width", QuestionDisplayType = BuildMoreQuestionDisplayType.FloatText, Required = true });
            }
        }

        /// <summary>Build more refuses a line that leaves a required answer blank or a question unanswered, before any line is made.</summary>
        [Fact]
        public void BuildMoreRefusesALineMissingARequiredAnswer()
        {
            var session = EditLineOfOneWindow();
            session.WindowGroup.LibraryObject = new BuildMoreLibrary();
            Func<string, string, BuildMoreLine> line = (tag, width) => new BuildMoreLine
            {
                Quantity = 1,
                QuestionAnswers = new System.Collections.Generic.List<BuildMoreQuestionAnswer>
                {
                    new BuildMoreQuestionAnswer { CommonDescriptor = "Tag", QuestionDisplayType = BuildMoreQuestionDisplayType.Text, Answer = tag },
                    new BuildMoreQuestionAnswer { CommonDescriptor = "Width", QuestionDisplayType = BuildMoreQuestionDisplayType.FloatText, Answer = width },
                },
            };
            var tagOnly = line("A", null);
            tagOnly.QuestionAnswers.RemoveAt(1);

            Assert.Equal(string.Format(Resources.Strings.BuildMoreMissingRequiredAnswer, "Tag"), session.CreateLinesForBuildMore(new System.Collections.Generic.List<BuildMoreLine> { line(" ", "30") }));
            Assert.Equal(string.Format(Resources.Strings.BuildMoreMissingRequiredAnswer, "Width"), session.CreateLinesForBuildMore(new System.Collections.Generic.List<BuildMoreLine> { line("A", "30"), line("B", "") }));
            Assert.Equal(string.Format(Resources.Strings.BuildMoreMissingRequiredAnswer, "Width"), session.CreateLinesForBuildMore(new System.Collections.Generic.List<BuildMoreLine> { tagOnly }));
            Assert.Empty(session.Parameters.OutputLineItemMasters);
            Assert.False(session.HasEnded);
        }
    

        /// <summary>The finish check (WeltaRia.Client's NewQuickProject asks it): a line passes until a limitation above a data message stands on it.</summary>
        [Fact]
        public void AHardLimitationStopsTheLineFromFinishing()
        {
            var session = EditLineOfOneWindow();
            Assert.Null(session.PassesFinishValidationChecks(FinishTypes.FinishAndExit));

            session.WindowGroup.WindowSets[0].Windows[0].LimitationErrors.Add(new Limitations { LimitationLevel = LimitationLevels.Hard, Message = "Too wide" });
            Assert.True(session.TrySetQuantity(2, true, out _, true));

            Assert.Equal(Resources.Strings.MustResolveHardLimitationsMessage, session.PassesFinishValidationChecks(FinishTypes.FinishAndExit));
        }
    }
}
