using System;
using System.Data.SqlClient;
using Xunit;
using WeltaRia;
using WeltaRiaEditor;
using ZALDETIA.BOMGenerator.Logic;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;

namespace ZALDETIA.BOMGenerator.Logic.Tests
{
    /// <summary>
    /// The BOM Generator's logic (014): the helper as 015's start makes it from the tool's
    /// configuration, and the lists and rules its screens rest on.
    /// </summary>
    public class AdvancedHelperClassTests
    {
        [Fact]
        public void HelperLoadsItsBOMTablesFromTheConfiguredServer()
        {
            AdvancedHelperClass helper = new AdvancedHelperClass(new PKToolsConfig(PKToolsConfig.PKTools.BOMGenerator));
            Assert.Equal(PKToolsConfig.PKTools.BOMGenerator, helper.Settings.ToolsConfig.ApplicationType);

            // No SQL Server here: the first table's load reaches the server and fails.
            Assert.Contains("connection timeout=120", helper.GetSQLConnection("Data Source=127.0.0.1,1").ConnectionString, StringComparison.OrdinalIgnoreCase);
            helper.Settings.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=BOM;User ID=u;Password=p;connection timeout=1";
            Assert.ThrowsAny<SqlException>(() => helper.ReloadAllDataSets());
        }

        [Fact]
        public void ListsCountRepeatsKeepTheFirstOfEachIDAndSortByOrder()
        {
            Assembly frame = new Assembly { ID = "1", Name = "Frame", Order = 3 };
            Assembly sash = new Assembly { ID = "2", Name = "Sash", Order = 1 };
            AssemblyList assigned = new AssemblyList();
            assigned.Add(frame);
            assigned.Add(sash);
            assigned.Add(new Assembly { ID = "1", Name = "Frame again", Order = 2 });
            Assert.Equal(-1, assigned.Add(new Assembly { ID = "2" }, false));

            Assert.Equal(2, assigned.GetInstanceCount("1"));
            AssemblyList unique = assigned.GetUniqueList();
            Assert.Equal(2, unique.Count);
            Assert.Same(frame, unique["1"]);

            assigned.SortColumn = "Order";
            assigned.Sort();
            Assert.Equal(new[] { "Sash", "Frame again", "Frame" }, new[] { assigned[0].Name, assigned[1].Name, assigned[2].Name });

            PartList parts = new PartList();
            parts.Add(new Part { ID = "7", Name = "Hinge", Order = 1 });
            parts.Add(new Part { ID = "8", Name = "Lock", Order = 2 });
            parts.Add(new Part { ID = "9", Name = "Frame screw", Order = 3 });
            parts[0].AssignedInstructions.Add(new Instruction { ID = "5" });
            parts.Sort();
            Assert.Equal("Frame screw", parts[0].Name);
            Assert.Equal(1, parts.IndexOf("7"));

            // A copy keeps the item's values, not what is assigned to it.
            Part copy = (Part)parts["7"].Clone();
            Assert.Equal("Hinge", copy.Name);
            Assert.Equal(0, copy.AssignedInstructions.Count);
        }

        [Fact]
        public void BaseUnitsWeighTheirAttributesAndMapToRuleTargets()
        {
            BaseUnit unit = new BaseUnit { ID = "4", Series = "Vinyl", Shape = "Round", Type = BaseUnitTypes.Window };
            unit.AssignedAssemblies.Add(new Assembly { ID = "1" });
            Assert.Equal(2, unit.TemplateOrder);

            BaseUnit copy = (BaseUnit)unit.Clone();
            Assert.Equal(unit.LongDescription, copy.LongDescription);
            Assert.Equal(0, copy.AssignedAssemblies.Count);

            Assert.Equal(BOMRuleTargetTypesFlags.Mull, HelperRoutines.GetBOMRuleTargetType(BaseUnitTypes.Mull));
            Assert.Throws<Exception>(() => HelperRoutines.GetBOMRuleTargetType(BaseUnitTypes.SeriesTemplate));
        }
    }
}
