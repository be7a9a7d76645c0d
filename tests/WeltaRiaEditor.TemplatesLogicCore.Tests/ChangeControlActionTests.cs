/*
 * Checks the texts PKChangeControl writes for two kinds of change, running it over
 * LookupTableImportTests.RecordingDataAccess and reading the single SaveChangeControlChange call
 * it makes. In that call, Args[0] is the action code, Args[2] the item ID and Args[5] the
 * description.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class ChangeControlActionTests
    {
        /// <summary>The BOM generator's base unit selector logs an edited base unit as Modified.</summary>
        [Fact]
        public void ABaseUnitLoggedAsModifiedIsLoggedAsAnAlterationWithItsNewDescription()
        {
            var dataAccess = new LookupTableImportTests.RecordingDataAccess();
            var changeControl = new PKChangeControl(1, Guid.NewGuid(), "ann", (IEditorDataAccess)dataAccess.GetTransparentProxy());

            // The action passed in is Modified; the logged one is checked below.
            changeControl.SaveBOMBaseUnitChange("4", "Casement XL", "Casement", "Window", ChangeControlActions.Modified);

            var logged = dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlChange");
            // Modified reaches the log as Alter.
            Assert.Equal((int)ChangeControlActions.Alter, logged.Args[0]);
            Assert.Equal("The Window BOM Template Casement has been updated." + Environment.NewLine + "The new description is Casement XL.", logged.Args[5]);
        }

        /// <summary>The rule builder (its RuleView) logs a rule moved within its group with its prior order.</summary>
        [Fact]
        public void ARuleMovedWithinItsGroupIsLoggedWithItsPriorOrder()
        {
            var dataAccess = new LookupTableImportTests.RecordingDataAccess();
            var changeControl = new PKChangeControl(1, Guid.NewGuid(), "ann", (IEditorDataAccess)dataAccess.GetTransparentProxy());

            // Rule 57 had order 3 before the move; the other collections are empty and the parents
            // are 0 and null, so a single entry is logged.
            changeControl.SaveRuleOrderChange(new Dictionary<int, int> { { 57, 3 } }, new Dictionary<int, string>(), new Dictionary<int, int>(),
                new HashSet<int>(), 0, null, 0, null, SimpleRuleTypes.AttributesRightGrid);

            var logged = dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlChange");
            Assert.Equal(57, logged.Args[2]);
            Assert.Equal("Rule moved to a new location" + Environment.NewLine + "Prior Order 3" + Environment.NewLine + "Rule parent did not change", logged.Args[5]);
        }
    }
}
