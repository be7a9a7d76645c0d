/*
 * Exercises BusinessLogicMulls over small window groups built in memory: it reads the answer,
 * type, mirror choice and extra questions common to a selection of mulls, and applies a change to
 * every mull in that selection. Size makes one mull answer, Mull makes a vertical selection-list
 * mull answered with and typed by its first answer, and GroupOf places two mulls in a set 64 wide
 * and 30 high holding three windows. Each test makes MullHelper objects for the selected mulls
 * with CreateMullHelpers and passes them to the handlers, which change the mulls and, through the
 * group, the set's layout. Later calls in a test build on the state that earlier calls left.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using TormeVex;
using WeltaRia.CommonQAManagement;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class MullTests
    {
        /// <summary>
        /// Imperial is passed for both measurement arguments of every handler call here.
        /// </summary>
        private const ManufacturerMeasurementTypes Inches = ManufacturerMeasurementTypes.Imperial;

        private static MullAnswer Size(string name, float value, MullTypes type = MullTypes.Factory)
        {
            // A new Guid per answer lets answers of equal name and size be told apart; the type
            // defaults to factory.
            return new MullAnswer { BackendName = name, DisplayName = name, FloatValue = value, mullType = type, ID = Guid.NewGuid() };
        }

        /// <summary>A vertical mull answered with its first answer.</summary>
        private static Mull Mull(params MullAnswer[] answers)
        {
            // The mull's type is taken from its first answer, so at least one answer must be
            // given.
            Mull mull = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), MullType = answers[0].mullType, QuestionType = MullQuestionTypes.SELECTIONLIST };
            mull.Answers.AddRange(answers);
            mull.CurrentAnswer = answers[0];
            // Value and Width both start at the first answer's size.
            mull.Value = mull.Width = answers[0].FloatValue;
            return mull;
        }

        /// <summary>A window group of one window set of three windows between the two mulls.</summary>
        private static WindowGroup GroupOf(Mull left, Mull right, out Windowset set)
        {
            // Three windows across a width of 64, between two mulls that are each as wide as their
            // current answer.
            set = new Windowset { Width = 64f, Height = 30f, NumberWide = 3 };
            set.mulls.Add(left);
            set.mulls.Add(right);
            for (int i = 0; i < 3; i++)
                set.Windows.Add(new Window());
            WindowGroup group = new WindowGroup();
            group.WindowSets.Add(set);
            return group;
        }

        [Fact]
        public void TwoMullsOfferTheirCommonAnswersAndTakeTheOneChosen()
        {
            // Left offers sizes 1, 2 and 3 and right offers 1 and 2, so only sizes 1 and 2 are
            // shared.
            Mull left = Mull(Size("1", 1f), Size("2", 2f), Size("3", 3f)), right = Mull(Size("1", 1f), Size("2", 2f));
            WindowGroup group = GroupOf(left, right, out Windowset set);
            MullList mulls = new MullList { left, right };
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(mulls, null, group);

            // Both mulls hold size 1, so the shared current answer is left's, the common value is
            // 1, and neither mull is custom.
            AnswerList common = BusinessLogicMulls.GetCommonMullAnswers(mulls, out bool custom, out MullAnswer current, out float value, helpers);
            Assert.Equal(new[] { "1", "2" }, common.Select(a => a.BackendName).ToArray());
            Assert.Same(left.CurrentAnswer, current);
            Assert.Equal(1f, value);
            Assert.False(custom);

            // The ID of left's size 2 is passed with no text, so the ID alone picks the size,
            // though right's size 2 has a different ID.
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleStandardValueChange(left.Answers[1].ID, null, null, false, mulls, true, helpers, false, Inches, Inches, AnsweredBy.User));
            // Each mull takes its own answer of that name, and the set is laid out with the new widths.
            Assert.Same(left.Answers[1], left.CurrentAnswer);
            Assert.Same(right.Answers[1], right.CurrentAnswer);
            Assert.Equal(AnsweredBy.User, right.MullValueAnsweredBy);
            // With both mulls now 2 wide, each window is (64 - 2 - 2) / 3 = 20 wide, so the
            // windows start at 0, 20 + 2 = 22 and 22 + 20 + 2 = 44.
            Assert.Equal(new[] { 0f, 22f, 44f }, set.Windows.Cast<AWindow>().Select(w => w.StartX).ToArray());

            // Differing answers and values across the selection.
            left.CurrentAnswer = left.Answers[2];
            // Left now holds size 3 with value 3 while right keeps size 2.
            left.Value = 3f;
            BusinessLogicMulls.GetCommonMullAnswers(mulls, out custom, out current, out value, helpers);
            Assert.Null(current);
            // No single value is shared, so NUMERIC_ANSWERS_DIFFER is reported in place of a
            // value.
            Assert.Equal(BusinessLogicMulls.NUMERIC_ANSWERS_DIFFER, value);
        }

        [Fact]
        public void MullValuesWithinTheLoadedToleranceCountAsOne()
        {
            Mull left = Mull(Size("30", 30f)), right = Mull(Size("30", 30f));
            MullList mulls = new MullList { left, right };
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(mulls, null, GroupOf(left, right, out Windowset set));
            // 30.005 is 0.005 away from 30, inside the 0.01 tolerance set next, so the two values
            // count as one and 30 is reported.
            right.Value = 30.005f;
            // The unit's reader sets each mull's tolerance as a question's.
            ((Question)left).CompareValueTolerance = 0.01f;

            BusinessLogicMulls.GetCommonMullAnswers(mulls, out bool custom, out MullAnswer current, out float value, helpers);
            Assert.Equal(30f, value);
        }

        [Fact]
        public void AMirroredMullGivesItsMirrorItsTypeAndValue()
        {
            // Each mull holds a common-type size 2, but in opposite places: left is answered with
            // it, while right is answered with its factory size 1.
            Mull left = Mull(Size("2", 2f, MullTypes.Common), Size("1", 1f)), right = Mull(Size("1", 1f), Size("2", 2f, MullTypes.Common));
            WindowGroup group = GroupOf(left, right, out Windowset set);
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(new MullList { left, right }, null, group);

            // Mirror answer 2 is given through left's helper alone; left records Yes, and right,
            // as its mirror, takes left's common type and its own common answer, marked as
            // answered by FLOW.
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleMirrorChange(2, null, false, true, new[] { helpers[0] }, AnsweredBy.User));
            Assert.Equal(MirrorMullTypes.Yes, left.MirrorUserAnswer);
            Assert.Equal(MullTypes.Common, right.MullType);
            Assert.Same(right.Answers[1], right.CurrentAnswer);
            Assert.Equal(AnsweredBy.FLOW, right.MullMirrorAnsweredBy);

            // One mull answered Yes, the other not: the answers differ and the user may change them.
            Assert.True(BusinessLogicMulls.AddMirrorMullQuestion(out CommonMirrorAnswer answer, out bool allLocked, helpers));
            Assert.Equal(CommonMirrorAnswer.AnswersDiffer, answer);
            Assert.False(allLocked);
            // The display names come from the app config built from an empty string and the temp
            // folder.
            BusinessLogicMulls.GetMirrorQuestionValues(answer, out string question, out string shown, new ParadigmPlusAppConfig(string.Empty, Path.GetTempPath()));
            Assert.Equal(new[] { "Mirror", "Answers Differ" }, new[] { question, shown });

            // A type change of a mirrored mull changes its mirror once.
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleTypeChange(MullTypes.Factory, null, false, true, helpers, AnsweredBy.User));
            // Left's change to factory carries over to right, and each then holds its own factory
            // size 1.
            Assert.Equal(new[] { MullTypes.Factory, MullTypes.Factory }, new[] { left.MullType, right.MullType });
            Assert.Equal(new[] { "1", "1" }, new[] { left.CurrentAnswer.BackendName, right.CurrentAnswer.BackendName });

            // A set that always mirrors its mulls holds them in a mirror group, which the user's No leaves as it is.
            set.AlwaysMirrorMulls = true;
            // With AlwaysMirrorMulls set, the common answer becomes Yes and every mirror answer
            // counts as locked.
            BusinessLogicMulls.AddMirrorMullQuestion(out answer, out allLocked, helpers);
            Assert.Equal(CommonMirrorAnswer.Yes, answer);
            Assert.True(allLocked);
            // Answer 1 is passed here, against the 2 that set Yes earlier.
            BusinessLogicMulls.HandleMirrorChange(1, null, false, true, helpers, AnsweredBy.User);
            Assert.Equal(MirrorMullTypes.Yes, left.MirrorUserAnswer);
        }

        [Fact]
        public void ATypedWidthIsParsedAndHeldWithinTheRangeOfEveryMull()
        {
            // Narrow allows 10 to 40 and wide allows 20 to 50, so the range both allow is 20 to
            // 40.
            Mull narrow = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), QuestionType = MullQuestionTypes.NumberEntry, MinValue = 10f, MaxValue = 40f, Value = 12f };
            Mull wide = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), QuestionType = MullQuestionTypes.NumberEntry, MinValue = 20f, MaxValue = 50f, Value = 25f };
            // A list mull answered with size 1, with a range of 0 to 100, joins the selection.
            Mull listed = Mull(Size("1", 1f));
            listed.MinValue = 0f;
            listed.MaxValue = 100f;
            WindowGroup group = GroupOf(narrow, wide, out Windowset set);
            set.mulls.Add(listed);
            MullList mulls = new MullList { narrow, wide, listed };
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(mulls, null, group);

            // Text that does not parse as a number, and null, are both rejected, and both values
            // stay as they were.
            Assert.Equal(HandleQuestionChangeResult.AnswerRejected, BusinessLogicMulls.HandleCustomValueChange("wide", mulls, null, false, true, helpers, false, Inches, Inches, AnsweredBy.User));
            Assert.Equal(HandleQuestionChangeResult.AnswerRejected, BusinessLogicMulls.HandleCustomValueChange(null, mulls, null, false, true, helpers, false, Inches, Inches, AnsweredBy.User));
            Assert.Equal(new[] { 12f, 25f }, new[] { narrow.Value, wide.Value });

            // No answer ID: the text is a typed width.
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleStandardValueChange(Guid.Empty, "5", null, false, mulls, true, helpers, false, Inches, Inches, AnsweredBy.User));
            // 5 lies below the shared range of 20 to 40, so both typed mulls are raised to 20 and
            // marked custom.
            Assert.Equal(new[] { 20f, 20f }, new[] { narrow.Value, wide.Value });
            Assert.True(narrow.IsCustom && wide.IsCustom);
            // A mull answered only from its list keeps its answer.
            Assert.Equal(1f, listed.Value);
            Assert.False(listed.IsCustom);

            // The text 60 1/2 is read as 60.5, which is over the shared maximum of 40, so both
            // mulls are held at 40.
            BusinessLogicMulls.HandleCustomValueChange("60 1/2", mulls, null, false, true, helpers, false, Inches, Inches, AnsweredBy.User);
            Assert.Equal(new[] { 40f, 40f }, new[] { narrow.Value, wide.Value });
        }

        [Fact]
        public void LockedAndStackingMullsAreLeftAsTheyAre()
        {
            // Each mull offers size 1 twice, once as factory and once as field, so a type change
            // can keep the size.
            Mull locked = Mull(Size("1", 1f), Size("1", 1f, MullTypes.Field));
            locked.Locked = true;
            Mull free = Mull(Size("1", 1f), Size("1", 1f, MullTypes.Field));
            WindowGroup group = GroupOf(locked, free, out Windowset set);
            // A mull of the group joins two stacked window sets.
            Windowset stacked = new Windowset();
            group.WindowSets.Add(stacked);
            Mull joining = Mull(Size("1", 1f), Size("1", 1f, MullTypes.Field));
            // Joining has set on its left and stacked on its right, so it spans two window sets
            // and is held in the group's own mull list instead of a set's.
            joining.LeftWindowSets.Add(set);
            joining.RightWindowSets.Add(stacked);
            group.mulls.Add(joining);
            MullList mulls = new MullList { locked, joining };

            // Passing false is expected to report the selection as all locked, and passing true is
            // expected not to.
            Assert.True(BusinessLogicMulls.CalculateAllLock(mulls, group, false));
            Assert.False(BusinessLogicMulls.CalculateAllLock(mulls, group, true));
            // Neither mull changes to field: one is locked, and the joining mull is held while no
            // set is being stacked.
            BusinessLogicMulls.HandleTypeChange(MullTypes.Field, null, false, true, BusinessLogicMulls.CreateMullHelpers(mulls, null, group), AnsweredBy.User);
            Assert.Equal(new[] { MullTypes.Factory, MullTypes.Factory }, new[] { locked.MullType, joining.MullType });

            // While the set is being stacked, the mulls that join it are free.
            MullHelper[] stacking = BusinessLogicMulls.CreateMullHelpers(mulls, stacked, group);
            Assert.False(BusinessLogicMulls.CalculateAllLock(mulls, false, stacking));
            // With stacked named as the set being stacked, the joining mull changes to field with
            // its field answer, while the locked mull stays factory.
            BusinessLogicMulls.HandleTypeChange(MullTypes.Field, stacked, false, true, stacking, AnsweredBy.User);
            Assert.Equal(new[] { MullTypes.Factory, MullTypes.Field }, new[] { locked.MullType, joining.MullType });
            Assert.Equal(MullTypes.Field, ((MullAnswer)joining.CurrentAnswer).mullType);
        }

        [Fact]
        public void TheSelectionsTypeIsTheOneAllAllowOrElseShownAsDiffering()
        {
            ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(string.Empty, Path.GetTempPath());
            // The first mull offers factory and common and the second offers field and factory, so
            // factory is the only type both allow; their current types are factory and field.
            Mull factory = Mull(Size("1", 1f), Size("1", 1f, MullTypes.Common)), field = Mull(Size("1", 1f, MullTypes.Field), Size("2", 2f));
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(new MullList { factory, field }, null, GroupOf(factory, field, out Windowset set));

            // The current types differ, so AnswersDiffer is returned, while allowed receives the
            // one type both mulls offer.
            Assert.Equal(MullTypes.AnswersDiffer, BusinessLogicMulls.GetMullType(out PhysicalModel.MullTypeList allowed, helpers));
            Assert.Equal(new[] { MullTypes.Factory }, allowed.ToArray());
            Assert.Equal("Answers Differ", BusinessLogicMulls.GetDisplayName(MullTypes.AnswersDiffer, config));
            Assert.Equal(config.FactoryMullName, BusinessLogicMulls.GetDisplayName(MullTypes.Factory, config));

            // A horizontal mull's size is its height.
            BusinessLogicMulls.GetQuestionNames(MullOrientations.Horizontal, out string standard, out string custom, config);
            Assert.Equal(config.MullHeightQuestionName, standard);
            BusinessLogicMulls.GetQuestionNames(MullOrientations.Vertical, out standard, out custom, config);
            Assert.Equal(config.MullWidthQuestionName, standard);
        }

        [Fact]
        public void AMullIsMadeValidForItsOptionBeforeItIsShown()
        {
            Mull mull = Mull(Size("1", 1f), Size("2", 2f)), other = Mull(Size("1", 1f));
            // The option's value list names only the mull's size 2, so choosing the option moves
            // the mull off size 1.
            MullOption option = new MullOption { MullID = 7, BackendName = "Clip", Visible = true, MullValueIDs = new List<Guid> { mull.Answers[1].ID } };
            // A hidden option comes first in the list, and the visible Clip is the one expected to
            // be chosen.
            mull.MullOptions = new List<MullOption> { new MullOption { MullID = 3, BackendName = "Hidden", Visible = false, MullValueIDs = new List<Guid>() }, option };
            WindowGroup group = GroupOf(mull, other, out Windowset set);
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(new MullList { mull }, null, group);

            // Only the V1 start-Y calculation asks for it.
            Assert.True(BusinessLogicMulls.ValidateMulls(true, group, helpers, AnsweredBy.User));
            group.CalculateStartYsVersion = CalculateStartYsVersions.V1;
            // Under V1, validation changes the mull and returns false; the next call finds it
            // valid and returns true.
            Assert.False(BusinessLogicMulls.ValidateMulls(true, group, helpers, AnsweredBy.User));
            Assert.Same(option, mull.SelectedMullOption);
            Assert.Same(mull.Answers[1], mull.CurrentAnswer);
            // The width follows the new answer, size 2.
            Assert.Equal(2f, mull.Width);
            Assert.True(BusinessLogicMulls.ValidateMulls(true, group, helpers, AnsweredBy.User));

            // A typed width is brought within the mull's range.
            Mull typed = new Mull(MullOrientations.Vertical) { QuestionType = MullQuestionTypes.NumberEntry, IsCustom = true, MinValue = 10f, MaxValue = 40f, Value = 45f };
            // Value 45 is over the maximum of 40 and is brought down to it, and the call again
            // returns false because it changed the mull.
            Assert.False(BusinessLogicMulls.ValidateMulls(true, group, new[] { new MullHelper(typed, group) }, AnsweredBy.User));
            Assert.Equal(40f, typed.Value);
        }

        [Fact]
        public void AnExtraQuestionIsAnsweredOnEveryMullOfTheOptionThatAsksIt()
        {
            Mull first = Mull(Size("1", 1f)), second = Mull(Size("1", 1f));
            foreach (Mull mull in new[] { first, second })
            {
                // Each mull gets its own option 7, named Clip and visible, with an empty value
                // list.
                mull.MullOptions = new List<MullOption> { new MullOption { MullID = 7, BackendName = "Clip", Visible = true, MullValueIDs = new List<Guid>() } };
                // Color is an explicit choice between Tan, IntID 1, and White, IntID 2, and
                // belongs to option 7 through MullOptionID.
                ExtensibleMullQuestion color = new ExtensibleMullQuestion { BackendName = "Color", QuestionType = QuestionTypes.Explicit, MullOptionID = 7 };
                color.Answers.Add(new ExtensibleMullAnswer { BackendName = "Tan", IntID = 1 });
                color.Answers.Add(new ExtensibleMullAnswer { BackendName = "White", IntID = 2 });
                mull.Questions = new ExtensibleMullQuestionList { color };
            }
            // Depth is a free-number question that only the first mull has, so the two mulls do
            // not share it.
            first.Questions.Add(new ExtensibleMullQuestion { BackendName = "Depth", QuestionType = QuestionTypes.FreeNumeric, MullOptionID = 7 });
            MullList mulls = new MullList { first, second };
            WindowGroup group = GroupOf(first, second, out Windowset set);
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(mulls, null, group);
            // Option 7 is chosen on both mulls first, because their questions belong to that
            // option.
            BusinessLogicMulls.HandleOptionChange(7, null, false, true, helpers, AnsweredBy.User);
            Assert.Equal("Clip", second.SelectedMullOptionBackendName);

            Dictionary<ExtensibleMullQuestion, AffectedMullQuestionList> affected = new Dictionary<ExtensibleMullQuestion, AffectedMullQuestionList>();
            // Only Color, held by both mulls, comes back, and affected maps it to each mull's own
            // Color question; with true passed, the next call returns two questions.
            ExtensibleMullQuestionList common = BusinessLogicMulls.GetCommonQuestionsForExtensibleMulls(mulls, false, affected, group);
            Assert.Equal(new[] { "Color" }, common.Select(q => q.BackendName).ToArray());
            Assert.Equal(new[] { first.Questions[0], second.Questions[0] }, affected[common[0]].ToArray());
            Assert.Equal(2, BusinessLogicMulls.GetCommonQuestionsForExtensibleMulls(mulls, true, null, group).Count);

            // Answer 2 is expected to select White, the answer whose IntID is 2, on each mull's
            // own Color question.
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleQuestionChange(common[0], null, 2, false, true, helpers, false, Inches, Inches, AnsweredBy.User));
            Assert.Same(second.Questions[0].Answers["White"], second.Questions[0].CurrentAnswer);
            Assert.Equal(AnsweredBy.User, first.Questions[0].AnsweredBy);
            // Asking for White again, when both mulls already hold it, is rejected.
            Assert.Equal(HandleQuestionChangeResult.AnswerRejected, BusinessLogicMulls.HandleQuestionChange(common[0], null, 2, false, true, helpers, false, Inches, Inches, AnsweredBy.User));

            ExtensibleMullQuestion depth = first.Questions[1];
            // Free-number text must parse: deep is rejected, while 4 1/2 is read as 4.5.
            Assert.Equal(HandleQuestionChangeResult.AnswerRejected, BusinessLogicMulls.HandleQuestionChange(depth, "deep", 0, false, true, helpers, false, Inches, Inches, AnsweredBy.User));
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleQuestionChange(depth, "4 1/2", 0, false, true, helpers, false, Inches, Inches, AnsweredBy.User));
            Assert.Equal(4.5f, depth.CurrentFloatValue);
        }

        [Fact]
        public void AnAnswerOneMullAlreadyHoldsIsStillAppliedToTheOthers()
        {
            Mull first = Mull(Size("1", 1f)), second = Mull(Size("1", 1f));
            foreach (Mull mull in new[] { first, second })
            {
                mull.MullOptions = new List<MullOption> { new MullOption { MullID = 7, BackendName = "Clip", Visible = true, MullValueIDs = new List<Guid>() } };
                mull.Questions = new ExtensibleMullQuestionList { new ExtensibleMullQuestion { BackendName = "Depth", QuestionType = QuestionTypes.FreeNumeric, MullOptionID = 7 } };
            }
            WindowGroup group = GroupOf(first, second, out Windowset set);
            MullHelper[] helpers = BusinessLogicMulls.CreateMullHelpers(new MullList { first, second }, null, group);
            BusinessLogicMulls.HandleOptionChange(7, null, false, true, helpers, AnsweredBy.User);
            // The first mull already holds 4.5, as though it had been answered before.
            first.Questions[0].CurrentFloatValue = 4.5f;

            // Although the first mull already holds 4.5, the change is still applied, and the
            // second mull gets 4.5 too.
            Assert.Equal(HandleQuestionChangeResult.AnswerApplied, BusinessLogicMulls.HandleQuestionChange(first.Questions[0], "4 1/2", 0, false, true, helpers, false, Inches, Inches, AnsweredBy.User));
            Assert.Equal(4.5f, second.Questions[0].CurrentFloatValue);
        }
    }
}
