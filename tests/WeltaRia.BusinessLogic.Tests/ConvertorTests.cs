/*
 * Checks Convertor's two ways of turning a window group into a line item master: for a new line
 * and for an edited one. TestGroup is a minimal window group whose serialization is a short tag
 * carrying the PK version it is asked for, so the result shows which version the convertor chose.
 * Unit makes a mulled unit whose common part carries a description, a one-letter product code, the
 * special flag and price modifiers. Group gathers units at quantity 3, and Versions maps brand 0
 * to PK version 7. Both tests pass the text Special and the number 5 among the later arguments.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.Data;
using WeltaRia.WebServicesCommon;
using Xunit;

namespace WeltaRia.BusinessLogic.Tests
{
    public class ConvertorTests
    {
        private class TestGroup : AWindowGroup
        {
            public override ArrayList GetPrimeContainers() { return new ArrayList(); }
            public override string GetSerialization(bool LookAtWrapUnitSeparately, bool RecalculateGrouping, int PKVersion, PKSerializationParams SerParams)
            {
                // The tag echoes PKVersion, so with version 7 from Versions the line's
                // UnitConfiguration reads as a windowgroup tag with pk 7.
                return "<windowgroup pk=\"" + PKVersion + "\" />";
            }
        }

        private class TestCommon : AVSACommon { }

        private static AMullWindowGroup Unit(string description, bool special, params float[] priceModifiers)
        {
            // The product code is the description's first letter, so an empty description would
            // throw in Substring.
            var common = new TestCommon { ShortDescription = description, ProductCode = description.Substring(0, 1), CustomProcess = special };
            foreach (float modifier in priceModifiers)
                common.PricingModifiers.Add(new clsNameValueVisible("mod", modifier.ToString(System.Globalization.CultureInfo.InvariantCulture), true));
            return new AMullWindowGroup { ID = Guid.NewGuid(), CommonDLL = common };
        }

        private static TestGroup Group(params AMullWindowGroup[] units)
        {
            // Quantity 3 is the value the new line's Quantity is expected to copy.
            var group = new TestGroup { DataAccess = new LocalDataAccess(), Quantity = 3 };
            group.mullWindowGroups.AddRange(units);
            return group;
        }

        private static ConfiguratorVersionInfo Versions()
        {
            // Brand 0 maps to PK version 7, which the new line is expected to record as
            // PKVersionNumber and hand to GetSerialization.
            return new ConfiguratorVersionInfo { ConfiguratorID = Guid.NewGuid(), BrandPKVersions = new Dictionary<int, int> { { 0, 7 } } };
        }

        /// <summary>A finished new line takes the shell's ID and number, the group's text at the brand's PK version, and one item per mulled unit numbered on from the next minor number and priced from its modifiers.</summary>
        [Fact]
        public void NewLineHasOneItemPerMulledUnit()
        {
            var shell = new clsLineItemMaster(40) { Room = "Kitchen" };
            var group = Group(Unit("Casement", false, 100f, 25.5f), Unit("Picture", true, 80f));

            // The 5 passed here is where item numbering is expected to begin, giving 5 and 6 for
            // the two units; the text Special is expected to lead the line's description.
            var line = new Convertor(false, null, true).ConvertWGToLIMForNewLine(shell, group, ConfigurationStatus.Configured, null, false, false, false,
                Versions(), null, "Special", 5, InitialConfigurationMethods.ProductSelection, false);

            Assert.Equal(new object[] { shell.LineItemMasterID, 40, 3f, "<windowgroup pk=\"7\" />", 7 },
                new object[] { line.LineItemMasterID, line.Number, line.Quantity, line.UnitConfiguration, line.PKVersionNumber });
            Assert.Equal(new[] { 5, 6 }, line.LineItems.ConvertAll(i => i.Number));
            // The first unit's modifiers, 100 and 25.5, add up to the expected dealer price of
            // 125.5.
            Assert.Equal(125.5, line.LineItems[0].DealerPrice);
            // Each item is expected to carry the status passed to the conversion.
            Assert.Equal(ConfigurationStatus.Configured, line.LineItems[1].ConfigurationStatus);
            // The expected description is Special followed by the units' short descriptions,
            // joined by a comma and a space.
            Assert.Equal("Special Casement, Picture", line.Description);
        }

        /// <summary>An edited line's items keep their numbers, and an overridden dealer price stays when asked to keep it.</summary>
        [Fact]
        public void EditedLineKeepsNumbersAndOverriddenPrices()
        {
            var unit = Unit("Casement", false, 100f);
            var old = new clsLineItemMaster(40);
            // The old item shares the unit's ID and holds number 12 and an overridden price of 90,
            // against the unit's modifier of 100.
            old.LineItems.Add(new clsLineItem { LineItemID = unit.ID, Number = 12, OverrideDealerPrice = true, DealerPrice = 90 });

            // With these arguments the item is expected to keep 12 instead of being renumbered
            // from 5, and to keep 90 instead of being repriced to 100.
            var line = new Convertor(false, null, true).ConvertWGToLIMForEditLine(old, Group(unit), ConfigurationStatus.Configured, null, true, false,
                Versions(), null, "Special", 5, InitialConfigurationMethods.ProductSelection, null);

            Assert.Equal(new object[] { 12, 90.0, true }, new object[] { line.LineItems[0].Number, line.LineItems[0].DealerPrice, line.LineItems[0].OverrideDealerPrice });
        }
    }
}
