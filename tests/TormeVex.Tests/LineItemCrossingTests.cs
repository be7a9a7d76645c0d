using TormeVex.NameValue;
using TormeVex.Quotation;
using Xunit;

namespace TormeVex.Tests
{
    public class LineItemCrossingTests
    {
        [Fact]
        public void ALineBackFromTheConfiguratorKeepsItsPricesModifiersDiscountsAndBOM()
        {
            clsLineItem line = new clsLineItem();
            line.PricingModifiers.Add(new clsNameValueVisible("Base Price", "120", true) { ModOverrideType = PriceModOverrideType.ManualOverride });
            line.Discounts.Add(new clsNameValueVisible("Spring", "-12", false));
            line.DealerPrice = 100.5;
            line.BOMXML = "<BOM />";

            // As ZALDETIA.CallOldParadigm's UpdateLineItem takes the line back from the configurator's domain: a new line loaded from its serialization.
            clsLineItem back = new clsLineItem();
            back.LoadSerialization(line.GetSerialization());

            clsNameValueVisible mod = Assert.Single(back.PricingModifiers);
            Assert.Equal(("Base Price", "120", PriceModOverrideType.ManualOverride), (mod.Name, mod.Value, mod.ModOverrideType));
            clsNameValueVisible discount = Assert.Single(back.Discounts);
            Assert.Equal(("Spring", "-12", false), (discount.Name, discount.Value, discount.Visible));
            Assert.Empty(back.PricingModifiersCustomer);
            Assert.Empty(back.CostMods);
            Assert.Equal((100.5, "<BOM />"), (back.DealerPrice, back.BOMXML));
        }

        [Fact]
        public void AConfiguratorSwitchKeepsTheTypeItAsksForOnItsWayBack()
        {
            // WeltaRia.Client asks for another configurator by clearing the line's ConfiguratorID and setting its first
            // line item's ConfiguratorType; ZALDETIA.CallOldParadigm's DoSwitchConfigurators reads that type from the lines its
            // configurator parameters bring back from the configurator's domain.
            clsLineItemMaster line = new clsLineItemMaster();
            line.AddLineItem(new clsLineItem { ConfiguratorType = ConfiguratorTypes.Catalog });
            var back = new ConfiguratorLineItemMasterParams();
            back.LoadSerialization(new ConfiguratorLineItemMasterParams { LineItemMasterList = new LineItemMasterList { line } }.GetSerialization());

            Assert.Equal(ConfiguratorTypes.Catalog, back.LineItemMasterList[0].LineItems[0].ConfiguratorType);
        }

        [Fact]
        public void ALineItemBackFromItsUnitConfiguratorKeepsWhatTheConfiguratorMadeIt()
        {
            // ZALDETIA.CallOldParadigm's UpdateLI replaces the line item with the one its unit configurator hands back; the next
            // update finds its configurator by the item's ConfiguratorID, and ZALDETIA.UpdatePK tells a special order unit
            // by its flag. The configurator sets them with the product and category codes (WeltaRia.BusinessLogic).
            var line = new clsLineItem { ConfiguratorID = System.Guid.NewGuid(), SpecialOrderUnit = true, ProductCode = "DH-3624", CategoryCode = "DH" };
            clsLineItem back = new clsLineItem();
            back.LoadSerialization(line.GetSerialization());

            Assert.Equal((line.ConfiguratorID, true, "DH-3624", "DH"), (back.ConfiguratorID, back.SpecialOrderUnit, back.ProductCode, back.CategoryCode));
        }
    }
}
