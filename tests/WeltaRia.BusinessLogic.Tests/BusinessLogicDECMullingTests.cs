/*
 * Checks which mulling actions BusinessLogicDEC.DetermineAllowedMullingActions grants a group,
 * based on its units, a flag passed as the second argument, and whether the group's mulling
 * workflow is among those the caller allows.
 */
using System.Collections.Generic;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class BusinessLogicDECMullingTests
    {
        /// <summary>A group of two units, one of two windows, may take every action; a booked line or another workflow none.</summary>
        [Fact]
        public void MullingActionsFollowTheUnitsAndTheLine()
        {
            // The workflow starts as SideBySideStacking, which is in the allowed list below. It is
            // switched to Standard later.
            AWindowGroup group = new WindowGroup { MullingWorkflow = MullingWorkflows.SideBySideStacking };
            var twin = new Windowset();
            twin.Windows.Add(new Window());
            twin.Windows.Add(new Window());
            var single = new Windowset();
            single.Windows.Add(new Window());
            group.WindowSets.Add(twin);
            group.WindowSets.Add(single);
            var allowed = new[] { MullingWorkflows.SideBySideStacking };

            // The comparison is list equality, so the five actions must come back in exactly this
            // order.
            Assert.Equal(new List<MullingActions> { MullingActions.AddUnit, MullingActions.AddCopyOfUnit, MullingActions.AddCopyOfPartialUnit, MullingActions.EditUnit, MullingActions.RemoveUnit },
                BusinessLogicDEC.DetermineAllowedMullingActions(group, false, false, false, false, allowedMullingWorkflows: allowed));
            // Setting only the second argument to true empties the list.
            Assert.Empty(BusinessLogicDEC.DetermineAllowedMullingActions(group, true, false, false, false, allowedMullingWorkflows: allowed));
            group.MullingWorkflow = MullingWorkflows.Standard;
            // Standard is not in the allowed array, so no action is offered.
            Assert.Empty(BusinessLogicDEC.DetermineAllowedMullingActions(group, false, false, false, false, allowedMullingWorkflows: allowed));
        }
    }
}
