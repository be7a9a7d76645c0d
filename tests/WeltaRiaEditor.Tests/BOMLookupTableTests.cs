using System.Windows.Forms;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class BOMLookupTableTests
    {
        [Fact]
        public void ABOMValueTableBuiltFromTheLookupGridIsAnAttributeTable()
        {
            // BOM attribute tables are stored as blt_Type 2 (the editor's attribute group and BOM attribute table queries).
            RuleLookupAttrRecordList table;
            using (var grid = new DataGridView())
                LookupTableUiHelper.ValidateNonDimLookupGrid(grid, RuleLookupUseTypes.BOMValue, false, out table);

            Assert.Equal(2, (int)table.ParentLookup.BOMLookupType);
            Assert.Equal(RuleLookupTypes.NoDimRules, table.ParentLookup.LookupType);
        }
    }
}
