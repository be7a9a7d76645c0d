using System;
using System.Collections.Generic;

using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.CallOldParadigm.Tests
{
    public class PreEditLineItemMasterTests
    {
        private static clsLineItemMaster Line(out clsLineItem unit, out clsLineItem service)
        {
            clsLineItemMaster line = new clsLineItemMaster { Number = 4 };
            unit = new clsLineItem { Number = 1, DealerPrice = 250, OverrideDealerPrice = true, CustomerPrice = 400, OverrideCustomerPrice = true };
            service = new clsLineItem { Number = 2, ConfiguratorType = ConfiguratorTypes.ServiceOrder };
            line.LineItems.Add(unit);
            line.LineItems.Add(service);
            return line;
        }

        [Fact]
        public void CancelledEditPutsOverriddenPricesAndServiceLinesBackOnTheOriginal()
        {
            clsLineItem unit, service;
            clsLineItemMaster line = Line(out unit, out service);

            PreEditLineItemMaster preEdit = new PreEditLineItemMaster(line, false, false);

            Assert.Equal(new[] { unit }, line.LineItems);
            Assert.False(unit.OverrideDealerPrice);
            Assert.False(unit.OverrideCustomerPrice);

            unit.DealerPrice = 180;
            unit.CustomerPrice = 300;
            preEdit.RestoreOnCancelEdit();

            Assert.Equal(new[] { unit, service }, line.LineItems);
            Assert.True(unit.OverrideDealerPrice);
            Assert.Equal(250, unit.DealerPrice);
            Assert.True(unit.OverrideCustomerPrice);
            Assert.Equal(400, unit.CustomerPrice);
        }

        [Fact]
        public void ALineWhoseUnitHasASubLineIsCopiedBeforeItsPricesAreRemoved()
        {
            clsLineItem unit, service;
            clsLineItemMaster line = Line(out unit, out service);
            clsLineItem subLine = new clsLineItem { Number = 1 };
            unit.LineItems.Add(subLine);

            // The copy kept for a cancel gave the unit's copy the unit's own sub-line list and added to it while reading it.
            PreEditLineItemMaster preEdit = new PreEditLineItemMaster(line, false, false);
            preEdit.RestoreOnCancelEdit();

            Assert.Equal(new[] { subLine }, unit.LineItems);
            Assert.Equal(250, unit.DealerPrice);
        }

        [Fact]
        public void KeptPricesStayWhileTheOtherOverrideIsRemovedAndRestored()
        {
            clsLineItem unit, service;
            clsLineItemMaster line = Line(out unit, out service);

            PreEditLineItemMaster preEdit = new PreEditLineItemMaster(line, true, false);

            Assert.True(unit.OverrideDealerPrice);
            Assert.False(unit.OverrideCustomerPrice);
            Assert.True(preEdit.OverriddenCustomerPricesRemoved);
            Assert.False(preEdit.OverriddenDealerPricesRemoved);

            unit.DealerPrice = 260;
            preEdit.RestoreOnCancelEdit();

            Assert.Equal(260, unit.DealerPrice);
            Assert.True(unit.OverrideCustomerPrice);
        }

        [Fact]
        public void AcceptedEditGivesTheUpdatedLineCopiesOfTheServiceLines()
        {
            clsLineItem unit, service;
            clsLineItemMaster line = Line(out unit, out service);
            PreEditLineItemMaster preEdit = new PreEditLineItemMaster(line, true, true);
            clsLineItemMaster updated = new clsLineItemMaster { Number = 4 };
            updated.LineItems.Add(new clsLineItem { Number = 1 });

            preEdit.RestoreOnAcceptEdit(updated);

            Assert.Equal(new[] { unit, service }, line.LineItems);
            Assert.Equal(2, updated.LineItems.Count);
            clsLineItem copy = updated.LineItems[1];
            Assert.NotSame(service, copy);
            Assert.NotEqual(service.LineItemID, copy.LineItemID);
            Assert.Equal(ConfiguratorTypes.ServiceOrder, copy.ConfiguratorType);
        }

        [Fact]
        public void LineWithoutOverriddenPricesTakesNoCopy()
        {
            clsLineItemMaster line = new clsLineItemMaster();
            line.LineItems.Add(new clsLineItem { DealerPrice = 90 });

            PreEditLineItemMaster preEdit = new PreEditLineItemMaster(line, false, false);
            preEdit.RestoreOnCancelEdit();

            Assert.Null(preEdit.ClonedOriginalLIM);
            Assert.False(preEdit.OverriddenDealerPricesRemoved);
            Assert.Single(line.LineItems);
        }
    }
}
