/*
 * Tests Part's price calculation and its conversion to the ProgrammingPoints part. The tests cover
 * how the pricing unit source decides whether the cut length multiplies the per-unit price, and
 * when CustomPartCost replaces the computed price. They also cover how the parent tree nodes
 * become question and answer pairs.
 */
using System.Collections.Generic;
using TormeVex;
using Xunit;

namespace ZALDETIA.PartsConfigurator.Tests
{
    public class PartTests
    {
        [Fact]
        public void CutPricedPartScalesUnitPriceByLength()
        {
            // The track point maintenance's paste stores "Cut Length Unit" (PartCutUnitOfMeasure) as 2 and "Resell Unit" as 1.
            Part part = new Part(0) { AllowsCutLength = true, ListPriceAdder = 5, ListPricePerUnit = 2.5f, CutLength = 12 };
            part.PricingUnitOfMeasureSource = (PartUnitOfMeasureSource)2;
            // 5 + 2.5 × 12 = 35: the per-unit price is multiplied by the cut length, then the
            // adder is added.
            Assert.Equal(35f, part.CalculateListPrice());
            Assert.True(part.StandardListPriceDependsOnCutLength);

            part.PricingUnitOfMeasureSource = (PartUnitOfMeasureSource)1;
            // Priced by the other source, the per-unit price is taken once: 5 + 2.5 = 7.5. The
            // price then no longer depends on the cut length.
            Assert.Equal(7.5f, part.CalculateListPrice());
            Assert.False(part.StandardListPriceDependsOnCutLength);
        }

        [Fact]
        public void CustomCostCountsOnlyForCustomAndNonStockParts()
        {
            Part part = new Part(0) { ListPriceAdder = 1, ListPricePerUnit = 2, CustomPartCost = 9 };
            // With the default part type, the custom cost is ignored: 1 + 2 = 3.
            Assert.Equal(3f, part.CalculateListPrice());

            part.PartType = PartType.NonStock;
            Assert.Equal(9f, part.CalculateListPrice());

            part.PartType = PartType.Custom;
            part.CustomPartCost = null;
            // A custom part without a custom cost has no price at all, rather than falling back to
            // the computed 3.
            Assert.Null(part.CalculateListPrice());
        }

        [Fact]
        public void ProgrammingPointsPartPairsEachQuestionWithTheNextLabel()
        {
            Part part = new Part(0) { PartNumber = "P-1", PartType = PartType.NonStock, ListPriceAdder = 4 };
            part.ParentTreeNodes = new List<PartTreeNode>
            {
                new PartTreeNode { Label = "Root", QuestionName = "Brand" },
                new PartTreeNode { Label = "Acme", QuestionName = "" },
                new PartTreeNode { Label = "Frames", QuestionName = "Brand" },
                new PartTreeNode { Label = "Oak" },
            };

            WeltaRia.ProgrammingPoints.PartConfiguratorPart ppPart = Part.GetProgrammingPointsPart(part, new ClientInfo());

            // Each node's QuestionName is paired with the label of the node after it: Root's
            // "Brand" gives Acme. The empty question on Acme adds nothing, and the second "Brand"
            // does not replace the first, so one entry remains.
            Assert.Equal(new Dictionary<string, string> { { "Brand", "Acme" } }, ppPart.ParentTreeNodes);
            Assert.Equal(WeltaRia.ProgrammingPoints.PartConfiguratorPartType.NonStock, ppPart.PartType);
            Assert.Equal(4f, ppPart.ListPrice);
            Assert.Equal(PartType.NonStock, PartTypeUtils.PartConfiguratorPartTypeToPartType(ppPart.PartType));
        }
    }
}
