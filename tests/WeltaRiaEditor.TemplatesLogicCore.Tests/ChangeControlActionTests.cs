using System;
using System.Linq;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.TemplatesLogicCore.Tests
{
    public class ChangeControlActionTests
    {
        /// <summary>The BOM generator's base unit selector (015) logs an edited base unit as Modified.</summary>
        [Fact]
        public void ABaseUnitLoggedAsModifiedIsLoggedAsAnAlterationWithItsNewDescription()
        {
            var dataAccess = new LookupTableImportTests.RecordingDataAccess();
            var changeControl = new PKChangeControl(1, Guid.NewGuid(), "ann", (IEditorDataAccess)dataAccess.GetTransparentProxy());

            changeControl.SaveBOMBaseUnitChange("4", "Casement XL", "Casement", "Window", ChangeControlActions.Modified);

            var logged = dataAccess.Calls.Single(c => c.MethodName == "SaveChangeControlChange");
            Assert.Equal((int)ChangeControlActions.Alter, logged.Args[0]);
            Assert.Equal("The Window BOM Template Casement has been updated." + Environment.NewLine + "The new description is Casement XL.", logged.Args[5]);
        }
    }
}
