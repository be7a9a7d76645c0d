/*
 * Tests static helpers of the configuration session directly. They cover numbering the next line,
 * recording answer edits for the global-changes workflow, building a question's answer tags,
 * pairing limitation messages with shown questions, and updating the quote when a line finishes.
 * Parameters builds session parameters around a quote, optionally with an edited line and a change
 * manager, and leaves the rest null, false or fixed. Each test checks out values and the inputs
 * the helpers change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The configuration session's shared steps: its next line, tracked changes, messages and answers.</summary>
    public class ConfigurationSessionHelperTests
    {
        /// <summary>
        /// Only the quote, the edited line and the change manager vary. They go into their fixed
        /// constructor slots, and the other arguments stay constant across the tests.
        /// </summary>
        private static ConfigurationSessionParameters Parameters(clsQuotation quote, clsLineItemMaster editLIM = null,
            UserConfigurationChangeManager changes = null)
        {
            return new ConfigurationSessionParameters(null, editLIM, null, quote, false, false, null, null, null,
                ManufacturerMeasurementTypes.English, 0.125f, false, false, null, false, 1, false, false, false, false, null, null, null, null,
                null, null, null, false, null, false, null, changes, null, false, null, null, false);
        }

        [Fact]
        public void ANewLineIsNumberedAfterTheQuotesAndTheSessionsLinesAndAnEditKeepsItsLine()
        {
            var quote = new clsQuotation();
            quote.LineItemMasters.Add(new clsLineItemMaster(30));
            var configInfo = Parameters(quote);

            var lim = ConfigurationSessionHelper.InitializeNextLIM(null, ConfigurationSessionContexts.NewLine, configInfo, null,
                out var wasBooked, out var status, "Quote", out var topInfo);
            Assert.Equal(31, lim.Number);
            Assert.False(wasBooked);
            Assert.Equal(SpecialOrderStatus.None, status);
            Assert.Equal(string.Empty, topInfo);

            configInfo.OutputLineItemMasters.Add(new clsLineItemMaster(50));
            lim = ConfigurationSessionHelper.InitializeNextLIM(null, ConfigurationSessionContexts.NewLine, configInfo, null, out _, out _, "Quote", out _);
            Assert.Equal(50 + clsQuotation.LineNumberSeed, lim.Number);

            // An edited line whose item is approved and has an order date comes back as the same
            // object. It is reported as booked with Approved status, and its top information
            // mentions Approved.
            var edited = new clsLineItemMaster(20);
            edited.LineItems.Add(new clsLineItem { specialOrderStatus = SpecialOrderStatus.Approved, OrderDate = DateTime.Today });
            lim = ConfigurationSessionHelper.InitializeNextLIM(null, ConfigurationSessionContexts.EditLine, Parameters(quote, edited), null,
                out wasBooked, out status, "Quote", out topInfo);
            Assert.Same(edited, lim);
            Assert.True(wasBooked);
            Assert.Equal(SpecialOrderStatus.Approved, status);
            Assert.Contains("Approved", topInfo);
        }

        [Fact]
        public void AnAnswerIsKeptForTheTrackedWorkflowOnceAQuestionAndNotWhilePausedOrForSelectedUnits()
        {
            var changes = new UserConfigurationChangeManager();
            var question = new QuestionInformation { BrandID = 3, Question = new Question { BackendName = "Color" } };
            var white = new AnswerTag(new Answer { BackendName = "White" });
            var tan = new AnswerTag(new Answer { BackendName = "Tan" });

            // Before StartTracking, no suggested change is recorded.
            ConfigurationSessionHelper.TrackEditsForGlobalChanges(changes, null, question, false, null, false, white, null, false, false);
            Assert.Empty(changes.SuggestedChanges);

            changes.StartTracking(UserConfigurationChangeWorkflows.GlobalChanges);
            // Worked sequence: while tracking, White and then Tan for the same question leave one
            // change, whose answer is Tan. The White call with the ninth argument true is not
            // kept. Neither is the White call after PauseTracking, so Single finds Tan.
            ConfigurationSessionHelper.TrackEditsForGlobalChanges(changes, null, question, false, null, false, white, null, false, false);
            ConfigurationSessionHelper.TrackEditsForGlobalChanges(changes, null, question, false, null, false, tan, null, false, false);
            ConfigurationSessionHelper.TrackEditsForGlobalChanges(changes, null, question, false, null, false, white, null, true, false);
            changes.PauseTracking();
            ConfigurationSessionHelper.TrackEditsForGlobalChanges(changes, null, question, false, null, false, white, null, false, false);

            // The change takes the question and answer backend names, and brand 3 from the
            // QuestionInformation.
            var change = changes.GetSuggestedChanges(UserConfigurationChangeWorkflows.GlobalChanges).Single();
            Assert.Equal("Color", change.Question);
            Assert.Equal("Tan", change.Answer);
            Assert.Equal(3, change.BrandID);
        }

        [Fact]
        public void AQuestionsAnswersLeaveOutInvisibleOnesAndAnEmptyTagComesFirstWhenAsked()
        {
            var color = new Question { BackendName = "Color" };
            var white = new Answer { BackendName = "White", Order = 2 };
            var tan = new Answer { BackendName = "Tan", Order = 1 };
            color.Answers.Add(white);
            color.Answers.Add(tan);
            color.Answers.Add(new Answer { BackendName = "Black", Order = 3, Visible = false });
            color.CurrentAnswer = white;
            var question = new QuestionInformation { Question = color };

            // Black is invisible and left out. Tan (order 1) comes before White (order 2) even
            // though it was added later. The selected tag is the one for the current answer,
            // White.
            var tags = ConfigurationSessionHelper.GetAnswerTagsForQuestion(question, false, false, out var selected, null,
                ConfigurationSessionContexts.EditLine, false, null, null, null, new List<QuickCode>()).ToList();
            Assert.Equal(new[] { "Tan", "White" }, tags.Select(t => t.Answer.BackendName));
            Assert.Same(white, selected.Answer);

            // With both flags true, four tags come back. The first is empty, carries a null
            // answer, and is the selected one.
            tags = ConfigurationSessionHelper.GetAnswerTagsForQuestion(question, true, true, out selected, null,
                ConfigurationSessionContexts.EditLine, false, null, null, null, new List<QuickCode>()).ToList();
            Assert.Equal(4, tags.Count);
            Assert.Same(tags[0], selected);
            Assert.Null(selected.Answer);
        }

        [Fact]
        public void AMessageIsPairedWithTheShownQuestionItIsAbout()
        {
            var color = new Question { BackendName = "Color" };
            var shown = new QuestionInformation { Question = color };
            var sections = new List<QuestionSectionInformation> { new QuestionSectionInformation { SubQuestions = new List<QuestionInformation> { shown } } };
            // The message's source is a separate Question object that shares the shown question's
            // backend name. It is still expected to pair with the shown question.
            var aboutColor = new Limitations { Message = "Not in tan", ReferenceToSource = new Question { BackendName = "Color" } };
            var conflict = new Limitations { Message = "Changed" };
            var all = new LimitationList { aboutColor, new Limitations { Message = "General" }, conflict };
            var pairs = new List<Tuple<QuestionInformation, Limitations>>();

            // With no question being answered, only the Color message is paired. "General" and
            // "Changed" get no pair, and no trigger is returned.
            ConfigurationSessionHelper.BuildQuestionLimitationList(pairs, out var trigger, null, null, sections, all, new LimitationList());
            Assert.Single(pairs);
            Assert.Same(shown, pairs[0].Item1);
            Assert.Same(aboutColor, pairs[0].Item2);
            Assert.Null(trigger);

            // When Color is being reselected and "Changed" is in the last list, pairs ends with
            // the Color message and then the conflict. The reselection object is returned as the
            // trigger.
            var answering = new QuestionInformationForReselection(color, sections);
            ConfigurationSessionHelper.BuildQuestionLimitationList(pairs, out trigger, answering, null, sections, all, new LimitationList { conflict });
            Assert.Equal(new[] { aboutColor, conflict }, pairs.Select(p => p.Item2));
            Assert.Same(answering, trigger);
        }

        [Fact]
        public void AFinishedLineMovesTheNextLineNumberAndAddsItsProductGroupsToTheQuote()
        {
            var quote = new clsQuotation();
            quote.AssociatedProductGroups.Add("Vinyl");
            var configInfo = Parameters(quote);
            var finished = new clsLineItemMaster(10);
            finished.LineItems.Add(new clsLineItem { Number = 4 });
            finished.LineItems.Add(new clsLineItem { Number = 6 });
            finished.AssociatedProductGroups.Add("Vinyl");

            // The line items are numbered 4 and 6, so the next minor number is 7, one past the
            // highest.
            ConfigurationSessionHelper.UpdateNextMinorLineNumber(configInfo, finished);
            Assert.Equal(7, configInfo.NextMinorLineNumber);

            // Vinyl is already on the quote, so nothing needs clearing. Adding Wood sets the clear
            // flag, and the quote gains Wood after Vinyl without a second Vinyl.
            ConfigurationSessionHelper.PerformUnitFinishFilteringUpdates(configInfo, finished, out var clear);
            Assert.False(clear);
            finished.AssociatedProductGroups.Add("Wood");
            ConfigurationSessionHelper.PerformUnitFinishFilteringUpdates(configInfo, finished, out clear);
            Assert.True(clear);
            Assert.Equal(new[] { "Vinyl", "Wood" }, quote.AssociatedProductGroups);
        }
    }
}
