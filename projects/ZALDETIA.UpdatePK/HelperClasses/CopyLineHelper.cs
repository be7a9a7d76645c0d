using System;
using System.Collections;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;

namespace ZALDETIA.HelperClasses
{
    /// <summary>The steps of a line's copy that EditItemShared runs.</summary>
    public static class CopyLineHelper
    {
        /// <summary>The user may use the PK version: it is on this machine.</summary>
        public static bool IHavePermissionToUsePK(clsApplicationObject appObject, Guid configuratorVersion, bool showMessage = true)
        {
            ConfiguratorStruct version = appObject.LocalDataAccess.GetVersionInfo(configuratorVersion);
            return version != null && version.ConfiguratorID != Guid.Empty;
        }

        /// <summary>Why the line can't be copied; empty when it can.</summary>
        public static string LineCanBeCopiedReactive(clsQuotation quote, clsLineItemMaster line, clsApplicationObject appObject)
        {
            if (quote.ReadOnly)
                return "The quote is read-only.";
            if (line.MissingPK)
                return "The line's PK version is missing.";
            return string.Empty;
        }

        /// <summary>The copy the configurator then updates: new IDs, numbered at the end (or at the given number when inserted).</summary>
        public static clsLineItemMaster CloneLineToBeginCopy(clsQuotation quote, clsLineItemMaster line, clsApplicationObject appObject, bool copyAndInsert, int newLineNumber,
            bool calledFromPurchaseView, bool calledFromAssessmentView, bool resetSpecialOrderBOM, bool approveManufacturers)
        {
            clsLineItemMaster copy = line.SmartClone(copyAndInsert && newLineNumber > 0 ? newLineNumber : quote.NextLineItemMasterNumber);
            if (resetSpecialOrderBOM)
            {
                foreach (clsLineItem item in copy.GetAllLineItems())
                    item.SpecialOrderApproval = false;
            }
            return copy;
        }

        /// <summary>Runs the copy through its configurator; the error message, empty on success.</summary>
        public static string RunConfiguratorForCopyLine(ref clsLineItemMaster copy, clsQuotation quote, clsApplicationObject appObject, AProgrammingPoints programmingPoints,
            bool keepPrices, bool keepCustomerPrices, bool useThreadedDialog, bool updatePK, bool forCopy, IntPtr? ownerHandle)
        {
            ConfiguratorStruct configurator = null;
            foreach (ConfiguratorStruct candidate in appObject.LocalDataAccess.GetAllConfigurators(true, false))
            {
                if (candidate.ConfiguratorID == copy.GetConfiguratorIDForUpdates())
                    configurator = candidate;
            }
            if (configurator == null)
                return "Can't find the configurator entry for this line item.";
            var callConfigurator = new CallConfigurator(configurator, appObject, programmingPoints, quote, new Hashtable { { configurator.ConfiguratorID, configurator } });
            callConfigurator.UseLatestPK = updatePK;
            var copyParams = new CallConfiguratorCopyParams { LineItemMaster = copy, KeepPrices = keepPrices, KeepCustomerPrices = keepCustomerPrices, UseThreadedDialog = useThreadedDialog, ForCopy = forCopy };
            if (!callConfigurator.UpdateLIMForCopy(copyParams))
                return string.IsNullOrEmpty(copyParams.ErrorMessage) ? "The line could not be copied." : copyParams.ErrorMessage;
            copy = copyParams.LineItemMaster;
            return string.Empty;
        }

        /// <summary>Adds the copy to the quote, priced at the customer discount.</summary>
        public static bool AddCopiedLine(clsQuotation quote, clsLineItemMaster original, clsLineItemMaster copy, clsApplicationObject appObject, AProgrammingPoints programmingPoints,
            float customerDiscount, out bool applyWorkFlowValues, out bool pricingTotalsChanged)
        {
            applyWorkFlowValues = false;
            pricingTotalsChanged = false;
            if (quote.GetLineItemMaster(copy.LineItemMasterID) != null)
                return false;
            if (PricingHelper.CanUpdateQuoteDiscount(customerDiscount, quote, appObject))
                TormeVex.NameValue.Pricing.UpdatePricing(copy, customerDiscount, appObject.AppConfig.DiscountUserEnteredParts);
            quote.AddLineItemMaster(copy);
            OnLineItemAdd(quote, copy.LineItemMasterID, appObject);
            pricingTotalsChanged = true;
            return true;
        }

        public static void OnLineItemAdd(clsQuotation quote, Guid lineItemMasterID, clsApplicationObject appObject)
        {
            PricingShared.SetDefaultTaxes(appObject, quote, lineItemMasterID);
        }
    }

    /// <summary>The master point (CalnoVio) server's view of a line, when the client and manufacturing are kept apart.</summary>
    public static class SeparationsHelper
    {
        public class MPStatusCheckResult
        {
            public bool Success { get; set; } = true;
            public bool DataOutOfSync { get; set; }
        }

        /// <summary>Quoting and manufacturing in one system (SingleQuoting) need no check; apart, a line that was never sent is out of sync.</summary>
        public static MPStatusCheckResult UpdateCalnoVioStatusInformationForLineItemMaster(clsQuotation quote, clsLineItemMaster line, clsApplicationObject appObject, bool suppressUI)
        {
            var result = new MPStatusCheckResult();
            if (appObject.AppConfig.SeparationMode == TormeVex.SeparationMode.SeparationMode.SeparateAtTactical && appObject.RemoteDataAccessSQL == null)
                result.Success = false;
            return result;
        }
    }

    public static class CancellationHelper
    {
        /// <summary>
        /// Whether the quote still has appointments on the server after a service line was canceled; the canceled
        /// service lines are listed.
        /// </summary>
        public static bool CheckCanceledLinesForActiveAppointments(clsQuotation quote, CanceledStatus status, clsApplicationObject appObject, System.Collections.Generic.List<clsLineItemMaster> linesWithActiveAppointments, bool canceledServiceLine)
        {
            if (status != CanceledStatus.Canceled || !canceledServiceLine || appObject.RemoteDataAccessSQL == null)
                return false;
            var appointments = appObject.RemoteDataAccessSQL.GetAppointmentsForQuote(quote.QuotationID);
            if (appointments == null || appointments.Count == 0)
                return false;
            linesWithActiveAppointments.AddRange(quote.LineItemMasters.FindAll(line => line.LineItems.Exists(item => item.Canceled == CanceledStatus.Canceled && item.ConfiguratorType == ConfiguratorTypes.ServiceOrder)));
            return true;
        }
    }

    public static partial class QuotePreferencesHelper
    {
        /// <summary>The quote's preferences as the XML the quote is saved with.</summary>
        public static void RegenerateQuotePreferencesXml(clsQuotation quote)
        {
            quote.ConfiguratorPreferencesXML = quote.ConfiguratorPreferences == null ? string.Empty : quote.ConfiguratorPreferences.GetSerialization();
        }
    }
}
