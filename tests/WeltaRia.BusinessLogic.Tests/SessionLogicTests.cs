/*
 * Exercises business rules that the configuration session relies on: when a unit counts as
 * complete, who may build a custom mulled unit, which windows, window sets and mulls a selection
 * resolves to, and where a layout answer is stored. Each test builds a small window group by hand
 * and checks the rule's output for contrasting inputs.
 */
using System;
using System.Collections.Generic;
using Xunit;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic.Tests
{
    /// <summary>The business logic the configuration session (WeltaRia.BusinessLogic) drives.</summary>
    public class SessionLogicTests
    {
        [Fact]
        public void AUnitIsCompleteInDECModeOnlyWhenNoLimitationStopsIt()
        {
            var group = new WindowGroup();
            var notes = new LimitationList { new Limitations { LimitationLevel = LimitationLevels.Note }, new Limitations { LimitationLevel = LimitationLevels.Soft } };
            var required = new LimitationList { new Limitations { LimitationLevel = LimitationLevels.Note }, new Limitations { LimitationLevel = LimitationLevels.Required } };

            // Note and Soft limitations leave the unit complete in DEC state, while a Required one
            // makes it incomplete. The harmless list still gives false in the
            // ProductSelectionForNewLine state, so the configurator state is checked as well as
            // the limitation levels.
            Assert.True(BusinessLogicDEC.DetermineIfUnitComplete(notes, CurrentConfiguratorState.DEC, group));
            Assert.False(BusinessLogicDEC.DetermineIfUnitComplete(required, CurrentConfiguratorState.DEC, group));
            Assert.False(BusinessLogicDEC.DetermineIfUnitComplete(notes, CurrentConfiguratorState.ProductSelectionForNewLine, group));
        }

        [Fact]
        public void ACustomMulledUnitNeedsTheUsersPermissionOutsideDebugMode()
        {
            var granted = new clsUser { SecurityXML = "<Security><CreateCustomMulledUnit value=\"1\" /></Security>" };
            var denied = new clsUser { SecurityXML = "<Security><CreateCustomMulledUnit value=\"0\" /></Security>" };

            // The first argument is null in every case. With the last flag false, the result
            // follows the CreateCustomMulledUnit value in the user's SecurityXML: 1 grants and 0
            // denies. With the flag true, the result is true even with no user.
            Assert.True(BusinessLogicDEC.CanCreateCustomMulledUnit(null, granted, false));
            Assert.False(BusinessLogicDEC.CanCreateCustomMulledUnit(null, denied, false));
            Assert.True(BusinessLogicDEC.CanCreateCustomMulledUnit(null, null, true));
        }

        [Fact]
        public void SelectedUnitsGiveTheirWindowsTheirSetsAndTheirMullsByOrientation()
        {
            var first = new Window();
            var second = new Window();
            var sash = new Window { IsSubUnit = true, ParentWindow = second };
            second.SubUnits.Add(sash);
            var set = new Windowset();
            set.Windows.Add(first);
            set.Windows.Add(second);
            var vertical = new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid() };
            var horizontal = new Mull(MullOrientations.Horizontal) { MullID = Guid.NewGuid() };
            set.mulls.Add(vertical);
            var group = new WindowGroup();
            group.WindowSets.Add(set);
            group.WindowSets.Add(new Windowset());
            group.mulls.Add(horizontal);

            // With true, the listed IDs are resolved. The sash's ID brings back that same sash
            // instance and the ID of the window set holding its parent. The vertical mull's ID
            // lands in the vertical list, and the second, empty window set is left out.
            BusinessLogicQandA.DetermineSelectedObjects(true, group, new List<Guid> { sash.ID, vertical.MullID },
                out var windowIDs, out var windowsetIDs, out var windows, out var verticalIDs, out var verticals, out var horizontalIDs, out _);
            Assert.Equal(new[] { sash.ID }, windowIDs);
            Assert.Same(sash, windows[0]);
            Assert.Equal(new[] { set.ID }, windowsetIDs);
            Assert.Equal(new[] { vertical.MullID }, verticalIDs);
            Assert.Empty(horizontalIDs);

            // With false and no list, the whole group counts as selected: the top-level windows in
            // their order (not the sash), both window sets, and the mull kept on the group itself
            // in the horizontal list.
            BusinessLogicQandA.DetermineSelectedObjects(false, group, null,
                out windowIDs, out windowsetIDs, out _, out verticalIDs, out _, out horizontalIDs, out _);
            Assert.Equal(new[] { first.ID, second.ID }, windowIDs);
            Assert.Equal(2, windowsetIDs.Count);
            Assert.Equal(new[] { horizontal.MullID }, horizontalIDs);
            Assert.Equal(new[] { sash.ID }, BusinessLogicQandA.GetSubUnitIDs(second));
        }

        [Fact]
        public void ALayoutAnswerIsSetOnTheWindowsetsOwnQuestion()
        {
            var two = new Answer { ID = Guid.NewGuid(), BackendName = "2", FloatValue = 2 };
            var wide = new Question { BackendName = "NumberWide" };
            wide.Answers.Add(new Answer { ID = Guid.NewGuid(), BackendName = "1", FloatValue = 1 });
            wide.Answers.Add(two);
            var set = new Windowset();
            set.LayoutQuestions.Add(wide.Clone());

            // The window set holds a clone of the question. The answer chosen by its ID ends up on
            // that clone, marked as answered by code, and the passed-in question is left without a
            // current answer.
            new BusinessLogicLayoutQuestions(null, true).SetAnswer(wide, two.ID, set, TormeVex.AnsweredBy.Code);

            Assert.Equal("2", set.LayoutQuestions[0].CurrentAnswer.BackendName);
            Assert.Equal(TormeVex.AnsweredBy.Code, set.LayoutQuestions[0].AnsweredBy);
            Assert.Null(wide.CurrentAnswer);
        }
    }
}
