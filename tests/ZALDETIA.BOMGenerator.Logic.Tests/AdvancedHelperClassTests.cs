/*
 * Exercises AdvancedHelperClass, the BOM object lists, and the unit and assembly lookups without a
 * working database. One test points the helper at a loopback port with no server behind it. It
 * shows that GetSQLConnection adds a timeout and that reloading the tables reaches SQL Server and
 * fails there. Other tests build AssemblyList and PartList by hand to pin down duplicate counting,
 * first-wins uniqueness, sorting and cloning. The last test fills the helper's private DataSet
 * fields through Cache, so GetBaseUnit and GetAssembly read prepared rows instead of querying.
 */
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
    /// The BOM Generator's logic: the helper as ZALDETIA.BOMGenerator.GUI's start makes it from the tool's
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
            // A one-second timeout on a loopback port with no server behind it keeps the expected
            // failure short.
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
            // The plain Add accepts a second item with ID "1", so the list now holds three items
            // and two of them share an ID.
            assigned.Add(new Assembly { ID = "1", Name = "Frame again", Order = 2 });
            // With false as the second argument, an item whose ID "2" is already present is
            // refused and -1 comes back, so the list stays at three items.
            Assert.Equal(-1, assigned.Add(new Assembly { ID = "2" }, false));

            Assert.Equal(2, assigned.GetInstanceCount("1"));
            // GetUniqueList keeps the first item added for each ID, so "1" resolves to the very
            // Frame object with Order 3, not to the later "Frame again".
            AssemblyList unique = assigned.GetUniqueList();
            Assert.Equal(2, unique.Count);
            Assert.Same(frame, unique["1"]);

            // Sort orders by the property named in SortColumn: Orders 1, 2 and 3 give Sash, Frame
            // again, Frame.
            assigned.SortColumn = "Order";
            assigned.Sort();
            Assert.Equal(new[] { "Sash", "Frame again", "Frame" }, new[] { assigned[0].Name, assigned[1].Name, assigned[2].Name });

            PartList parts = new PartList();
            parts.Add(new Part { ID = "7", Name = "Hinge", Order = 1 });
            parts.Add(new Part { ID = "8", Name = "Lock", Order = 2 });
            parts.Add(new Part { ID = "9", Name = "Frame screw", Order = 3 });
            // The instruction goes on parts[0], which before sorting is Hinge, ID "7".
            parts[0].AssignedInstructions.Add(new Instruction { ID = "5" });
            // The expected order Frame screw, Hinge, Lock matches sorting by Name when no
            // SortColumn is set, and it moves Hinge to index 1, which IndexOf("7") confirms.
            parts.Sort();
            Assert.Equal("Frame screw", parts[0].Name);
            Assert.Equal(1, parts.IndexOf("7"));

            // A copy keeps the item's values, not what is assigned to it.
            Part copy = (Part)parts["7"].Clone();
            Assert.Equal("Hinge", copy.Name);
            // The source Hinge carries one instruction and the clone carries none.
            Assert.Equal(0, copy.AssignedInstructions.Count);
        }

        [Fact]
        public void BaseUnitsWeighTheirAttributesAndMapToRuleTargets()
        {
            BaseUnit unit = new BaseUnit { ID = "4", Series = "Vinyl", Shape = "Round", Type = BaseUnitTypes.Window };
            unit.AssignedAssemblies.Add(new Assembly { ID = "1" });
            // Series and Shape are set and the other attributes are left empty, and for that the
            // expected TemplateOrder is 2.
            Assert.Equal(2, unit.TemplateOrder);

            // As with parts, Clone copies descriptive values such as LongDescription but leaves
            // AssignedAssemblies empty.
            BaseUnit copy = (BaseUnit)unit.Clone();
            Assert.Equal(unit.LongDescription, copy.LongDescription);
            Assert.Equal(0, copy.AssignedAssemblies.Count);

            Assert.Equal(BOMRuleTargetTypesFlags.Mull, HelperRoutines.GetBOMRuleTargetType(BaseUnitTypes.Mull));
            // Assert.Throws needs the exact type, so SeriesTemplate must raise a plain Exception,
            // not a subclass of it.
            Assert.Throws<Exception>(() => HelperRoutines.GetBOMRuleTargetType(BaseUnitTypes.SeriesTemplate));
        }

        /// <summary>
        /// Units and assemblies are read from the helper's cached tables: a unit's description type ID maps
        /// back to its type (ProductTypeTemplate stands as 'ProductTemplate', both ways), NULL template IDs
        /// stay empty, and an assembly takes its parent chain, stopping at a row that names itself.
        /// </summary>
        [Fact]
        public void CachedRowsGiveUnitsTheirStoredTypeAndAssembliesTheirParents()
        {
            AdvancedHelperClass helper = new AdvancedHelperClass(new PKToolsConfig(PKToolsConfig.PKTools.BOMGenerator));
            Cache(helper, "oBaseUnitTypesDataSet", "sdt_ID,sdt_Name", new object[] { 1, "Window" }, new object[] { 5, "ProductTemplate" });
            // Row 4's DescriptionTypeID is 5, which points at the ProductTemplate type row. Of its
            // ID columns only ProductTypeID has a value (7), and the rest are DBNull.
            Cache(helper, "oBaseUnitDataSet", "sd_ID,sd_ShortDescription,sd_Series,sd_ProductType,sd_Shape,sd_ProductConfiguration,sd_BaseProductType,sd_SubUnitType,sd_DescriptionTypeID,sd_SeriesID,sd_ProductTypeID,sd_ShapeID,sd_BaseProductTypeID,sd_ProductConfigurationID,sd_SubUnitTypeID",
                new object[] { 4, "", "", "Casement", "", "", "", "", 5, DBNull.Value, 7, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value });
            Cache(helper, "oAssemblyTypesDataSet", "at_ID,at_Name,at_EnumerationIndex", new object[] { 3, "Frame", 2 });
            // Assembly 1 names itself as its parent and assembly 2 names assembly 1. Both use type
            // 3, Frame, whose enumeration index is 2.
            Cache(helper, "oAssembliesDataSet", "asm_ID,asm_Name,asm_AssemblyOrder,asm_AssemblyTypeID,asm_ParentAssemblyID",
                new object[] { 1, "Frame", 1, 3, 1 }, new object[] { 2, "Head", 2, 3, 1 });

            BaseUnit unit = helper.GetBaseUnit("4");
            Assert.Equal(BaseUnitTypes.ProductTypeTemplate, unit.Type);
            Assert.Equal(5, helper.GetBaseUnitTypeID(unit.Type));
            Assert.Equal("Casement", unit.ProductType);
            Assert.Null(unit.SeriesID);
            Assert.Equal(7, unit.ProductTypeID);

            Assembly head = helper.GetAssembly("2");
            Assert.Equal("Frame", head.AssemblyType.Name);
            Assert.Equal(2, head.AssemblyType.EnumIndex);
            Assert.Equal("Frame", head.ParentAssembly.Name);
            Assert.Null(head.ParentAssembly.ParentAssembly);
        }

        /// <summary>
        /// Puts a one-table DataSet into the helper's private instance field named by field, with
        /// columns in the listed order and rows in the given order. rows must hold at least one
        /// row, and each row needs as many values as there are columns.
        /// </summary>
        private static void Cache(AdvancedHelperClass helper, string field, string columns, params object[][] rows)
        {
            System.Data.DataTable table = new System.Data.DataTable();
            foreach (string column in columns.Split(','))
            {
                // Columns.Count is the index of the column about to be added, so each column's
                // type comes from the first row's value at that position. An int gives an int
                // column, and anything else, a string or DBNull, gives a string column. In the
                // base-unit row sd_SeriesID is DBNull, so it becomes a string column holding null.
                table.Columns.Add(column, rows[0][table.Columns.Count] is int ? typeof(int) : typeof(string));
            }
            foreach (object[] row in rows)
            {
                table.Rows.Add(row);
            }
            System.Data.DataSet set = new System.Data.DataSet();
            set.Tables.Add(table);
            // GetField returns null for a misspelt or renamed field, and SetValue then fails with
            // NullReferenceException. The field's type must accept a DataSet.
            typeof(AdvancedHelperClass).GetField(field, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(helper, set);
        }
    }
}
