/*
 * Tests the static BusinessLogicQandA helpers and the Applicator against small hand-built windows,
 * window sets and groups. The helpers turn stored answers into display strings in the user's
 * units. They work out drawing coordinates and their locks for a window set and list the
 * tip-to-tip entry types on offer. The Applicator copies a chosen answer or dimension onto the
 * windows that ask for it. One test also lays windows out across a set with FillWindowsWrap. Every
 * expected value is a number worked out from the inputs, so changes to rounding or unit conversion
 * show up here.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using WeltaRia.CommonQAManagement;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class QandATests
    {
        /// <summary>
        /// Builds display parameters that show values in the given system, with stored values in
        /// Imperial. The 0.0625 step is 1/16, which fits the sixteenth fractions in the imperial
        /// results below.
        /// </summary>
        private static NumericDisplayParameters Shown(ManufacturerMeasurementTypes display)
        {
            return new NumericDisplayParameters(display, ManufacturerMeasurementTypes.Imperial, 0.0625f);
        }

        [Fact]
        public void AnswersAreShownInTheUsersUnits()
        {
            Question width = new Question { QuestionType = QuestionTypes.Float, UOMConversion = true, CurrentFloatValue = 36.53f };
            bool invalid = false;
            // 36.53 in sixteenths is 584.48, which becomes 584, that is 36 8/16, shown as "36
            // 1/2".
            Assert.Equal("36 1/2", BusinessLogicQandA.GetQuestionAnswerString(width, "Mixed", false, ref invalid, Shown(ManufacturerMeasurementTypes.Imperial)));
            // 36.53 × 25.4 = 927.862, shown to two decimals as "927.86".
            Assert.Equal("927.86", BusinessLogicQandA.GetQuestionAnswerString(width, "Mixed", false, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));

            // An answer whose name is a measurement is converted; other names stay as they are.
            Dimension callSize = new Dimension { QuestionType = QuestionTypes.Answer, ConvertUOM = true, CurrentAnswer = new Answer { DisplayName = "24 1/4" } };
            // "24 1/4" is read as 24.25, and 24.25 × 25.4 gives 615.95.
            Assert.Equal("615.95", BusinessLogicQandA.GetDimensionAnswerString(callSize, "Mixed", false, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));
            callSize.CurrentAnswer = new Answer { DisplayName = "Standard" };
            Assert.Equal("Standard", BusinessLogicQandA.GetDimensionAnswerString(callSize, "Mixed", false, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));
            // The ref flag is still false after the convertible and non-convertible answers, so
            // neither counts as invalid.
            Assert.False(invalid);

            // The common screen's mixed value, and a type the Q&A does not show.
            Dimension mixed = new Dimension { QuestionType = QuestionTypes.Float, Value = -666.666f };
            // The "Mixed" text passed in is what comes back for this value when the fourth
            // argument is true.
            Assert.Equal("Mixed", BusinessLogicQandA.GetDimensionAnswerString(mixed, "Mixed", true, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));
            // A number question or dimension loaded with no number shows blank.
            Assert.Equal("", BusinessLogicQandA.GetQuestionAnswerString(new Question { QuestionType = QuestionTypes.Float }, "Mixed", false, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));
            Assert.Equal("", BusinessLogicQandA.GetDimensionAnswerString(new Dimension { QuestionType = QuestionTypes.Float }, "Mixed", false, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));
            Assert.Equal("", BusinessLogicQandA.GetQuestionAnswerString(new Question { QuestionType = QuestionTypes.Wall }, "Mixed", true, ref invalid, Shown(ManufacturerMeasurementTypes.Metric)));
            // The test never resets invalid, so this only shows that some call since the last
            // check set it. The Wall question is the case the comment names.
            Assert.True(invalid);
        }

        [Fact]
        public void DrawingCoordinatesOfAWindowSetAreLockedWhenTheyCannotMove()
        {
            WindowGroup group = new WindowGroup();
            Windowset set = new Windowset { StartX = 10f, StartY = 2f, Width = 30.5f, Height = -1f };
            group.WindowSets.Add(set);
            BusinessLogicQandA.GetDrawingCoordinateValues(group, set, out string left, out string right, out string bottom, out string top,
                out bool lockAll, out bool lockEndX, out bool lockEndY, Shown(ManufacturerMeasurementTypes.Imperial));
            // The right edge is StartX 10 + Width 30.5 = 40.5, shown as "40 1/2". With Height -1,
            // the top comes out equal to the bottom, 2.
            Assert.Equal(new[] { "10", "40 1/2", "2", "2" }, new[] { left, right, bottom, top });
            // One set alone is not moved; an end below its start is shown at the start and locked.
            Assert.True(lockAll);
            Assert.True(lockEndY);

            // A second set in the group lifts the whole-set and X-end locks. The Y end stays
            // locked because the height is still negative.
            group.WindowSets.Add(new Windowset());
            BusinessLogicQandA.GetDrawingCoordinateValues(group, set, out left, out right, out bottom, out top,
                out lockAll, out lockEndX, out lockEndY, Shown(ManufacturerMeasurementTypes.Imperial));
            Assert.False(lockAll || lockEndX);
            Assert.True(lockEndY);
        }

        [Fact]
        public void TipToTipEntriesComeFromTheSetOrElseTheGroup()
        {
            WindowGroup group = new WindowGroup { TipToTipROVisible = true };
            Windowset set = new Windowset { TipToTipGlassVisible = true, TipToTipCallSizeVisible = true };
            TipToTipTypesWrapperList names = new TipToTipTypesWrapperList { new TipToTipTypesWrapper { TipToTipType = TipToTipTypes.TipToTipGlass, Name = "Glass" } };

            // With a set, the set's glass and call-size flags decide the entries, and the group's
            // RO flag adds nothing. TipToTipGlass takes its name "Glass" from the wrapper list.
            // TipToTipCallSize has no wrapper, so its enum name appears. TransomHeight comes first
            // in both results.
            Assert.Equal(new[] { "TransomHeight", "Glass", "TipToTipCallSize" }, BusinessLogicQandA.GetAvailableMeasurementEntryTypesDisplayNames(group, set, names).ToArray());
            // With no set, the group's TipToTipROVisible flag supplies the entry.
            Assert.Equal(new[] { "TransomHeight", "TipToTipRO" }, BusinessLogicQandA.GetAvailableMeasurementEntryTypesDisplayNames(group, null, names).ToArray());
        }

        [Fact]
        public void AWindowSetLaysItsWindowsOutBetweenItsMulls()
        {
            Windowset set = new Windowset { StartX = 5f, StartY = 1f, Width = 61f, Height = 48f, NumberWide = 2 };
            set.mulls.Add(new Mull(MullOrientations.Vertical) { Width = 1f });
            Window left = new Window(), right = new Window();
            set.Windows.Add(left);
            set.Windows.Add(right);

            set.FillWindowsWrap();

            // Two windows share 61 − 1 (mull) = 60, so each is 30 wide. The left starts at 5, and
            // the right at 5 + 30 + 1 = 36.
            Assert.Equal(new[] { 5f, 30f, 36f, 30f }, new[] { left.StartX, left.Width, right.StartX, right.Width });
            // Each window takes the set's full height of 48 and its StartY of 1.
            Assert.Equal(new[] { 48f, 48f, 1f }, new[] { left.Height, right.Height, right.StartY });
        }

        /// <summary>
        /// Wraps one question in a single named question group on a new window. Matching in the
        /// applicator depends on the group's BackendName.
        /// </summary>
        private static Window WindowAsking(string group, Question question)
        {
            Window window = new Window();
            QuestionGroup questions = new QuestionGroup { BackendName = group };
            questions.Questions.Add(question);
            window.QuestionGroups.Add(questions);
            return window;
        }

        [Fact]
        public void AChosenAnswerIsAppliedToTheSelectedWindowsThatAskIt()
        {
            Answer white = new Answer { BackendName = "White", ID = Guid.NewGuid() };
            Question color = new Question { BackendName = "Color", Answers = new AnswerList { new Answer { BackendName = "Tan", ID = Guid.NewGuid() }, white } };
            // The clone offers only white. This shows that the answer is matched by ID across
            // separate question objects.
            Question copy = color.Clone();
            copy.Answers = new AnswerList { white };
            // The third window differs from the chosen one in both its group name and its question
            // name, although it offers the same white answer.
            Window first = WindowAsking("Unit", color), second = WindowAsking("Unit", copy), other = WindowAsking("Glass", new Question { BackendName = "Grille", Answers = new AnswerList { white } });
            WindowGroup group = new WindowGroup();
            Applicator applicator = new Applicator(group);
            WindowList selected = new WindowList { first, second, other };

            // True means at least one window's answer changed. Both "Unit" windows take white,
            // while the "Glass" window does not.
            Assert.True(applicator.ApplyQuestionToWindowList(new QuestionGroup { BackendName = "Unit" }, color, white.ID, selected, AnsweredBy.User));
            Assert.Same(white, color.CurrentAnswer);
            Assert.Same(white, copy.CurrentAnswer);
            Assert.Null(other.QuestionGroups[0].Questions[0].CurrentAnswer);
            // The same answer again changes nothing.
            Assert.False(applicator.ApplyQuestionToWindowList(new QuestionGroup { BackendName = "Unit" }, color, white.ID, selected, AnsweredBy.User));

            // A typed width goes to the window set's dimension of that name.
            Windowset set = new Windowset();
            Dimension width = new Dimension { BackendName = "Width", Value = 30f };
            set.Dimensions.Add(width);
            // The dimension is found in the given set by BackendName "Width", and its value is
            // replaced with 36.5.
            Assert.True(applicator.ApplyDimensionToWindowList(new Dimension { BackendName = "Width" }, 36.5f, selected, set, AnsweredBy.User));
            Assert.Equal(36.5f, width.Value);
            // With no set, the group's own dimension.
            Dimension height = new Dimension { BackendName = "Height", Value = 10f };
            group.Dimensions.Add(height);
            // With no set, the same name lookup runs against the Applicator's group, giving 60.
            Assert.True(applicator.ApplyDimensionToWindowList(new Dimension { BackendName = "Height" }, 60f, selected, null, AnsweredBy.User));
            Assert.Equal(60f, height.Value);
        }
    }
}
