using System;
using System.Collections;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;

namespace ZALDETIA.HelperClasses
{
    /// <summary>What EditItemShared does to a line: create, delete, cancel and requantify it.</summary>
    public static class LineItemMasterHelper
    {
        /// <summary>The empty line a new line of the quote starts from, numbered after its last.</summary>
        public static clsLineItemMaster CreateLIMObjectForNewLine(clsQuotation quote, bool calledFromPurchaseView, clsApplicationObject appObject)
        {
            return new clsLineItemMaster(quote.NextLineItemMasterNumber);
        }

        /// <summary>A line whose ID is among the IDs in use (the source quote's) gets new IDs, its line items too; the new ID joins them.</summary>
        public static void GenerateNewLineItemIDs(clsLineItemMaster line, System.Collections.Generic.List<Guid> idsInUse)
        {
            if (!idsInUse.Contains(line.LineItemMasterID))
                return;
            line.LineItemMasterID = Guid.NewGuid();
            idsInUse.Add(line.LineItemMasterID);
            foreach (clsLineItem item in line.GetAllLineItems())
                item.LineItemID = Guid.NewGuid();
        }

        /// <summary>A service line another organization (the manufacturer, for a dealer) added.</summary>
        public static bool IsServiceLineFromAnotherOrganization(clsLineItemMaster line, clsApplicationObject appObject)
        {
            return line.LineItems.Count > 0 && line.LineItems[0].ConfiguratorType == ConfiguratorTypes.ServiceOrder && line.CreatedByInternalUser != appObject.User.Manufacturer;
        }

        public static bool IsChargeLineFromAnotherOrganization(clsLineItemMaster line, clsApplicationObject appObject)
        {
            return line.LineItems.Count > 0 && line.LineItems[0].ConfiguratorType == ConfiguratorTypes.ChargeLine && line.CreatedByInternalUser != appObject.User.Manufacturer;
        }

        /// <summary>Removes the line from the quote (listed for the save's deletion), renumbering the rest when asked.</summary>
        public static void DeleteItemGuts(clsQuotation quote, clsLineItemMaster line, bool suppressUI, bool resetNumbers)
        {
            quote.LineItemMasters.FindAll(master => master.LineItemMasterID == line.LineItemMasterID).ForEach(quote.DeleteLineItemMaster);
            if (resetNumbers)
                quote.ResetLineItemMasterNumber();
        }

        public static string GetCancelConfirmationPrompt(clsLineItemMaster line, clsApplicationObject appObject, bool cancel, out string caption)
        {
            caption = cancel ? "Cancel Line" : "Reactivate Line";
            return string.Format(cancel ? "Cancel line {0}?" : "Reactivate line {0}?", line.Number);
        }

        /// <summary>Sets the line items' cancel status; a reactivated line is active again. Past the line's last revision date only a user with CanChangeOrderAfterLRD may (as EditItemShared's quantity change).</summary>
        public static bool SetLineCancelledStatus(SetLineCanceledParams parameters)
        {
            if (parameters.LIM.EarliestLastRevisionDate != DateTime.MinValue && parameters.LIM.EarliestLastRevisionDate < DateTime.Today && !parameters.AppObject.User.ValidateSecurity("CanChangeOrderAfterLRD"))
            {
                parameters.FailureMessage = "This line is past LRD so it cannot be canceled.";
                return false;
            }
            CanceledStatus status = parameters.CancelledStatus == CanceledStatus.Canceled ? CanceledStatus.Canceled : CanceledStatus.Active;
            foreach (clsLineItem line in parameters.LIM.GetAllLineItems())
                line.Canceled = status;
            return true;
        }

        /// <summary>Sets the quantity of one line item, or of the line with its line items at their multipliers; their extended prices follow it.</summary>
        public static void SetLineItemMasterQuantity(clsLineItemMaster line, clsLineItem lineItem, float quantity, clsApplicationObject appObject, clsQuotation quote, AProgrammingPoints programmingPoints)
        {
            if (lineItem != null)
            {
                SetQuantity(lineItem, quantity);
                return;
            }
            line.Quantity = quantity;
            foreach (clsLineItem item in line.LineItems)
                SetQuantity(item, item.Multiplier != 0 ? quantity * item.Multiplier : quantity);
        }

        // The extended prices are the unit prices times the quantity (the quote's totals add them up).
        private static void SetQuantity(clsLineItem item, float quantity)
        {
            item.Quantity = quantity;
            item.DealerExtendedPrice = item.DealerPrice * quantity;
            item.CustomerExtendedPrice = item.CustomerPrice * quantity;
        }

        /// <summary>Reprices a line the configurator requantified; true when its quantity changed.</summary>
        public static bool AfterConfiguratorQtyUpdate(clsQuotation quote, clsApplicationObject appObject, clsLineItemMaster line, clsLineItem lineItem, AProgrammingPoints programmingPoints, float customerDiscount, float originalQuantity)
        {
            quote.EditLineItemMaster(line);
            if (PricingHelper.CanUpdateQuoteDiscount(customerDiscount, quote, appObject))
                TormeVex.NameValue.Pricing.UpdatePricing(line, customerDiscount, appObject.AppConfig.DiscountUserEnteredParts);
            return (lineItem != null ? lineItem.Quantity : line.Quantity) != originalQuantity;
        }

        /// <summary>Has the configurator apply the new quantity to the line.</summary>
        public static bool RunConfiguratorForLineItemMasterQuantityChange(clsQuotation quote, ref clsLineItemMaster line, clsApplicationObject appObject, AProgrammingPoints programmingPoints,
            float quantity, ConfiguratorStruct configurator, object parentConfigurator, object parentWindow, WebConfiguratorContext context, out string errorMessage)
        {
            errorMessage = string.Empty;
            var configurator2 = new CallConfigurator(configurator, appObject, programmingPoints, quote, new Hashtable { { configurator.ConfiguratorID, configurator } });
            return configurator2.ApplyQuantityChange(ref line, quantity, ref errorMessage);
        }
    }

    /// <summary>What a line's cancel status change is given and hands back.</summary>
    public class SetLineCanceledParams
    {
        public clsQuotation Quote { get; set; }
        public clsLineItemMaster LIM { get; set; }
        public CanceledStatus CancelledStatus { get; set; }
        public bool SuppressUI { get; set; }
        public bool HardDeleted { get; set; }
        public bool CustomerCancel { get; set; }
        public clsApplicationObject AppObject { get; set; }
        public bool ShowCancelFee { get; set; }
        public clsLineItemMaster CanceledFeeLIM { get; set; }
        public bool SecondMeasure { get; set; }
        public AProgrammingPoints ProgrammingPoints { get; set; }
        public string FailureMessage { get; set; }
    }
}
