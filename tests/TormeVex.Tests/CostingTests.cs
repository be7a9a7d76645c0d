/*
 * Exercises the costing and pricing helpers: rolling a multilevel bill of materials up into part
 * totals, flattening a bill by window, pricing a part from its instruction values, the binary
 * round trip of a part cost, and how a mod group spreads a group discount across its price mods.
 * The small Bom and Part builders set up each tree. Each test then reads as a tree of quantities
 * followed by the totals it must produce.
 */
using System;
using System.Collections.Generic;
using TormeVex.Inventory;
using TormeVex.NameValue;
using Xunit;

namespace TormeVex.Tests
{
    public class CostingTests
    {
        /// <summary>
        /// Builds an assembly with its multiplier in Value and the given parts straight under it.
        /// Child assemblies are added afterwards with Add, because the assembly is itself a
        /// collection of assemblies.
        /// </summary>
        private static MultilevelBom Bom(double value, params MultilevelBomPart[] parts)
        {
            var bom = new MultilevelBom { Value = value };
            bom.Parts.AddRange(parts);
            return bom;
        }

        /// <summary>
        /// A part's Value is its quantity in the assembly that holds it, and ID is the code that
        /// the totals are keyed by.
        /// </summary>
        private static MultilevelBomPart Part(string code, double quantity)
        {
            return new MultilevelBomPart { ID = code, Value = quantity };
        }

        [Fact]
        public void ProcessBOMForParts_ScalesChildrenByTheirParentsAndCombinesCodes()
        {
            MultilevelBom top = Bom(2, Part("P1", 1));
            MultilevelBom child = Bom(3, Part("P2", 4), Part("P1", 0.5));
            child.Add(Bom(5, Part("P3", 1)));
            top.Add(child);
            var list = new MultilevelBomList { top };

            var parts = new Dictionary<string, double>();
            // Parts with the same code at different levels add into one entry. Each part is scaled
            // by the Values of the assemblies above its own, not by its own assembly's Value. So
            // P3 comes to 1 x 3 x 2 = 6, and the 5 of its own assembly does not enter.
            CostingFunctions.ProcessBOMForParts(list, 10, ref parts);

            Assert.Equal(2, parts["P1"]);   // 1 at the top, 0.5 x 2 in the child
            Assert.Equal(8, parts["P2"]);   // 4 x 2
            Assert.Equal(6, parts["P3"]);   // 1 x 3 x 2
        }

        [Fact]
        public void GetFlatBOM_FlattensDepthFirstByWindowAndEmptiesTheSource()
        {
            // Only the top assembly is marked as a window and carries the window's ID in
            // ReferenceID. The flat list is keyed by that Guid, so the text has to parse back to
            // the same value.
            Guid window = Guid.NewGuid();
            MultilevelBom top = Bom(1);
            top.BomAssemblyType = BomAssemblyTypes.Window;
            top.ReferenceID = window.ToString();
            MultilevelBom child = Bom(1);
            MultilevelBom grandChild = Bom(1);
            child.Add(grandChild);
            top.Add(child);
            var boms = new ZALDETIAArrayList { top };

            MultiLevelBOMFlatList flat = CostingFunctions.GetFlatBOM(boms);

            MultiLevelBOMFlat windowBom = flat[window];
            Assert.Equal(window, windowBom.WindowID);
            // The order is depth-first with each parent before its child. All three assemblies
            // land under the one window, even though only the top carries its ID.
            Assert.Equal(new[] { top, child, grandChild }, windowBom.MultilevelBoms.ConvertAll(b => b.Bom));
            // Flattening moves the children out of their parents, so the source tree is left empty
            // after the call.
            Assert.Empty(top);
        }

        [Fact]
        public void GetCostFromPartInstruction_MultipliesTheVendorCost()
        {
            MultilevelBomPart part = Part("GL1", 1);
            part.Instructions.Add(new MultilevelBomInstruction("Pieces", 250));
            part.Instructions.Add(new MultilevelBomInstruction("Color", "White"));
            // PartInfo wraps the assembly, the part and a quantity of 3, which Value reports back.
            var info = new PartInfo(Bom(1, part), part, 3);

            Assert.Equal(3, info.Value);
            // The cost is the instruction's number times the vendor cost, 250 x 0.10 = 25, and the
            // quantity of 3 is not applied. An instruction whose value is not a number, or one the
            // part lacks, gives null rather than zero.
            Assert.Equal(25m, info.GetCostFromPartInstruction("Pieces", 0.10m));
            Assert.Null(info.GetCostFromPartInstruction("Color", 0.10m));
            Assert.Null(info.GetCostFromPartInstruction("Length", 0.10m));
        }

        [Fact]
        public void PartCost_BinaryRoundTrip()
        {
            // Each field set here is checked after loading, so a field left out of either the
            // writer or the reader fails one of the checks.
            var cost = new PartCost { PartCode = "A-1", Description = "Sash lock", UOM = "EA", PartQuantity = 3.5m, OrderCost = 1.25m, CurrentCost = 1.40m };
            var loaded = new PartCost();
            loaded.LoadBinarySerialization(cost.GetBinarySerialization());

            Assert.Equal("A-1", loaded.PartCode);
            Assert.Equal("Sash lock", loaded.Description);
            Assert.Equal("EA", loaded.UOM);
            Assert.Equal(3.5m, loaded.PartQuantity);
            Assert.Equal(1.25m, loaded.OrderCost);
            Assert.Equal(1.40m, loaded.CurrentCost);
        }

        [Fact]
        public void ModGroup_SplitsTheGroupDiscountByListPrice()
        {
            var mods = new clsNameValueVisibleList
            {
                new clsNameValueVisible("Base", "100", true, false, false) { Grouper = "G" },
                new clsNameValueVisible("Grid", "300", true, false, false) { Grouper = "G" }
            };
            var discounts = new clsNameValueVisibleList { new clsNameValueVisible("Dealer", "40", true, false, false) { Grouper = "G" } };

            // Both mods and the discount share Grouper G, so all of them land in one group.
            // ListPrice is 100 + 300 = 400, and the discount of 40 gives DiscountPercent = 40 /
            // 400 = 0.1. The discount is spread by list price, so the 300 mod takes 300 x 0.1 =
            // 30.
            var group = new ModGroup("G", mods, discounts);
            Assert.Equal(400, group.ListPrice);
            Assert.Equal(0.1, group.DiscountPercent, 10);
            Assert.Equal(30, group.GetDiscountAmount(mods[1]), 10);

            // Setting the percent writes back into the discount: its amount becomes 400 x 0.2 = 80
            // and it is marked Override. The 100 mod's dealer price becomes 100 - 100 x 0.2 = 80.
            group.DiscountPercent = 0.2;
            Assert.Equal(80, discounts.TotalAmount, 10);
            Assert.Equal(80, group.GetDealerPrice(mods[0]), 10);
            Assert.True(discounts[0].Override);
        }

        [Fact]
        public void ModGroupSplit_PutsDiscountsWithTheirGroupsModsAndKeepsTheWholePriceOverrideOut()
        {
            // As the invoice creators (BaseInvoiceCreator, ElnoDex) split a line's price mods and discounts.
            var mods = new clsNameValueVisibleList { new clsNameValueVisible("Base", "100", true) { Grouper = "G" } };
            // This discount has no Grouper, and it is the one Split hands back as the whole-price
            // override instead of placing it in a group.
            var overridden = new clsNameValueVisible("Whole", "5", true, false, true);
            var discounts = new clsNameValueVisibleList
            {
                new clsNameValueVisible("Dealer", "20", true) { Grouper = "G" },
                new clsNameValueVisible("Freight", "10", true) { Grouper = "F" },
                overridden
            };

            // Split keys the groups by Grouper in the order the groups first appear. It returns
            // the override through the out parameter and leaves the discount list at three
            // entries. G's 20 falls wholly on its one mod, and F has a discount but no price mod.
            Dictionary<string, ModGroup> groups = ModGroup.Split(mods, discounts, out clsNameValueVisible whole);

            Assert.Same(overridden, whole);
            Assert.Equal(3, discounts.Count);
            Assert.Equal(new[] { "G", "F" }, groups.Keys);
            Assert.Equal(20, groups["G"].GetDiscountAmount(mods[0]), 10);
            Assert.True(groups["F"].HasNoPriceMod);
        }
    }
}
