/*
 * Tests how RecordedChange factory methods record a user step: by question, answer, unit and
 * mulling-site positions. It also tests when a step is marked DisallowRestore and how the binary
 * serialization round trip keeps these values. Positions count across all question sections and
 * breakout sub-questions. Anything that cannot be found lowers the step to non-replayable instead
 * of throwing. Further tests cover versioned loading, with a hand-written version 1 stream
 * accepted and a newer version refused. Culture independence of recorded text and the one-line
 * info strings from LoadRecordedChangeInfo are also checked.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using WeltaRia.BusinessLogic.SavedState;
using WeltaRia.WebCommon;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class RecordedChangeTests
    {
        /// <summary>
        /// The smallest concrete group the unit and mulling recorders accept. It has no prime
        /// containers.
        /// </summary>
        private class TestGroup : AWindowGroup
        {
            public override ArrayList GetPrimeContainers() { return new ArrayList(); }
        }

        /// <summary>
        /// Each question gets a fresh UniqueIdentifier, and recorders find questions by it. The
        /// class defaults to CommonQuestion, which the tests treat as replayable.
        /// </summary>
        private static QuestionInformation Ask(string text, QuestionClass questionClass = QuestionClass.CommonQuestion)
        {
            return new QuestionInformation { QuestionText = text, QuestionClass = questionClass, UniqueIdentifier = Guid.NewGuid() };
        }

        /// <summary>
        /// The first question sits alone in section one and the rest go in section two, so at least
        /// one question must be passed.
        /// </summary>
        private static List<QuestionSectionInformation> Sections(params QuestionInformation[] questions)
        {
            // Two sections, so the recorded index counts across them.
            return new List<QuestionSectionInformation>
            {
                new QuestionSectionInformation { SubQuestions = new List<QuestionInformation> { questions[0] } },
                new QuestionSectionInformation { SubQuestions = new List<QuestionInformation>(questions).GetRange(1, questions.Length - 1) },
            };
        }

        /// <summary>
        /// Each tag wraps an answer with its own new ID, so two tags with the same text still
        /// differ.
        /// </summary>
        private static AnswerTag Tag(string text)
        {
            return new AnswerTag(new Answer { DisplayName = text, ID = Guid.NewGuid() });
        }

        /// <summary>
        /// FinishAndNew supplies an empty record to load into. Every value checked after this has
        /// passed through GetBinarySerialization and back.
        /// </summary>
        private static RecordedChange RoundTrip(RecordedChange record)
        {
            RecordedChange loaded = RecordedChange.FinishAndNew();
            loaded.LoadBinarySerialization(record.GetBinarySerialization());
            return loaded;
        }

        [Fact]
        public void MultichoiceAnswerIsRecordedByPositionAndSurvivesSaving()
        {
            QuestionInformation color = Ask("Color", QuestionClass.WindowAppliedImage);
            QuestionInformation glass = Ask("Glass");
            AnswerTag clear = Tag("Clear"), tinted = Tag("Tinted");

            // Glass is third across the sections (color, then Grille and glass), so QuestionIndex
            // is 2. Tinted is second among the offered tags, so AnswerIndex is 1.
            RecordedChange record = RecordedChange.ApplyMultichoiceAnswer(Sections(color, Ask("Grille"), glass), glass, new[] { clear, tinted }, tinted);
            RecordedChange loaded = RoundTrip(record);

            Assert.Equal(RecordedActions.ApplyMultichoiceAnswer, loaded.Action);
            Assert.Equal(2, loaded.QuestionIndex);
            Assert.Equal(1, loaded.AnswerIndex);
            // A question that is not a breakout records 0 here.
            Assert.Equal(0, loaded.QuestionDiffersBreakout);
            Assert.False(loaded.DisallowRestore);
            Assert.Null(loaded.BreakoutMode);
            // The info text uses the question text and the answer's display name, not indexes
            // alone.
            Assert.Equal(" Action: ApplyMultichoiceAnswer, Question: Glass, Answer: Tinted, AnswerIndex: 1 ", RecordedChange.LoadRecordedChangeInfo(record));
        }

        [Fact]
        public void StepsThatCannotBeReplayedAreMarked()
        {
            QuestionInformation favorite = Ask("Favorite", QuestionClass.MyFavorite);
            QuestionInformation glass = Ask("Glass");
            List<QuestionSectionInformation> sections = Sections(favorite, glass);
            AnswerTag clear = Tag("Clear");

            // A question class that is never replayed, though it is found.
            RecordedChange notReplayable = RecordedChange.ApplyTextAnswer(sections, favorite, "x");
            Assert.True(notReplayable.DisallowRestore);
            Assert.Equal(0, notReplayable.QuestionIndex);
            // An answer that is not among those offered.
            Assert.True(RecordedChange.ApplyMultichoiceAnswer(sections, glass, new[] { clear }, Tag("Other")).DisallowRestore);
            // An answer without an identifier never matches, even itself.
            AnswerTag empty = new AnswerTag(new Answer());
            Assert.True(RecordedChange.ApplyMultichoiceAnswer(sections, glass, new[] { empty }, empty).DisallowRestore);
            // A question whose class is not set.
            Assert.True(RecordedChange.ApplyTextAnswer(sections, new QuestionInformation { UniqueIdentifier = glass.UniqueIdentifier }, "x").DisallowRestore);
            // A question that is no longer shown.
            Assert.True(RecordedChange.ApplyTextAnswer(sections, Ask("Gone"), "x").DisallowRestore);
            // The DisallowRestore flag survives saving and loading.
            Assert.True(RoundTrip(notReplayable).DisallowRestore);
        }

        [Fact]
        public void BreakoutQuestionIsRecordedThroughItsParent()
        {
            QuestionInformation parent = Ask("Hardware");
            QuestionInformation breakout = new QuestionInformation { QuestionText = "Hardware (unit 2)", QuestionClass = QuestionClass.WindowQuestion, UniqueIdentifier = Guid.NewGuid(), IsDiffersBreakoutQuestion = true, DiffersBreakoutIndex = 1 };
            parent.SubQuestions = new List<QuestionInformation> { Ask("Hardware (unit 1)"), breakout };
            List<QuestionSectionInformation> sections = Sections(Ask("Width"), parent);

            // Width is at index 0 and Hardware at 1, so the breakout is recorded through its
            // parent's index, not its own.
            RecordedChange record = RecordedChange.ApplyTextAnswer(sections, breakout, "Brass");

            Assert.Equal(1, record.QuestionIndex);
            // A breakout with DiffersBreakoutIndex 1 is recorded as 2, while a non-breakout
            // question records 0.
            Assert.Equal(2, record.QuestionDiffersBreakout);
            Assert.False(record.DisallowRestore);
            // The parent has too few breakouts: the lookup stays in range and the step is marked.
            parent.SubQuestions.RemoveAt(1);
            Assert.True(RecordedChange.ApplyTextAnswer(sections, breakout, "Brass").DisallowRestore);
        }

        [Fact]
        public void BreakoutModeKeepsNullApartFromFalse()
        {
            QuestionInformation glass = Ask("Glass");
            List<QuestionSectionInformation> sections = Sections(Ask("Width"), glass);

            // BreakoutMode is a nullable bool, and all three states must come back distinct after
            // loading.
            Assert.Null(RoundTrip(RecordedChange.SetQuestionBreakoutMode(sections, glass, null)).BreakoutMode);
            Assert.False(RoundTrip(RecordedChange.SetQuestionBreakoutMode(sections, glass, false)).BreakoutMode.Value);
            Assert.True(RoundTrip(RecordedChange.SetQuestionBreakoutMode(sections, glass, true)).BreakoutMode.Value);
        }

        [Fact]
        public void UnitsAndMullingSitesAreRecordedByIndex()
        {
            TestGroup group = new TestGroup();
            AWindowset first = new AWindowset(), second = new AWindowset();
            group.WindowSets.Add(first);
            group.WindowSets.Add(second);
            MullingSite a = new MullingSite(), b = new MullingSite(), c = new MullingSite();
            List<MullingSite> available = new List<MullingSite> { a, b, c };

            // The second unit is at index 1. The chosen sites c and a are recorded as their
            // positions in the available list, in chosen order: 2, 0. The true flag is kept as
            // CustomChange "True".
            RecordedChange copy = RoundTrip(RecordedChange.CopyAndMullUnit(group, second, available, new List<MullingSite> { c, a }, true));
            Assert.Equal(RecordedActions.CopyAndMullUnit, copy.Action);
            Assert.Equal(1, copy.UnitIndex);
            Assert.Equal(new[] { 2, 0 }, copy.MullingSiteIndexes);
            Assert.Equal("True", copy.CustomChange);
            Assert.False(copy.DisallowRestore);

            // A site that is not available is dropped and the step marked.
            RecordedChange start = RecordedChange.StartProductSelectionForMullUnit(available, new List<MullingSite> { b, new MullingSite() });
            Assert.Equal(new[] { 1 }, start.MullingSiteIndexes);
            Assert.True(start.DisallowRestore);
            // A unit that is not in the group.
            Assert.True(RecordedChange.DeleteUnit(group, new AWindowset()).DisallowRestore);
            // No stacking points stay null through saving.
            Assert.Null(RoundTrip(RecordedChange.FinishMullingSubsession(false, null)).MullingSiteIndexes);
        }

        [Fact]
        public void ProductListTileAndFavoriteAreSavedWithTheStep()
        {
            // A null search text is part of the test: it must load back as null, not empty.
            ProductListSelectionParameters tile = new ProductListSelectionParameters
            {
                ProductListBackendName = "Windows", ProductListTileBackendName = "DH", ProductListTileDisplayName = "Double Hung",
                ProductListTileBrandID = 7, ProductListSearchText = null, SelectedAnswers = "White",
            };

            RecordedChange loaded = RoundTrip(RecordedChange.ApplyNewProductListTile(tile));
            Assert.Equal("Double Hung", loaded.ProductListSelection.ProductListTileDisplayName);
            Assert.Equal(7, loaded.ProductListSelection.ProductListTileBrandID);
            Assert.Null(loaded.ProductListSelection.ProductListSearchText);
            Assert.Null(loaded.FavoriteId);
            // A null search text shows as empty in the info text.
            Assert.Equal(" Action: ApplyNewProductListTile, NewProductListBackendName: Windows, NewProductListTileBackendName: DH, NewProductListTileDisplayName: Double Hung, NewProductListTileBrandId: 7 NewProductListSearchText: , NewSelectedAnswers: White",
                RecordedChange.LoadRecordedChangeInfo(loaded));
            // The favorite ID is saved with the step and read back unchanged.
            Assert.Equal(12, RoundTrip(RecordedChange.ConvertFavoriteToWindowGroup(12)).FavoriteId);
        }

        [Fact]
        public void VersionOneDataLoadsWithoutTheLaterFields()
        {
            // A stream written by hand in the field order the version 1 reader expects. The
            // leading short is the version, and bit 0 of the next value sets DisallowRestore.
            SerializationWriter writer = new SerializationWriter();
            writer.WriteOptimized((short)1);
            writer.WriteOptimized(1); // bit 0: DisallowRestore
            writer.WriteOptimized((int)RecordedActions.Custom);
            writer.WriteOptimized(0);
            writer.WriteOptimized((string)null);
            writer.WriteOptimized(0);
            writer.WriteOptimized(0);
            writer.WriteOptimized(0);
            writer.Write((int[])null);
            writer.WriteOptimized(0);
            writer.WriteOptimized(0);
            // The final string is read back as CustomChange.
            writer.WriteOptimized("data");
            RecordedChange loaded = RecordedChange.FinishAndNew();

            loaded.LoadBinarySerialization(SerializationWriter.ReturnData(writer, false));

            Assert.Equal(RecordedActions.Custom, loaded.Action);
            Assert.Equal("data", loaded.CustomChange);
            Assert.True(loaded.DisallowRestore);
            // Version 1 has no product list selection, so it loads as null.
            Assert.Null(loaded.ProductListSelection);
        }

        [Fact]
        public void NewerDataIsRefused()
        {
            SerializationWriter writer = new SerializationWriter();
            // Only a version header is written. A version above those supported is refused before
            // any field is read.
            writer.WriteOptimized((short)4);

            Assert.Throws<ApplicationException>(() => RecordedChange.FinishAndNew().LoadBinarySerialization(SerializationWriter.ReturnData(writer, false)));
            // The session performance info reader also throws ApplicationException on this
            // one-byte input.
            Assert.Throws<ApplicationException>(() => new WebConfiguratorSessionPerformanceInfo().LoadBinarySerialization(new byte[] { 2 }));
        }

        [Fact]
        public void RecordedValuesDoNotDependOnTheCulture()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // de-DE uses a comma as its decimal separator, so "2.5" shows that the quantity is
            // formatted without the current culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                Assert.Equal("2.5", RecordedChange.TrySetQuantity(2.5f).AnswerFreeText);
            }
            finally
            {
                // The culture is restored in finally so later tests on this thread are not
                // affected.
                Thread.CurrentThread.CurrentCulture = culture;
            }
            RecordedChange start = RecordedChange.TryInitiateSessionFromWindowSetID(3, 40, InitiateSessionFromWindowSetWhenToEnterConfigurationMode.NoUserChoicesForLayoutQuestions, true, null);
            Assert.Equal("1||True", start.CustomChange);
            // The packed CustomChange string and both IDs come through the round trip unchanged
            // and appear in the info text.
            Assert.Equal(" Action: TryInitiateSessionFromWindowSetID, BrandId: 3, WindowSetId: 40, CustomChange: 1||True ", RecordedChange.LoadRecordedChangeInfo(RoundTrip(start)));
        }
    }
}
