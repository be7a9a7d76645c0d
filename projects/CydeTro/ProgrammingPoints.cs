/*
 * Hooks the quoting application's events (open, new, copy, alternate, save, order, close and line
 * edits) to enforce ordering rules, keep header fields current, work out shipping branch, address
 * and method, and apply account discounts to a quote. Per-quote state lives in QuoteData, keyed by
 * QuotationID. The prompts in BeforeQuoteSave and BeforeQuoteOrder put pending header values
 * there, and BeforeQuoteSaveEvent writes them into the header XML and clears them.
 * AfterLaunchBraberen has to run first, because it sets AppObject, the environment, the branch
 * list, the encrypted settings and the temp data file that open, new and save update later. Header
 * edits follow one pattern: parse with GetQuoteHeaderXML, change the XmlDocument, write it back
 * through GetQuoteHeaderXMLToString, and set QuoteHeaderFieldsChanged. The SavingQuote and
 * IsSendIn flags tie the save sequence together, so per-quote data survives a save and the
 * ordered-quote checks are skipped for the save that follows an order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using System.Xml.Linq;
using WeltaRia.WebCommon;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.NameValue;
using System.ServiceModel;
using System.IO;
using System.Net;
using EnumHelpers = VelveRel.EnumHelpers;


namespace CydeTro
{
    /// <summary>
    /// One instance serves every quote opened in the session. Only QuoteData and LineItemShipDates
    /// hold per-quote or per-line entries; every other field is shared session state that startup
    /// sets once.
    /// </summary>
    public class ProgrammingPoints : AProgrammingPoints
    {
        /// <summary>
        /// This is a field rather than a const because CreateMilenixTempFilePath adds the
        /// environment prefix to it in place the first time it runs, and later calls see the
        /// prefixed name.
        /// </summary>
        private string MilenixTempDataFileName = "MilenixDataTemp.xml.enc";
        /// <summary>
        /// The name is relative, so File.Exists and Decrypt in LoadMilenixSettings resolve it
        /// against the process's current directory, not the add-in's folder.
        /// </summary>
        private const string sConfigENC = "MilenixSettings.config.enc";
        /// <summary>
        /// Stays null unless LoadMilenixSettings finds a Live or Test connection setting.
        /// GetUserBranch and Prompt_HiddenLines both skip their database calls while it is null.
        /// </summary>
        private string sConnectionStringMilenix = null;
        /// <summary>
        /// Category4 marker for express. In QuoteQualifiesForExpress, at least one collected
        /// Category4 must contain it for the quote to qualify.
        /// </summary>
        private const string Cat4ExpressDefault = "EXPDFLT";
        /// <summary>
        /// Category4 marker that QuoteQualifiesForExpress tolerates on a line but that cannot
        /// qualify a quote for express on its own.
        /// </summary>
        private const string Cat4HideShip = "HIDESHIP";
        private const string ExpressDefaultClientGroup = "TESTGROUP";
        /// <summary>
        /// Method name matched case-insensitively. It is the second choice when a qualifying quote
        /// moves to express, and it is the mapping for a REGULAR answer on the express line.
        /// </summary>
        private const string ExpressDefaultShippingMethod = "Express - Regular";
        private const string OrderLooseDefaultShippingMethodNoteType = "Order Loose Default Shipping Method";

        private bool IsSendIn = false;
        /// <summary>
        /// Full temp path, set by BuildMilenixDataFile at launch. AddQuoteToMilenixDataFile reads
        /// it on every open, new quote and save.
        /// </summary>
        private string MilenixTempDataFilePath;

        private bool SavingQuote = false;

        /// <summary>
        /// Filled at startup by GetUserBranch from a stored procedure. It stays null for
        /// non-manufacturer users, when there is no connection string, or when the call fails.
        /// </summary>
        private string sUserParentBranch = null;

        /// <summary>
        /// Starts as Live, the enum's zero value, until InitializeCydeTro sets it from the
        /// application name.
        /// </summary>
        private FENMEROEnvironment CurrentEnvironment;
        /// <summary>
        /// Set in InitializeCydeTro. Handlers that read it depend on AfterLaunchBraberen having run
        /// before any quote event.
        /// </summary>
        private ZALDETIA.ApplicationObject.clsApplicationObject AppObject;
        /// <summary>
        /// Branch list loaded once at startup. The lookups by name or ID read .Name straight off
        /// the Find result, so a branch missing from this list makes those lookups throw.
        /// </summary>
        private TormeVex.ShippingBranchList ShippingBranches;
        /// <summary>
        /// Scratch state per quote: location, series, dirty flag, ship date remembered at open,
        /// discount decision and pending header values. Handlers call SetQuoteData before indexing
        /// it, because reading a missing key throws KeyNotFoundException.
        /// </summary>
        private Dictionary<Guid, clsQuoteData> QuoteData = new Dictionary<Guid, clsQuoteData>();
        /// <summary>
        /// Keyed by line item ID and shared by all quotes. Entries are written when ordered quotes
        /// are opened and compared when those quotes are saved.
        /// </summary>
        private Dictionary<Guid, DateTime> LineItemShipDates = new Dictionary<Guid, DateTime>();
        /// <summary>
        /// Field names read from the settings file. Each entry says whether the field resets on
        /// copy, on alternate or on service order.
        /// </summary>
        private Dictionary<string, QuoteHeaderField> QuoteHeaderFieldsToReset = new Dictionary<string, QuoteHeaderField>();
        /// <summary>
        /// Tab names read from the settings file, with the same three reset flags.
        /// ResetQuoteHeaderFields acts on SHIPPING and BILLING.
        /// </summary>
        private Dictionary<string, QuoteHeaderTab> QuoteHeaderTabsToReset = new Dictionary<string, QuoteHeaderTab>();
        /// <summary>
        /// Read only by GetDiscounts, which returns null straight away while this is null.
        /// </summary>
        private SPList DiscountsList = null;
        /// <summary>
        /// Cache keyed by Attr1 with AttrValue, the product code, as the value.
        /// MarketingQuantityLimitList fills it the first time it finds it empty.
        /// </summary>
        private Dictionary<string, string> MarketingLimitList = new Dictionary<string, string>();

        /// <summary>
        /// Picked in InitializeCydeTro from the application name. It selects the database
        /// connection setting, the temp file prefix and several checks that run only in Test.
        /// </summary>
        private enum FENMEROEnvironment
        {
            Live = 0,
            Test = 1,
            Train = 2
        }

        /// <summary>
        /// Tells ResetQuoteHeaderFields which of the ResetOnCopy, ResetOnAlternate or
        /// ResetOnServiceOrder flags to read for each configured field and tab.
        /// </summary>
        private enum CopyType
        {
            Copy = 0,
            Alternate = 1,
            ServiceRequest = 2,
        }
        /// <summary>
        /// Taken from a discount's Type element. ApplyDiscount and RemoveDiscount act on Quote and
        /// report Line as not set up; None matches neither case and falls through to a true result.
        /// </summary>
        private enum DiscountLevel
        {
            Quote = 0,
            Line = 1,
            None = 2,
        }

        /// <summary>
        /// Returning false cancels the save. The checks run in a fixed order: quantity limit, lead
        /// time (Test only), manufacturer discount prompts, location, Vivante and negative-price
        /// blocks, branch and label updates, and finally the lock on ordered quotes.
        /// </summary>
        public override bool BeforeQuoteSave(BeforeQuoteSaveParameter Param)
        {
            bool HasDirtyLines;

            // IsSendIn is set by BeforeQuoteOrder. It is read and cleared here so that only the
            // save which immediately follows an order skips the location refresh and the
            // ordered-quote lock.
            bool SkipSave = this.IsSendIn;
            this.IsSendIn = false;

            // The series list has to be current before the quantity, Vivante and branch checks
            // that read it.
            this.QuoteData[Param.Quote.QuotationID].QuoteSeries = GetQuoteSeries(Param.Quote);

            // QuantityLimit shows its own message naming the over-limit item, so this only has to
            // cancel.
            if (!QuantityLimit(Param))
                return false;

            // Lead-time reprocessing runs only in the Test environment, and inside ProcessLeadTime
            // it is limited further by the quote name.
            if (this.CurrentEnvironment == FENMEROEnvironment.Test)
            {
                ProcessLeadTime(Param.Quote);
            }

            QuantityLimit(Param);
            // Discount prompts run only for manufacturer users. They may change dealer prices and
            // discount lists and stage order notes before the save continues.
            if (this.AppObject.User.Manufacturer)
            {
                // The 100K check runs before the discount code check here. BeforeQuoteOrder runs
                // the two in the opposite order.
                Prompt_100KDiscount(Param.Quote);
                Prompt_CheckDiscountCode(Param.Quote);
            }

            // This makes sure a per-quote data entry exists before HasDirtyLines is read.
            this.SetQuoteData(Param.Quote.QuotationID);

            // Recomputes Location, which the temp record written in AfterQuoteSave uses. After an
            // order, BeforeQuoteOrder has already recomputed it, so this step is skipped.
            if (!SkipSave)
                this.SetQuoteLocation(Param.Quote);
            
            // A snapshot of the flag. Dirty marks that UpdateShippingBranchIDs sets further down
            // reach QuoteData but not this local copy.
            HasDirtyLines = this.QuoteData[Param.Quote.QuotationID].HasDirtyLines;

            // Returns true to block. The message listing the series is shown inside the prompt.
            if (this.Prompt_VivanteMixed(Param.Quote))
                return false;

            // A negative dealer price on any line that is not cancelled and not LEGACY blocks the
            // save until that line is fixed or removed.
            if (this.Prompt_NegativePrice(Param.Quote))
                return false;

            // Branch and label updates sit in their own try, so a failure here shows a message and
            // the save still continues to the ordered-quote check.
            try
            {
                // Reads QuoteSeries, set at the top of this method, and the header route code, and
                // may set the header branch and every line's branch.
                this.UpdateShippingBranchIDs(Param.Quote);
                // Copies each top-level line's room to that line through SetAllRoom, unless the
                // room is blank or "None Assigned".
                this.SetLineItemLabels(Param.Quote);
            }
            catch (Exception ex)
            {
                ShowMessageBox("Error in ProgrammingPoints (BeforeQuoteSave): \n\n" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }

            //check to see if quote is ordered if not saved from send in
            if (Param.Quote.Status == QuoteStatus.Ordered && !SkipSave)
            {
                // A header ship date that differs from the one remembered at open counts as a line
                // change and blocks the save of an ordered quote.
                if (this.QuoteData[Param.Quote.QuotationID].ShipDate != Param.Quote.ShipDate)
                {
                    this.QuoteData[Param.Quote.QuotationID].HasDirtyLines = true;
                    HasDirtyLines = true;
                }

                // Per-line ship dates are compared only when nothing has already marked the lines
                // dirty. A line master with no configuration modification date also counts as
                // dirty.
                if (!HasDirtyLines)
                    HasDirtyLines = GetLineItemsDirty(Param.Quote);

                //update shipping info if it's a new order
                if (!HasDirtyLines)
                    UpdateQuoteShippingAddress(Param.Quote);

                // An ordered quote with changed lines cannot be saved directly. The user has to
                // re-order it, which goes through BeforeQuoteOrder.
                if (HasDirtyLines)
                {
                    ShowMessageBox(string.Format("Quote {0} cannot be saved because it is already ordered. To save your changes, please re-order this quote.", Param.Quote.QuoteNumber), this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
                    return false;
                }
            }

            // Reached only when no check cancelled the save; the base handler then decides whether
            // it goes ahead.
            return base.BeforeQuoteSave(Param);
        }

        /// <summary>
        /// Runs at the actual save, after BeforeQuoteSave. It refreshes shipping data, lead-time
        /// groups and the address in the header, then writes out the pending header values that the
        /// earlier prompts staged.
        /// </summary>
        public override bool BeforeQuoteSaveEvent(SaveQuoteInfo Param)
        {
            // Has to come before the reads below, which index QuoteData directly and would throw
            // for a quote that has no entry yet.
            this.SetQuoteData(Param.Quote.QuotationID);

            // The header values are captured before anything else runs. The prompts filled them in
            // during BeforeQuoteSave or BeforeQuoteOrder, and each is cleared once written so it
            // is not applied again on the next save.
            var RestrictedAcctsDate = this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable29;
            var SpecialPricingDate = this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable21;
            var belowNearCost = this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable31;
            var DiscountCode = this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable41;
            var OrderNotes = this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.OrderNotes;
            

            try
            {
                if (!this.QuoteData.ContainsKey(Param.Quote.QuotationID))
                    this.SetQuoteData(Param.Quote.QuotationID);

                // Shipping info comes first, so route code, drop number, zone and ship comment are
                // current in the header before the notes and address steps work on it.
                this.UpdateQuoteShippingInfo(Param.Quote);
                this.UpdateShippingNotes(Param.Quote);
                // Writes Configurable28 from the extended lead-time group answers found in the
                // line masters' unit configurations.
                this.CalculateLeadTime(Param.Quote, Param.AppObject);
                // May replace the address and method with those on a JSD or EXP line, or put an
                // express-style method back to the client's default.
                this.UpdateQuoteShippingAddress(Param.Quote);
                this.QuoteData[Param.Quote.QuotationID].Status = Param.Quote.Status;

                if (RestrictedAcctsDate != null)
                {
                    // Flags are appended with a leading ';' each time, so the first separator is
                    // dropped before the value is written.
                    if (RestrictedAcctsDate.IndexOf(";") == 0)
                        RestrictedAcctsDate = RestrictedAcctsDate.Substring(1);

                    // Written without append, so the whole accumulated flag list replaces the
                    // field. For example, ";U:RUSH;VIVANTE" is written as "U:RUSH;VIVANTE".
                    this.UpdateQuoteHeaderConfigurableField(Param.Quote, "Configurable29", RestrictedAcctsDate, false);
                    this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable29 = null;
                }
                else
                {
                    // With no pending flags the field is blanked, so flags from an earlier order
                    // do not stay on the header.
                    this.UpdateQuoteHeaderConfigurableField(Param.Quote, "Configurable29", "", false);
                }

                if (SpecialPricingDate != null)
                {
                    // Holds the "True" or "False" text that BeforeQuoteOrder set from the
                    // default-address check.
                    this.UpdateQuoteHeaderConfigurableField(Param.Quote, "Configurable21", SpecialPricingDate, false);
                    this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable21 = null;
                }

                if (belowNearCost != null)
                {
                    // Configurable31 holds the order change reason and is appended to the existing
                    // text rather than overwriting it.
                    this.UpdateQuoteHeaderConfigurableField(Param.Quote, "Configurable31", belowNearCost, true);
                    this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable31 = null;
                }
                if (this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable39 != null)
                {
                    // Configurable39 is not cleared after writing. It holds the merged shipping
                    // notes taken from the header at open and updated by UpdateShippingNotes.
                    this.UpdateQuoteHeaderConfigurableField(Param.Quote, "Configurable39", this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable39, false);
                }

                if (DiscountCode != null)
                {
                    // Prompt_CheckDiscountCode sets this to an empty string when the user removes
                    // a code, and an empty string (unlike null) clears the header field here.
                    this.UpdateQuoteHeaderConfigurableField(Param.Quote, "Configurable41", DiscountCode, false);
                    this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.Configurable41 = null;
                }

                if(OrderNotes != null)
                {
                    // Written in append mode, so each event's note (discount added or removed,
                    // extended delivery) is kept on its own line under earlier notes.
                    this.UpdateQuoteHeaderOrderNotes(Param.Quote, OrderNotes, true);
                    this.QuoteData[Param.Quote.QuotationID].QuoteHeaderData.OrderNotes = null;
                }
            }
            catch (Exception ex)
            {
                // A failure in any step shows this message and skips the remaining writes. Pending
                // values not yet written stay pending, and the save still continues.
                ShowMessageBox("Error in ProgrammingPoints (BeforeQuoteSaveEvent): \n\n" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
            // SavingQuote stays set until AfterQuoteSave. While it is set, a reopen during the
            // save keeps the per-quote data and a close does not discard it.
            this.SavingQuote = true;
            return base.BeforeQuoteSaveEvent(Param);
        }

        public override bool AfterQuoteSave(TormeVex.Quotation.clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            this.SavingQuote = false;

            // The temp record is rewritten after each save so it reflects the saved quote number,
            // client and series.
            this.AddQuoteToMilenixDataFile(oQuote);
            return base.AfterQuoteSave(oQuote, oAppObject);
        }
        public override bool BeforeQuoteOrder(BeforeQuoteOrderParameters param)
        {
            // Series and location are refreshed first, because the Vivante check, the branch
            // update and the wrong-location check all read them.
            this.QuoteData[param.Quote.QuotationID].QuoteSeries = GetQuoteSeries(param.Quote);
            this.SetQuoteLocation(param.Quote);
            // This marks the save that follows the order so BeforeQuoteSave skips its
            // ordered-quote checks.
            this.IsSendIn = true;

            #region Two Step Ordering; Only Order from Authorized AR Accounts
            // The checks run in order and the first one that returns true cancels the order.
            // Account authorization comes first, then approvals, pricing and old parts.
            if (this.Prompt_TwoStepOrder(param.Quote, param.AppObject))
                return false;
            #endregion

            #region Needs Approved Lines
            // Blocks the order when any line that is not cancelled, or any of its nested child
            // lines, has NOT APPROVED in Category4. Line masters with zero quantity are skipped.
            if (this.Prompt_NeedsLinesApproved(param.Quote, param.AppObject))
                return false;  
            #endregion

            #region Pricing Error
            // Zero-quantity line masters and cancelled lines are not checked. Any other line over
            // the list or dealer limit asks the user, and answering No cancels.
            if (Prompt_PricingError(param.Quote, param.AppObject)) {
                return false;
            }
            #endregion
            #region ContainsOldComponentParts
            // Only manufacturer users are checked. A live, undeleted line master from the parts
            // configurator blocks the order and the offending line numbers are listed.
            if (Prompt_ContainsOldComponentParts(param.Quote))
                return false;
            #endregion

            //Update Shipping Branch IDs
            this.UpdateShippingBranchIDs(param.Quote);

            #region OE TECH CHECKING IF THEIR IN CORRECT BRANCH
            //if user is OE TECH and quote has mixed warehouse information
            //warn user that they are on a wrong branch

            if (this.CurrentEnvironment == FENMEROEnvironment.Test) {
                // Only in the Test environment, and only for manufacturer users. It compares the
                // quote's Location with the branch looked up for the user at startup.
                if (this.AppObject.User.Manufacturer) {
                    if (this.Prompt_OETechInTheWrongLocation(param.Quote))
                        return false;
                }
            }

            #endregion

            //Check 100k discount
            if (AppObject.User.Manufacturer)
            {
                // The order here is code check first and 100K second, the reverse of
                // BeforeQuoteSave. Both may change line prices before the order is placed.
                Prompt_CheckDiscountCode(param.Quote);
                Prompt_100KDiscount(param.Quote);
            }

            //Check for Extended Leadtime
            if ((CurrentEnvironment != FENMEROEnvironment.Live || CurrentTime() >= new DateTime(2019, 01, 22)) && 
                 CurrentTime() <= new DateTime(2019, 01, 24))
            {
                //diplay extended leadtime dialog
                dlgExtendedLeadTime ExtendedDialog = new dlgExtendedLeadTime();
                // The extended lead-time dialog is offered only inside a fixed date window;
                // outside Live the start bound is waived. The caption uses the application name,
                // like every message here.
                ExtendedDialog.Text = AppObject.AppConfig.ApplicationName;
                // Cancel on this dialog cancels the whole order. Any other way of closing it lets
                // the order continue.
                if (ShowModalForm(ExtendedDialog) == DialogResult.Cancel)
                    return false;

                // Both pending values are written by BeforeQuoteSaveEvent during the save that
                // follows the order: the note is appended to the comment and the flag joins
                // Configurable29.
                if (ExtendedDialog.Result == dlgExtendedLeadTime.ExtendedLeadTimeResult.Extended)
                {
                    QuoteData[param.Quote.QuotationID].QuoteHeaderData.OrderNotes = String.Format("{0:M-d-yy h:mm tt} - {1}: Selected extended delivery {2}", this.CurrentTime(), this.AppObject.User.UserFullName, ExtendedDialog.SelectedWeekOf);
                    // The flag is appended to Configurable29 with a leading ';', which
                    // BeforeQuoteSaveEvent strips from the first entry.
                    QuoteData[param.Quote.QuotationID].QuoteHeaderData.Configurable29 += String.Format(";{0}:Extended Delivery - {1}", this.AppObject.User.UserName, ExtendedDialog.SelectedWeekOf);
                }
            }

            #region Order Change Reason
            // A change reason is required only when a manufacturer user re-orders a quote that is
            // already ordered. Cancelling the reason cancels the order.
            if (param.Quote.Status == QuoteStatus.Ordered && this.AppObject.User.Manufacturer)
            {
                dlgOrderChangeReason ReasonForm = new dlgOrderChangeReason();
                ReasonForm.Text = AppObject.AppConfig.ApplicationName;
                // Cancelling the change reason cancels the order, so a re-order by a manufacturer
                // user always records a reason.
                if (ShowModalForm(ReasonForm) == DialogResult.Cancel)
                    return false;

                // Staged as pending Configurable31. At save it is appended under the header's
                // existing change history instead of replacing it.
                this.QuoteData[param.Quote.QuotationID].QuoteHeaderData.Configurable31 = String.Format("{0:M-d-yy h:mm tt} - {1}: {2}", CurrentTime(), AppObject.User.UserFullName, ReasonForm.OrderChangeReason);
            }
            #endregion

            #region Rush Lane
            // Adds a RUSH flag only when the user has the setting and answers Yes. It never
            // cancels the order.
            Prompt_ExpressLane(param.Quote, param.AppObject);
            #endregion

            #region Use Shipping Address

            // Configurable21 records "True" when the order ships to an address other than the
            // client's default. A quote with no shipping info counts as using the default.
            if (param.Quote.quoteShippingInfo != null)
                this.QuoteData[param.Quote.QuotationID].QuoteHeaderData.Configurable21 = (!IsDefaultShippingAddress(param.Quote, param.AppObject)).ToString();
            else
                this.QuoteData[param.Quote.QuotationID].QuoteHeaderData.Configurable21 = false.ToString();
            #endregion
            return base.BeforeQuoteOrder(param);
        }

        public override bool BeforeQuoteOpen(TormeVex.Quotation.clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            // Custom2Tiny set to 1 on a pending client order marks a quote still being processed
            // elsewhere, so opening it is refused.
            if (oQuote.Status == QuoteStatus.PendingClientOrder && oQuote.Custom2Tiny == 1)
            {
                ShowMessageBox("Quote is pending Milenix processing. Please wait a minute and try again.", oAppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return false;
            }

            // During a save the existing per-quote data is kept. On a normal open it is replaced
            // so state from an earlier session is not carried over.
            if (this.SavingQuote)
                this.SetQuoteData(oQuote.QuotationID);
            else
                this.SetQuoteData(oQuote.QuotationID, true);

            return base.BeforeQuoteOpen(oQuote, oAppObject);
        }

        public override bool AfterCloseQuote(CloseQuoteInfo Param)
        {
            // The per-quote data is kept while a save is in progress because the close can happen
            // before AfterQuoteSave.
            if (!this.SavingQuote)
                this.QuoteData.Remove(Param.Quote.QuotationID);

            return base.AfterCloseQuote(Param);
        }

        /// <summary>
        /// After open it builds the location and series, writes the temp record, and records the
        /// ship dates and shipping notes that later saves compare against.
        /// </summary>
        public override bool AfterQuoteOpen(TormeVex.Quotation.clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            this.SetQuoteLocation(oQuote);
            // The location must be set before the series and the temp file write, which reads it.
            this.QuoteData[oQuote.QuotationID].QuoteSeries = GetQuoteSeries(oQuote);

            if (this.AppObject.User.Manufacturer)
            {
                // If a save is already running, the discount check is left to the save.
                if(!this.SavingQuote)   //if user is trying to save it as well, dont need to do twice
                    this.Prompt_CheckDiscountCode(oQuote);
            }

            // Needs Location and QuoteSeries set just above. An existing entry for the same quote
            // number is replaced, not duplicated.
            this.AddQuoteToMilenixDataFile(oQuote);

            //Remember Original Ship Date so you know if it has been changed when you are trying to save.
            this.QuoteData[oQuote.QuotationID].ShipDate = oQuote.ShipDate;

            // If the header has no Configurable39 this is null, and BeforeQuoteSaveEvent then
            // writes nothing for it unless UpdateShippingNotes fills it during the save.
            this.QuoteData[oQuote.QuotationID].QuoteHeaderData.Configurable39 = this.GetQuoteHeaderConfigurableFieldValue("Configurable39", oQuote);

            if (oQuote.Status == QuoteStatus.Ordered)
            {
                // Line ship dates are recorded only for ordered quotes. GetLineItemsDirty compares
                // against them.
                this.InitializeLineItemShipDates(oQuote);
            }

            return base.AfterQuoteOpen(oQuote, oAppObject);
        }
        /// <summary>
        /// Returning false dismisses the out-of-date notice. Otherwise the quote's lines are marked
        /// dirty before the base handler runs, which locks a direct save of an ordered quote.
        /// </summary>
        public override bool LineItemsOutOfDate(LineItemsOutOfDateInfo LineItemsOutOfDateInfo)
        {
            this.SetQuoteData(LineItemsOutOfDateInfo.Quote.QuotationID);

            // Only the HierarchyPost2005 reason is ignored. Any other reason marks the quote's
            // lines as dirty.
            if (LineItemsOutOfDateInfo.OutOfDateReason == LineItemsOutOfDateReason.HierarchyPost2005 && LineItemsOutOfDateInfo.OutOfDateReason != LineItemsOutOfDateReason.BasePrice && LineItemsOutOfDateInfo.OutOfDateReason != LineItemsOutOfDateReason.LastTouched)
                return false;

            this.QuoteData[LineItemsOutOfDateInfo.Quote.QuotationID].HasDirtyLines = true;

            return base.LineItemsOutOfDate(LineItemsOutOfDateInfo);
        }

        public override bool AfterNewQuote(NewQuoteInfo newQuoteInfo)
        {
            // A new quote always gets fresh per-quote data so nothing from a reused ID carries
            // over.
            this.SetQuoteData(newQuoteInfo.NewQuote.QuotationID, true);
            this.QuoteData[newQuoteInfo.NewQuote.QuotationID].HasDirtyLines = false;

            this.AddQuoteToMilenixDataFile(newQuoteInfo.NewQuote);

            return base.AfterNewQuote(newQuoteInfo);
        }

        public override bool AfterQuoteCopy(AfterQuoteCopyOrAlternateInfo Params)
        {
            // The new ID gets a fresh entry, so no location, series, discount decision or pending
            // value carries over from the source quote.
            SetQuoteData(Params.NewQuote.QuotationID, true);

            this.QuoteData[Params.NewQuote.QuotationID].HasDirtyLines = false;

            // The copy gets a fresh record and has the header fields and tabs configured for Copy
            // cleared.
            this.ResetQuoteHeaderFields(Params.NewQuote, Params.AppObject, CopyType.Copy);

            return base.AfterQuoteCopy(Params);
        }

        public override bool AfterCreateAlternate(AfterQuoteCopyOrAlternateInfo Params)
        {
            // An alternate also starts with fresh per-quote data. Its header is then reset using
            // the ResetOnAlternate flag of each configured field and tab.
            SetQuoteData(Params.NewQuote.QuotationID, true);

            this.QuoteData[Params.NewQuote.QuotationID].HasDirtyLines = false;

            this.ResetQuoteHeaderFields(Params.NewQuote, Params.AppObject, CopyType.Alternate);

            return base.AfterCreateAlternate(Params);
        }

        public override bool BeforeServiceOrderSave(CreateServiceOrderInfo Param)
        {
            this.SetQuoteData(Param.ChildQuote.QuotationID);

            // The reset is applied only to a service order that has no number yet and has a
            // parent, so an existing service order is not wiped.
            if (Param.ChildQuote.QuoteNumber == "" && Param.ParentQuote != null)
            {
                // Also clears the transfer fields, the processing flag and every line's ship date,
                // and then the header fields and tabs marked ResetOnServiceOrder.
                this.ResetQuoteHeaderFields(Param.ChildQuote, Param.AppObject, CopyType.ServiceRequest);
            }

            return base.BeforeServiceOrderSave(Param);
        }

        public override void AfterLaunchBraberen(AfterLaunchBraberenInfo launchInfo)
        {
            // The order of startup steps matters. The app object and environment must be set
            // before the settings load picks a connection string, and the settings must load
            // before the user branch is queried.
            InitializeCydeTro(launchInfo.AppObject);

            // Loads the encrypted settings: the header fields and tabs to reset, the database
            // connection for the environment, and the base charges.
            LoadMilenixSettings();

            // Depends on the connection string set in the previous step. Without it,
            // sUserParentBranch stays null and the wrong-location warning never fires.
            this.GetUserBranch();

            //Create Milenix Data temp file
            BuildMilenixDataFile();

            base.AfterLaunchBraberen(launchInfo);
        }

        /// <summary>
        /// Editing a line marks the quote dirty and re-prices that master's CDR- discounts against
        /// its new list price.
        /// </summary>
        public override bool AfterEditLineItem(TormeVex.Quotation.clsQuotation oQuote, TormeVex.Quotation.clsLineItemMaster oSelectedLIM, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            this.SetQuoteData(oQuote.QuotationID);
            this.QuoteData[oQuote.QuotationID].HasDirtyLines = true;

            this.RecalculateCustomDiscounts(oQuote, oSelectedLIM);

            return base.AfterEditLineItem(oQuote, oSelectedLIM, oAppObject);
        }

        /// <summary>
        /// A new line only marks the quote dirty. Its discounts are not recalculated here.
        /// </summary>
        public override bool AfterNewLineItem(TormeVex.Quotation.clsQuotation oQuote, TormeVex.Quotation.clsLineItemMaster oNewLIM, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            this.SetQuoteData(oQuote.QuotationID);
            this.QuoteData[oQuote.QuotationID].HasDirtyLines = true;
            return base.AfterNewLineItem(oQuote, oNewLIM, oAppObject);
        }

        /// <summary>
        /// Returning false rejects the new quantity before the application applies it.
        /// </summary>
        public override bool BeforeLIQuantityChange(TormeVex.Quotation.clsQuotation oQuote, TormeVex.Quotation.clsLineItemMaster oSelectedLIM, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject, float fNewQuantity)
        {
            this.SetQuoteData(oQuote.QuotationID);

            // The limit is per line. The user is told to copy the line for larger quantities.
            if (fNewQuantity > 99)
            {
                ShowMessageBox("Line item quantity can be no larger than 99. Please copy the line for additional quanities.",
                    oAppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return false;
            }

            // Series are collected from the line and its children, skipping NOT SHIPPED subtrees,
            // so a marketing child line also triggers the per-line limit.
            List<string> lstLineSeries = this.GetLineSeries(oSelectedLIM);

            foreach (string LineSeries in lstLineSeries)
            {
                // Marketing lines are limited to 10 each here. QuantityLimit additionally caps the
                // total across lines that share a description.
                if (LineSeries == "Marketing Items" && fNewQuantity > 10)
                {
                    ShowMessageBox("Marketing and Sales Tools lines must have a quantity no greater than 10.",
                        oAppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return false;
                }
            }

            return base.BeforeLIQuantityChange(oQuote, oSelectedLIM, oAppObject, fNewQuantity);
        }

        /// <summary>
        /// Merges into the pending Configurable39 value each client note that begins with the
        /// shipping-note prefix, skipping text already present, so edits made in the quote are not
        /// overwritten.
        /// </summary>
        private void UpdateShippingNotes(TormeVex.Quotation.clsQuotation Quote)
        {
            ClientNoteList ClientNotes = new ClientNoteList();
            // Read through LINQ to XML, which takes the first Configurable39 element anywhere in
            // the header, not only under QuoteHeader.
            string sShippingNotes = this.GetQuoteHeaderFieldValue("Configurable39", Quote);

            try
            {
                // When the network is unavailable the merge is skipped and the pending value keeps
                // what AfterQuoteOpen read from the header.
                if (this.AppObject.NetworkIsAvailable)
                    if (this.AppObject.RemoteDataAccess.FillClientNotes(ref ClientNotes, System.Guid.Empty, Quote.ClientID) == ReturnCodes.Succeeded)
                    {
                        // Only client notes that start with "shipping note:", in any case, are
                        // merged, and the prefix is stripped.
                        foreach (ClientNote Note in ClientNotes.FindAll(note => note.Note.Trim().IndexOf("shipping note:", StringComparison.InvariantCultureIgnoreCase) == 0))
                        {
                            // The text after the prefix is trimmed. For example "shipping note:
                            // Call first" gives "Call first".
                            string EncodeString = Note.Note.Substring("shipping note:".Length).Trim();
                            //let people edit the text in quote without it bring put back in from the client notes
                            if (sShippingNotes.IndexOf(EncodeString, StringComparison.InvariantCultureIgnoreCase) == -1)
                            {
                                // Each new note is joined with a single space. For example, a
                                // header value of "X" with new notes "A" and "B" becomes "X A B".
                                sShippingNotes = String.Format("{0} {1}", sShippingNotes, EncodeString);
                            }
                        }

                        // The merged notes are stored only when the remote lookup succeeds.
                        // Otherwise the header value is left as it is.
                        QuoteData[Quote.QuotationID].QuoteHeaderData.Configurable39 = sShippingNotes;
                    }

            }
            catch (Exception ex)
            {
                ShowMessageBox(String.Format("Failed to retreive shipping notes: \n{0}\n\nIf you continue to see this message, please contact ProQuote Support.", ex.Message),
                    "Programming Points Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Marketing lines whose product code is in the limit list are grouped by Category2, and
        /// each group's quantity is summed. The method returns false with a message as soon as a
        /// group exceeds 10. For example, 6 and 5 chips of the same color fail at 11.
        /// </summary>
        private bool QuantityLimit(WeltaRia.ProgrammingPoints.BeforeQuoteSaveParameter Param)
        {
            Boolean BoolMarketingQuantity = true;
            Boolean addNew = true;

            // One entry per Category2 value (the chip description), carrying a running quantity
            // total across the lines in that group.
            List<MarketingColorChip> RepList = new List<MarketingColorChip>();

            foreach (clsLineItemMaster LIM in Param.Quote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    // Only lines in the Marketing Items series are counted. Every other line is
                    // skipped without any lookup.
                    if (LI.Series == "Marketing Items")
                    {
                        // Each call constructs a PK, which sets up the configurator, so this runs
                        // once for every marketing line.
                        if (MarketingQuantityLimitList(LI.ProductCode))
                        {
                            foreach (MarketingColorChip item in RepList)
                            {
                                // addNew is reset for each existing entry, so only the last
                                // comparison decides whether a new group is added.
                                addNew = true;
                                if (item.Description == LI.Category2)
                                {
                                    addNew = false;
                                    // The quantity comes from the line master's unit
                                    // configuration, inside the question group named by the line's
                                    // Category3.
                                    item.AddToExistingCount(GetMarketingItemCount(LIM.UnitConfiguration, LI.Category3));
                                    if (item.Count > 10)
                                    {
                                        ShowMessageBox(item.Description + " cannot exceed 10 total on a quote", this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                                        BoolMarketingQuantity = false;
                                        return BoolMarketingQuantity;
                                    }
                                }
                            }
                            if (addNew)
                            {
                                // A new group starts with this line's quantity and is checked
                                // against 10 only when a later line adds to it. A single line of
                                // 15 is left to BeforeLIQuantityChange.
                                RepList.Add(new MarketingColorChip(LI.Category2, GetMarketingItemCount(LIM.UnitConfiguration, LI.Category3), LI.ProductCode));
                            }
                        }
                    }
                }
            }
            return BoolMarketingQuantity;
        }
        /// <summary>
        /// Returns true when the product code appears as a value in the marketing limit attribute
        /// table of brand 2's catalogue.
        /// </summary>
        private bool MarketingQuantityLimitList(string _productcode)
        {
            bool ReturnBool = false;
            // Built before the cache check, so the configurator setup runs on every call even when
            // the list is already loaded.
            PK PKFunctions = new PK(this.AppObject, 2);

            // The attribute table is loaded once and cached for the session. Duplicate Attr1 keys
            // keep their first value.
            if (MarketingLimitList.Count == 0)
            {
                // An empty result leaves the cache empty, so the table is queried again on the
                // next call.
                DataTable PKMarketingLimit = PKFunctions.GetAttributeTable(61);
                foreach (DataRow Row in PKMarketingLimit.Rows)
                {
                    if (!MarketingLimitList.ContainsKey(Row["Attr1"].ToString()))
                        MarketingLimitList.Add(Row["Attr1"].ToString(),Row["AttrValue"].ToString());
                }
            }

            // Matching is done on the value column, which holds the product code.
            if (MarketingLimitList.ContainsValue(_productcode))
            {
                ReturnBool = true;
            }

            return ReturnBool;
        }
        /// <summary>
        /// Returns the Quantity answer of the named question group in a unit configuration's XML,
        /// or 0 when the question has no currentfloatvalue child.
        /// </summary>
        private int GetMarketingItemCount(string _unitConfig, string _questiongroup)
        {
            int Count = 0;
            XmlDocument xUnitConfig = new XmlDocument();
            // Malformed or null XML throws here. QuantityLimit does not catch it, so the exception
            // reaches BeforeQuoteSave's caller.
            xUnitConfig.Load(new System.IO.StringReader(_unitConfig));

            // The question group name is placed in the XPath without escaping, so a group name
            // containing a quote character breaks the query.
            XmlNodeList nodeList = xUnitConfig.SelectNodes("//window/questiongroups/questiongroup[(name/@Value='" + _questiongroup + "')]/questions/question[(displayname/@Value = 'Quantity')]");

            // This expects the Quantity question to exist. An empty match leaves node null and the
            // next line throws.
            XmlNode node = nodeList[0];
            XmlNodeList nodeCount = node.ChildNodes;

            foreach (XmlNode item in nodeCount)
            {
                // If the question has several currentfloatvalue children, the last one read
                // decides the count.
                if (item.Name == "currentfloatvalue")
                {
                    XmlAttributeCollection attCol = item.Attributes;
                    XmlAttribute att = attCol["Value"];
                    // The quantity is read through Int16, so values above 32767 overflow.
                    Count = Convert.ToInt16(att.InnerText);
                }
                
            }
            return Count;
        }
        /// <summary>
        /// Returns true when any entry has the given description. The loop does not stop at the
        /// first match, but the result is the same.
        /// </summary>
        private bool MarkrtingColorExists(List<MarketingColorChip> _list, string _value)
        {
            bool _return=false;
            foreach (MarketingColorChip item in _list)
            {
                if (item.Description == _value)
                {
                    _return = true;
                }
            }
            return _return;
        }
        /// <summary>
        /// Server time is preferred so date windows do not depend on the workstation clock. Local
        /// time is the fallback when offline or when the call fails.
        /// </summary>
        private DateTime CurrentTime()
        {
            // new DateTime() is DateTime.MinValue. That value is kept if the server call returns
            // without filling the ref.
            DateTime CurrentTime;
            CurrentTime = new DateTime();

            try
            {
                if (AppObject.NetworkIsAvailable)
                {
                    AppObject.RemoteDataAccess.GetServerTimeStamp(ref CurrentTime);
                }
                else
                {
                    CurrentTime = System.DateTime.Now;
                }
            }
            catch
            {
                CurrentTime = System.DateTime.Now;
            }
            return CurrentTime;
        }

        /// <summary>
        /// Has to run before any other work in the handler, because it sets AppObject and
        /// ShippingBranches, which every later step dereferences.
        /// </summary>
        private void InitializeCydeTro(clsApplicationObject oAppObject)
        {
            try
            {
                this.AppObject = oAppObject;

                // Loaded once from local data. Branches added after launch are not seen until the
                // next session.
                this.ShippingBranches = this.AppObject.LocalDataAccess.GetShippingBranches();

                // The environment is inferred from the application name. TEST is checked before
                // TRAIN, and anything else is Live.
                if (this.AppObject.AppConfig.ApplicationName.ToUpper().Contains("TEST"))
                {
                    this.CurrentEnvironment = FENMEROEnvironment.Test;
                }
                else if (this.AppObject.AppConfig.ApplicationName.ToUpper().Contains("TRAIN"))
                {
                    this.CurrentEnvironment = FENMEROEnvironment.Train;
                }
                else
                {
                    this.CurrentEnvironment = FENMEROEnvironment.Live;
                }
            }
            catch (Exception ex)
            {
                // On failure AppObject may already be set while the branch list or the environment
                // keep their defaults, and startup carries on to the settings load.
                ShowMessageBox("Error Initializing CydeTro:\n\n" + ex.Message, oAppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Called only when an ordered quote is opened. It walks the top-level lines, and
        /// AddLineItemShipDate recurses into their children.
        /// </summary>
        private void InitializeLineItemShipDates(clsQuotation oQuote)
        {
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    this.AddLineItemShipDate(LI);
                }
            }
        }

        /// <summary>
        /// This records the ship date for the line and all nested child lines, replacing any
        /// earlier entry with the same ID.
        /// </summary>
        private void AddLineItemShipDate(clsLineItem oLI)
        {
            if (this.LineItemShipDates.ContainsKey(oLI.ID))
                this.LineItemShipDates[oLI.ID] = oLI.ShipDate;
            else
                this.LineItemShipDates.Add(oLI.ID, oLI.ShipDate);

            foreach (clsLineItem LI in oLI.LineItems)
                this.AddLineItemShipDate(LI);
        }

        /// <summary>
        /// Returns true when any line master lacks a configuration modification date, or when a
        /// line known from open has a different ship date.
        /// </summary>
        private bool GetLineItemsDirty(clsQuotation oQuote)
        {
            bool bDirty = false;

            //Set Ship Dates
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                // A line master whose configuration was never modified, year 1 being the default
                // date, counts as changed.
                if (LIM.UnitConfigLastModified.Year == 1)
                    return true;
                // The call comes before the OR, so every line is checked even after one is found
                // dirty, and bDirty stays true once set.
                foreach (clsLineItem LI in LIM.LineItems)
                    bDirty = this.GetLineItemShipDateDirty(LI) || bDirty;
            }

            return bDirty;
        }

        private bool GetLineItemShipDateDirty(clsLineItem oLI)
        {
            // Lines not seen at open, such as new ones, are not reported here. Their children are
            // also not checked.
            if (this.LineItemShipDates.ContainsKey(oLI.ID))
            {
                if (this.LineItemShipDates[oLI.ID] != oLI.ShipDate)
                    return true;

                // Children are compared only when the parent's own date still matches the recorded
                // one.
                foreach (clsLineItem LI in oLI.LineItems)
                    if (this.GetLineItemShipDateDirty(LI))
                        return true;
            }

            return false;
        }

        /// <summary>
        /// Reads the encrypted settings file only if it exists. A missing file leaves the
        /// connection string null and the reset lists empty, with no message.
        /// </summary>
        private void LoadMilenixSettings()
        {
            //Check if config file exists
            if (File.Exists(sConfigENC))
            {
                XmlNode xNode;
                TormeVex.Security.Encryption oEncrypt = new TormeVex.Security.Encryption();
                XmlDocument xConfig = new XmlDocument();
                // Decryption and parse errors happen here, before the try below, so they propagate
                // out of AfterLaunchBraberen.
                xConfig.LoadXml(oEncrypt.Decrypt(sConfigENC));

                // Any failure below shows one warning and stops the remaining steps. Dictionaries
                // already filled keep their entries.
                try
                {
                    //Quote header fields to reset
                    foreach (XmlNode xField in xConfig.SelectNodes("/CONFIGURATION/Applications/Application[@Key='ProgrammingPoints']/QuoteHeader/Reset/Field"))
                    {
                        // Duplicate Name attributes throw on Add, and the whole load stops at that
                        // point.
                        this.QuoteHeaderFieldsToReset.Add(xField.Attributes["Name"].Value, new QuoteHeaderField(xField));
                    }

                    //Quote header tabs to reset
                    foreach (XmlNode xTab in xConfig.SelectNodes("/CONFIGURATION/Applications/Application[@Key='ProgrammingPoints']/QuoteHeader/Reset/Tab"))
                    {
                        // A duplicate tab Name also throws on Add, and the rest of the load is
                        // abandoned.
                        this.QuoteHeaderTabsToReset.Add(xTab.Attributes["Name"].Value, new QuoteHeaderTab(xTab));
                    }

                    //Milenix FENMERO Database connection setting
                    xNode = null;
                    if (CurrentEnvironment == FENMEROEnvironment.Live)
                    {
                        // Only Live and Test have a connection setting. Train falls through to the
                        // "not found" exception, so sConnectionStringMilenix stays null there.
                        xNode = xConfig.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_Milenix']");
                    }
                    else if (CurrentEnvironment == FENMEROEnvironment.Test)
                    {
                        xNode = xConfig.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_Milenix']");
                    }

                    if (xNode != null)
                    {
                        // For example, Server "S" and Database "D" give "server=S;database=D;",
                        // and the credential part is appended next.
                        sConnectionStringMilenix = String.Format("server={0};database={1};", xNode.Attributes["Server"].Value, xNode.Attributes["Database"].Value);

                        xNode = xConfig.SelectSingleNode("/CONFIGURATION/Credentials/Credential[@Key='FENMERODatabaseAdmin']");
                        if (xNode == null)
                        {
                            throw new Exception("FENMERO Database Admin credential not found.");
                        }

                        // The credential is appended only after a server entry has been found, so
                        // the string is either complete or the load fails.
                        sConnectionStringMilenix += String.Format("User={0};Password={1};", xNode.Attributes["UserID"].Value, xNode.Attributes["Password"].Value);
                    }
                    else
                    {
                        throw new Exception("FENMERO connection setting not found.");
                    }

                    //Base Charges (Legacy)
                    foreach (XmlNode xNode1 in xConfig.SelectNodes("/CONFIGURATION/Applications/Application[@Key='ProgrammingPoints']/Charges/LineItems/LineItem"))
                    {
                        // Legacy charge line items are keyed by the Key attribute, so a duplicate
                        // key throws and ends the load.
                        Charges.Charge.LineItems.Add(xNode1.Attributes["Key"].Value, new Charges.LineItem(xNode1));
                    }

                    //New Base Charges
                    if (Charges.Charge.LineItems.Count > 0)
                    {
                        // PK sets up the brand 2 window-and-door configurator so its local SQLite
                        // catalogue can be queried for pricing rows.
                        PK PKFunctions = new PK(AppObject, 2);
                        // Field<T> throws if a column is missing or holds a different type. The
                        // query is deferred, so the throw happens in the foreach below, inside the
                        // try.
                        var PKRows = PKFunctions.GetPricingAttributeTable(1022).AsEnumerable().Select(data => new
                        {
                            Pricecode = data.Field<string>("Pricecode"),
                            Price = data.Field<Decimal>("Price"),
                            PriceBook = data.Field<Int64>("PriceBook"),
                            Attr1 = data.Field<string>("Attr1"),
                            Attr2 = data.Field<string>("Attr2"),
                        });

                        foreach (var Row in PKRows)
                        {
                            string Desc = Row.Attr1;
                            // "-" in Attr2 means there is no qualifier, so the description is just
                            // Attr1.
                            if (Row.Attr2 != "-")
                                Desc = Row.Attr2 + " " + Row.Attr1;

                            // Each catalogue row becomes a charge. For example, Attr1 "Setup" with
                            // Attr2 "Large" gives the description "Large Setup", while Attr2 "-"
                            // gives "Setup".
                            Charges.Charge.ChargeList.Add(new Charges.Charge("Base Charge Info", Row.Attr1, Row.Attr2, Row.Price, Desc, "BradedorSetupCharge"));
                        }
                    }
                }
                catch (Exception ex)
                {
                    ShowMessageBox("Error Loading Milenix configuration file: \n\n" + ex.Message, "Programming Points Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                }
            }
        }

        /// <summary>
        /// Returns the path in the user's temp folder. The first call in Test or Train adds the
        /// environment prefix to the file name field.
        /// </summary>
        private string CreateMilenixTempFilePath()
        {
            // An environment prefix keeps the Test, Train and Live temp files apart when they
            // share the temp folder. The IndexOf check stops the prefix from being added again.
            if (this.CurrentEnvironment == FENMEROEnvironment.Test && this.MilenixTempDataFileName.IndexOf("TEST_") == -1)
                this.MilenixTempDataFileName = "TEST_" + this.MilenixTempDataFileName;
            else if (this.CurrentEnvironment == FENMEROEnvironment.Train && this.MilenixTempDataFileName.IndexOf("TRAIN") == -1)
                this.MilenixTempDataFileName = "TRAIN_" + this.MilenixTempDataFileName;

            return Path.Combine(Path.GetTempPath(), this.MilenixTempDataFileName);
        }

        /// <summary>
        /// Writes a fresh encrypted document holding the login name, a FileCreated timestamp and an
        /// empty Quotes list.
        /// </summary>
        private void BuildMilenixDataFile()
        {
            string sExtranetLoginName = string.Empty;

            this.MilenixTempDataFilePath = this.CreateMilenixTempFilePath();

            try
            {
                // Manufacturer users are identified by Windows domain and user. Others use a
                // membership-prefixed, lower-cased user ID, with the prefix chosen by whether the
                // application name contains TEST.
                if (this.AppObject.User.Manufacturer)
                {
                    // For example, user U in domain D gives "D\U".
                    sExtranetLoginName = string.Format("{0}\\{1}", System.Environment.UserDomainName, System.Environment.UserName);
                }
                else
                {
                    if (this.AppObject.AppConfig.ApplicationName.IndexOf("TEST") != -1)
                        sExtranetLoginName = string.Format("wtstestmembership:{0}", this.AppObject.User.UserID.ToString().ToLower());
                    else
                        sExtranetLoginName = string.Format("wtsmembership:{0}", this.AppObject.User.UserID.ToString().ToLower());
                }

                XmlDocument xDoc = new XmlDocument();
                XmlNode xDataNode = xDoc.AppendChild(xDoc.CreateElement("Data"));
                XmlNode xUserNode = xDataNode.AppendChild(xDoc.CreateElement("User"));

                // The creation time is written as local time in the current culture's default
                // format.
                xDataNode.Attributes.Append(xDoc.CreateAttribute("FileCreated")).AppendChild(xDoc.CreateTextNode(System.DateTime.Now.ToString()));

                xDataNode.AppendChild(xDoc.CreateElement("Quotes"));
                xUserNode.AppendChild(xDoc.CreateElement("ExtranetLoginName")).AppendChild(xDoc.CreateTextNode(sExtranetLoginName));

                // This deletes any existing file, so a rebuild always starts with an empty Quotes
                // list.
                if (File.Exists(this.MilenixTempDataFilePath))
                    File.Delete(this.MilenixTempDataFilePath);

                // Encrypted through the same helper that LoadEncryptedXML uses to read the file
                // back.
                this.SaveEncryptXML(xDoc, this.MilenixTempDataFilePath);
            }
            catch (Exception ex)
            {
                // Failures are only logged, so the user sees nothing until a later
                // AddQuoteToMilenixDataFile reports the problem.
                this.AppObject.ErrorLog.PostMessage(ex.Message, "CydeTro", ex.StackTrace);
            }
        }

        /// <summary>
        /// Rewrites one quote's entry (account name, number, bill state, branch name and series) in
        /// the encrypted temp file, rebuilding the file first if it is missing or unreadable.
        /// </summary>
        private void AddQuoteToMilenixDataFile(clsQuotation oQuote)
        {
            try
            {
                // The file is rebuilt if it has been deleted since startup.
                if (!File.Exists(this.MilenixTempDataFilePath))
                {
                    this.BuildMilenixDataFile();
                }

                XmlDocument xDoc;
                try
                {
                    xDoc = this.LoadEncryptedXML(this.MilenixTempDataFilePath);
                }
                catch
                {
                    // An unreadable file is replaced with an empty one, which drops every earlier
                    // quote entry.
                    if (File.Exists(this.MilenixTempDataFilePath))
                    {
                        File.Delete(this.MilenixTempDataFilePath);
                    }
                    this.BuildMilenixDataFile();
                    // If the rebuilt file still cannot be read, the outer catch logs the error and
                    // shows it.
                    xDoc = this.LoadEncryptedXML(this.MilenixTempDataFilePath);
                }

                XmlNode xGuys;
                XmlNode xQuotesNode = xDoc.SelectSingleNode("/Data/Quotes");
                // New quotes with an empty number all match the entry whose QuoteNumber is empty,
                // so they share and replace that one entry.
                XmlNode xQuoteNode = xQuotesNode.SelectSingleNode(string.Format("Quote[@QuoteNumber='{0}']", oQuote.QuoteNumber));
                TormeVex.Clients oClient;

                // Each quote number appears only once. An existing entry is removed and re-added
                // with current data.
                if (xQuoteNode != null)
                    xQuotesNode.RemoveChild(xQuoteNode);

                xQuoteNode = xQuotesNode.AppendChild(xDoc.CreateElement("Quote"));

                xQuoteNode.Attributes.Append(xDoc.CreateAttribute("QuoteNumber")).AppendChild(xDoc.CreateTextNode(oQuote.QuoteNumber));
                xQuoteNode.Attributes.Append(xDoc.CreateAttribute("LastUpdate")).AppendChild(xDoc.CreateTextNode(
                    System.DateTime.Now.ToString()));

                // Dealer users read billing from the local store. Manufacturer users go through
                // the main data access.
                if (!this.AppObject.User.Manufacturer)
                {
                    oClient = this.AppObject.LocalDataAccess.GetClientBilling(oQuote.ClientID);
                }
                else
                {
                    oClient = this.AppObject.DataAccess.GetClientBilling(oQuote.ClientID);
                }

                xQuoteNode.AppendChild(xDoc.CreateElement("QuoteAccountName")).AppendChild(xDoc.CreateTextNode(oClient.ClientName));
                xQuoteNode.AppendChild(xDoc.CreateElement("QuoteAccountNumber")).AppendChild(xDoc.CreateTextNode(oClient.IntegrationID));
                xQuoteNode.AppendChild(xDoc.CreateElement("QuoteAccountBillState")).AppendChild(xDoc.CreateTextNode(oClient.BillState));
                // This requires SetQuoteLocation to have run for the quote first. Otherwise the
                // indexer throws and the handler below reports it.
                xQuoteNode.AppendChild(xDoc.CreateElement("QuoteShippingBranchName")).AppendChild(xDoc.CreateTextNode(this.QuoteData[oQuote.QuotationID].Location));

                xGuys = xQuoteNode.AppendChild(xDoc.CreateElement("QuoteSeries"));
                foreach (string sSeries in this.QuoteData[oQuote.QuotationID].QuoteSeries)
                {
                    xGuys.AppendChild(xDoc.CreateElement("Series")).AppendChild(xDoc.CreateTextNode(sSeries));
                }

                this.SaveEncryptXML(xDoc, this.MilenixTempDataFilePath);
            }
            catch (Exception ex)
            {
                // Errors are both logged and shown, unlike BuildMilenixDataFile, which only logs
                // them.
                this.AppObject.ErrorLog.PostMessage(ex.Message, "CydeTro", ex.StackTrace);
                ShowMessageBox("Error writing quote to Milenix Temp file: " + ex.Message, this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        private XmlDocument LoadEncryptedXML(string FileName)
        {
            XmlDocument xDoc = new XmlDocument();

            TormeVex.Security.Encryption oEncrypt = new TormeVex.Security.Encryption();
            // Decrypt is given the file name and returns the plain XML text.
            xDoc.LoadXml(oEncrypt.Decrypt(FileName));
            oEncrypt = null;

            return xDoc;
        }

        /// <summary>
        /// Counterpart of LoadEncryptedXML. The document is serialised with XmlDocumentToString and
        /// the text is encrypted to the named file.
        /// </summary>
        private void SaveEncryptXML(XmlDocument xDocToSave, string FileName)
        {
            TormeVex.Security.Encryption oEncrypt = new TormeVex.Security.Encryption();

            oEncrypt.Encrypt(this.XmlDocumentToString(xDocToSave), FileName);

            oEncrypt = null;
        }

        /// <summary>
        /// Returns the header's RouteCode value, or null when the header is missing, unparsable or
        /// has no RouteCode. A null header throws inside the try and becomes null.
        /// </summary>
        private string GetQuoteRouteCode(TormeVex.Quotation.clsQuotation oQuote)
        {
            try
            {
                XmlDocument xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                XmlNode xRouteCode = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/RouteCode/@Value");
                if (xRouteCode != null)
                    return xRouteCode.InnerText;
                return null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Clears both price-override flags on each top-level line of the master. Child lines are
        /// not visited.
        /// </summary>
        private void RemoveCustomPricingFlags(clsLineItemMaster lim)
        {
            foreach (clsLineItem LI in lim.LineItems)
            {
                LI.OverrideCustomerPrice = false;
                LI.OverrideDealerPrice = false;
            }
        }

        private void RemoveCustomPricingFlags(clsQuotation quote)
        {
            foreach (clsLineItemMaster LIM in quote.LineItemMasters)
            {
                RemoveCustomPricingFlags(LIM);
            }
        }

        /// <summary>
        /// Adds, re-prices or removes a fixed quote discount code on qualifying lines when the
        /// quote's qualifying list value crosses 100,000 inside a fixed date window. Only ordered
        /// and change-requested quotes are considered.
        /// </summary>
        private void Prompt_100KDiscount(TormeVex.Quotation.clsQuotation oQuote)
        {
            const string DiscountCode = "2017Q2";
            var StartDate = new DateTime(2017, 03, 13);
            var EndDate = new DateTime(2017, 06, 02);
            // Defaults to server time. Ordered quotes switch to their first order date just below.
            DateTime QuoteDate = this.CurrentTime();
            bool HasExistingDiscount = false;
            double QuoteValue = 0;

            //only need to evaluate if quote was ordered or we are going to order
            if (oQuote.Status != QuoteStatus.OrderChangeRequested && oQuote.Status != QuoteStatus.Ordered)
                return;

            // An order that is already placed is judged by its first order date, not by today, so
            // a later save cannot move it into or out of the window.
            if (oQuote.Status == QuoteStatus.Ordered)
                QuoteDate = oQuote.FirstOrderDate;

            //override start date for testing
            if (this.CurrentEnvironment == FENMEROEnvironment.Test)
            {
                // In the Test environment the window opens earlier so the prompt can be exercised
                // before the live start.
                StartDate = new DateTime(2017, 03, 8);
            }
            // Both ends of the window are exclusive, so a quote dated exactly on the start or end
            // date does not qualify.
            if (!(QuoteDate > StartDate) || !(QuoteDate < EndDate))
                return;

            // Lines that are eligible or already carry the code. Each entry also keeps the line's
            // share of other custom discounts, used to cap the new amount.
            List<LineItemEligibleForQ22017Discount> LineItems = new List<LineItemEligibleForQ22017Discount>();

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                // Projection per line. ExistingCustomDiscountsPercent is the sum of the other
                // custom discounts over the dealer price; for example 18 over 900 gives 0.02. A
                // line is eligible when it is not a teutonic series (or has a forgent Category3)
                // and that share is below 0.05.
                var LineItemsOver100K =
                    from LI in LIM.LineItems.Cast<clsLineItem>()
                    select new
                    {
                        LineItem = LI,
                        ExtendedListPrice = LI.ManufacturerPrice * LI.Quantity,
                        HasNewDiscount = ((List<clsNameValueVisible>)LI.Discounts).Find(x => x.Name == DiscountCode) != null,
                        ExistingCustomDiscountsPercent = ((List<clsNameValueVisible>)LI.Discounts)
                                                         .FindAll(x => x.Custom && x.Name != DiscountCode)
                                                         .Sum(x => x.ValueD) / LI.DealerPrice,
                        EligibleForDiscount = (!LI.Series.ToLower().Contains("teutonic") || LI.Category3.ToLower().Contains("forgent"))
                                              && ((List<clsNameValueVisible>)LI.Discounts)
                                                 .FindAll(x => x.Custom && x.Name != DiscountCode)
                                                 .Sum(x => x.ValueD) / LI.DealerPrice < 0.05,
                        CustomDiscounts = from Discount in LI.Discounts.Where(Discount => Discount.Custom && Discount.Name != DiscountCode) select new { Discount }
                    };

                foreach (var LIO in LineItemsOver100K)
                {
                    //optimize prompting for discount
                    if (!HasExistingDiscount && LIO.HasNewDiscount)
                        HasExistingDiscount = true;

                    // Ineligible lines without the code are ignored completely. Ineligible lines
                    // that have it are kept so the code can be stripped from them.
                    if (!LIO.EligibleForDiscount && !LIO.HasNewDiscount)
                    {
                        continue;
                    }

                    LineItems.Add(new LineItemEligibleForQ22017Discount(LIO.LineItem, LIO.HasNewDiscount, LIO.EligibleForDiscount, LIO.ExistingCustomDiscountsPercent));
                    // The 100,000 threshold is measured on manufacturer price times quantity,
                    // summed only over lines that are eligible or already carry the discount.
                    QuoteValue += LIO.ExtendedListPrice;
                }
            }

            // A quote under the threshold, or one with no qualifying lines, offers to strip the
            // discount only when some line already has it. If no line has it, nothing happens.
            if (QuoteValue < 100000 || LineItems.Count == 0)
            {
                if (HasExistingDiscount)
                {
                    // Yes removes the code from every line that has it, eligible or not, and
                    // stages an order note saying it was removed.
                    if (ShowMessageBox("This quote no longer qualifies for the 5% discount that applies to quotes over $100,000 list. \nWould you like to remove the applied (up to) 5% discount?",
                                            this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                    {
                        // Pending order note. It is appended to the header comment at the next
                        // save.
                        QuoteData[oQuote.QuotationID].QuoteHeaderData.OrderNotes = String.Format("{0:M-d-yy h:mm tt} - {1}: Removed 5% quote discount for orders over $100,000 list.", this.CurrentTime(), this.AppObject.User.UserFullName);

                        foreach (clsLineItemMaster item in oQuote.LineItemMasters)
                        {
                            foreach (clsLineItem LI in item.LineItems)
                            {
                                if (((List<clsNameValueVisible>)LI.Discounts).Find(x => x.Name == DiscountCode) != null)
                                {
                                    clsNameValueVisible RemoveDiscount = ((List<clsNameValueVisible>)LI.Discounts).Find(x => x.Name == DiscountCode);
                                    // Adding the amount back restores the dealer price before the
                                    // discount. For example, 921.50 + 28.50 = 950.
                                    LI.DealerPrice = LI.DealerPrice + RemoveDiscount.ValueD;
                                    ((List<clsNameValueVisible>)LI.Discounts).Remove(((List<clsNameValueVisible>)LI.Discounts).Find(x => x.Name == DiscountCode));
                                    LI.CalculatePrice = true;
                                }
                            }
                        }
                    }
                    else //keep existing discount
                    {
                        // When the user keeps the discount below the threshold, ineligible lines
                        // still lose it and eligible lines are re-priced or given it.
                        foreach (LineItemEligibleForQ22017Discount LI in LineItems)
                        {
                            // Ineligible entries are in the list only because they carry the code,
                            // so the Find here always returns an entry.
                            if (!LI.EligibleForDiscount)
                            {
                                clsNameValueVisible RemoveDiscount = ((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode);
                                LI.LineItem.DealerPrice = LI.LineItem.DealerPrice + RemoveDiscount.ValueD;
                                ((List<clsNameValueVisible>)LI.LineItem.Discounts).Remove(RemoveDiscount);
                            }
                            else
                            {
                                if (((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode) != null)
                                {
                                    clsNameValueVisible RemoveDiscount = ((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode);
                                    LI.LineItem.DealerPrice = LI.LineItem.DealerPrice + RemoveDiscount.ValueD; //un-apply discount
                                    // The old discount amount is added back to the dealer price
                                    // first, so the new 5% amount is taken from the undiscounted
                                    // dealer price. For example, a dealer price of 900 with 50
                                    // removed returns to 950; at 2% existing custom discounts the
                                    // new amount is round(950 × 0.03, 2) = 28.50, leaving 921.50.
                                    RemoveDiscount.ValueD = Math.Round(LI.LineItem.DealerPrice * (0.05 - LI.ExistingCustomDiscountsPercent), 2);
                                    RemoveDiscount.OriginalValue = RemoveDiscount.ValueD.ToString();
                                    LI.LineItem.DealerPrice = LI.LineItem.DealerPrice - RemoveDiscount.ValueD; //apply new discount value
                                }
                                else //no existing discount to update - make one
                                {
                                    // The new entry is marked custom, so it stays out of the
                                    // non-custom base that ApplyDiscount and
                                    // RecalculateCustomDiscounts compute.
                                    clsNameValueVisible AddDiscount = new clsNameValueVisible();
                                    AddDiscount.ValueD = Math.Round(LI.LineItem.DealerPrice * (0.05 - LI.ExistingCustomDiscountsPercent), 2);
                                    AddDiscount.Custom = true;
                                    AddDiscount.Name = DiscountCode;
                                    AddDiscount.OriginalValue = AddDiscount.ValueD.ToString();
                                    AddDiscount.Visible = true;
                                    ((List<clsNameValueVisible>)LI.LineItem.Discounts).Add(AddDiscount);
                                    LI.LineItem.DealerPrice = LI.LineItem.DealerPrice - AddDiscount.ValueD;
                                }

                                LI.LineItem.CalculatePrice = true;
                            }
                        }
                    }
                }
            }
            else //quote is over 100K
            {
                // Over the threshold with the discount already present, lines are re-priced
                // silently and the user is not prompted again.
                if (HasExistingDiscount)
                {
                    // Ineligible lines lose the code, and eligible lines get it recalculated or
                    // added. There is no prompt and no order note on this path.
                    foreach (LineItemEligibleForQ22017Discount LI in LineItems)
                    {
                        if (!LI.EligibleForDiscount)
                        {
                            clsNameValueVisible RemoveDiscount = ((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode);
                            LI.LineItem.DealerPrice = LI.LineItem.DealerPrice + RemoveDiscount.ValueD;
                            ((List<clsNameValueVisible>)LI.LineItem.Discounts).Remove(RemoveDiscount);
                        }
                        else
                        {
                            if (((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode) != null)
                            {
                                clsNameValueVisible RemoveDiscount = ((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode);
                                LI.LineItem.DealerPrice = LI.LineItem.DealerPrice + RemoveDiscount.ValueD;
                                RemoveDiscount.ValueD = Math.Round(LI.LineItem.DealerPrice * (0.05 - LI.ExistingCustomDiscountsPercent), 2);
                                RemoveDiscount.OriginalValue = RemoveDiscount.ValueD.ToString();
                                LI.LineItem.DealerPrice = LI.LineItem.DealerPrice - RemoveDiscount.ValueD;
                            }
                            else //no existing discount to update - make one
                            {
                                clsNameValueVisible AddDiscount = new clsNameValueVisible();
                                AddDiscount.ValueD = Math.Round(LI.LineItem.DealerPrice * (0.05 - LI.ExistingCustomDiscountsPercent), 2);
                                AddDiscount.Custom = true;
                                AddDiscount.Name = DiscountCode;
                                AddDiscount.OriginalValue = AddDiscount.ValueD.ToString();
                                AddDiscount.Visible = true;
                                ((List<clsNameValueVisible>)LI.LineItem.Discounts).Add(AddDiscount);
                                LI.LineItem.DealerPrice = LI.LineItem.DealerPrice - AddDiscount.ValueD;
                            }

                            LI.LineItem.CalculatePrice = true;
                        }
                    }
                }
                else if (DialogResult.Yes == ShowMessageBox("This quote is over $100,000 list minus any existing custom discounts. \nWould you like to add the qualifying (up to) 5% discount?",
                                                                this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1))
                {
                    // A note is staged only when the user accepts here. Re-pricing an existing
                    // discount over the threshold adds no note.
                    QuoteData[oQuote.QuotationID].QuoteHeaderData.OrderNotes = String.Format("{0:M-d-yy h:mm tt} - {1}: Added 5% quote discount for orders over $100,000 list.", this.CurrentTime(), this.AppObject.User.UserFullName);
                    // Every qualifying line gets the code. Lines that already hold it are
                    // recalculated from the restored dealer price, so the amount is never stacked.
                    foreach (LineItemEligibleForQ22017Discount LI in LineItems)
                    {
                        if (((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode) != null)
                        {
                            clsNameValueVisible RemoveDiscount = ((List<clsNameValueVisible>)LI.LineItem.Discounts).Find(x => x.Name == DiscountCode);
                            LI.LineItem.DealerPrice = LI.LineItem.DealerPrice + RemoveDiscount.ValueD;
                            RemoveDiscount.ValueD = Math.Round(LI.LineItem.DealerPrice * (0.05 - LI.ExistingCustomDiscountsPercent), 2);
                            RemoveDiscount.OriginalValue = RemoveDiscount.ValueD.ToString();
                            LI.LineItem.DealerPrice = LI.LineItem.DealerPrice - RemoveDiscount.ValueD;
                        }
                        else //no existing discount to update - make one
                        {
                            clsNameValueVisible AddDiscount = new clsNameValueVisible();
                            AddDiscount.ValueD = Math.Round(LI.LineItem.DealerPrice * (0.05 - LI.ExistingCustomDiscountsPercent), 2);
                            AddDiscount.Custom = true;
                            AddDiscount.Name = DiscountCode;
                            AddDiscount.OriginalValue = AddDiscount.ValueD.ToString();
                            AddDiscount.Visible = true;
                            ((List<clsNameValueVisible>)LI.LineItem.Discounts).Add(AddDiscount);
                            LI.LineItem.DealerPrice = LI.LineItem.DealerPrice - AddDiscount.ValueD;
                        }

                        LI.LineItem.CalculatePrice = true;
                    }
                }
            }
        }

        /// <summary>
        /// Returns true to block the save after telling the user. The line test is in
        /// QuoteLinePricesNegative.
        /// </summary>
        private bool Prompt_NegativePrice(clsQuotation oQuote)
        {
            if (this.QuoteLinePricesNegative(oQuote))
            {
                string Message = "This quote contains lines that have a negative price.\nThese lines must be corrected or removed.";
                ShowMessageBox(Message, this.AppObject.AppConfig.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return true;
            }
            else
            {
                return false;
            }
        }

        private bool Prompt_VivanteMixed(clsQuotation oQuote)
        {
            // Relies on QuoteSeries set at the start of BeforeQuoteSave. Cancelled lines and NOT
            // SHIPPED subtrees are not in it.
            List<string> Series = this.QuoteData[oQuote.QuotationID].QuoteSeries;

            // The VIVANTE flag is appended even when the quote is then blocked as mixed.
            if (Series.Contains("Vivante Windows and Doors"))
                QuoteData[oQuote.QuotationID].QuoteHeaderData.Configurable29 += ";VIVANTE";

            // Vivante must be the only series on a quote. Any second series blocks the save.
            if (Series.Contains("Vivante Windows and Doors") && Series.Count > 1)
            {
                string Message = "This quote contains a mix of the following series:\n\n";
                foreach (string seriez in Series)
                {
                    // Each series goes on its own line of the message, so the user can see what
                    // has to be moved to another quote.
                    Message += seriez + "\n";
                }
                Message += "\n\nVivante Windows and Doors must be on their own quote to be ordered.";
                ShowMessageBox(Message, this.AppObject.AppConfig.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Checks the Configurable41 code against the client's CDR- discounts, offers to strip CDR-
        /// discounts on lines that do not match it, then applies or removes the code by the user's
        /// choice or by the decision already stored.
        /// </summary>
        private bool Prompt_CheckDiscountCode(clsQuotation oQuote)
        {
            string sDiscountCode;
            DialogResult Result;

            XmlDocument xDescription = new XmlDocument();

            TormeVex.DiscountInfo oDiscount = null;
            TormeVex.DiscountInfoList DiscountList;
            // Only the first CDR- discount on each top-level line is collected; see
            // GetCustomDiscountsOnQuote.
            List<string> CustomDiscounts = this.GetCustomDiscountsOnQuote(oQuote, "CDR-");

            string sCategory = null;
            string sDescription = null;
            string sQuotes = null;
            DiscountLevel eDiscountLevel = DiscountLevel.None;
            string sNotes = null;
            string sStatus = null;
            DateTime dExpiration = DateTime.MinValue;

            // Non-manufacturer users are never checked. The callers test this too, so this is a
            // second guard.
            if (!this.AppObject.User.Manufacturer)
                return true;

            // Read from the header itself, not from the pending value, so a code the user removed
            // earlier in this save is still seen until the save writes the header.
            sDiscountCode = (this.GetQuoteHeaderConfigurableFieldValue("Configurable41", oQuote) ?? string.Empty).Trim();

            // Nothing to do when there is no header code and no CDR- discount on any line.
            if (sDiscountCode == string.Empty && CustomDiscounts.Count == 0)
                return true;

            // A non-empty code must be exactly 6 characters. Declining the removal still lets the
            // code go through the lookup below, where it will not match.
            if (sDiscountCode.Length != 6 && sDiscountCode != string.Empty)
            {
                if (ShowMessageBox(string.Format("Invalid discount code entered: '{0}'\n\nWould you like to remove it?", sDiscountCode),
                        this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    this.QuoteData[oQuote.QuotationID].QuoteHeaderData.Configurable41 = string.Empty;
                    this.QuoteData[oQuote.QuotationID].DiscountStatus = clsQuoteData.DiscountStatusEnum.None;
                }
            }

            // Looked up with the workstation's current time, not with CurrentTime.
            DiscountList = this.AppObject.DataAccess.GetDiscountsForClient(oQuote.ClientID, DateTime.Now);

            // Account discounts are named "CDR-" followed by the code, so the header code is
            // matched against that prefixed name. Only the first match is used.
            var DiscountMatch = from Discount in DiscountList.Cast<TormeVex.DiscountInfo>()
                                where Discount.Name.Equals("CDR-" + sDiscountCode.ToUpper().Trim())
                                select new { Discount };

            foreach (var _Discount in DiscountMatch)
            {
                oDiscount = _Discount.Discount;
                break;
            }

            //Discounts on the lines that do not match the quote header discount
            foreach (string CustomDiscount in CustomDiscounts)
            {
                //Skip new discount code
                if (oDiscount != null && string.Equals(CustomDiscount, oDiscount.Name, StringComparison.InvariantCultureIgnoreCase))
                    continue;

                // The CDR- prefix is dropped from the name shown to the user.
                if (ShowMessageBox(string.Format("Discount ('{0}') exists on one or more lines in this quote, but is not set up in the quote header.\n\nWould you like to remove it?", CustomDiscount.Replace("CDR-", "")),
                        this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    // Removed at quote level, so every top-level line loses discounts whose name
                    // contains this one, and their dealer prices are restored.
                    this.RemoveDiscount(oQuote, CustomDiscount, DiscountLevel.Quote);
                    this.QuoteData[oQuote.QuotationID].DiscountStatus = clsQuoteData.DiscountStatusEnum.Remove;
                }
            }

            // With no header code, the check ends after the stray line discounts have been
            // handled.
            if (sDiscountCode == string.Empty)
                return true;

            if (oDiscount == null)
            {
                if (ShowMessageBox(string.Format("Discount number ('{0}') entered does not match any discounts available for this account.\n\nWould you like to remove it?", sDiscountCode),
                        this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    this.QuoteData[oQuote.QuotationID].QuoteHeaderData.Configurable41 = string.Empty;
                    this.QuoteData[oQuote.QuotationID].DiscountStatus = clsQuoteData.DiscountStatusEnum.None;
                }
                // This returns false when the code does not match any discount for the account,
                // whether or not the user removed it.
                return false;
            }

            try
            {
                // First throws if the discount ID is not in the full discount list. The outer
                // catch then offers OK or Cancel.
                TormeVex.Discounts oDiscountDetails = this.AppObject.DataAccess.GetAllDiscounts().First(x => x.DiscountID == oDiscount.ID);

                //The discount description holds the properties of the quote discount as xml
                try
                {
                    // The discount record's Description field holds XML. Description and Type are
                    // required; Category, NotesToCustomer, Quotes, Status and Expiration are
                    // optional.
                    xDescription.LoadXml(oDiscountDetails.Description);
                    // A missing Description element makes InnerText throw. The surrounding catch
                    // reports it and the dialog below still runs, with the level left at None.
                    sDescription = xDescription.SelectSingleNode("//Description").InnerText;

                    try
                    {
                        eDiscountLevel = EnumHelpers.GetEnumObjectByKey<DiscountLevel>(xDescription.SelectSingleNode("//Type").InnerText);
                    }
                    catch (Exception ex)
                    {
                        // An unreadable Type is turned into a new exception so the message names
                        // the cause. The outer handler below shows it but does not stop the
                        // prompt.
                        throw new Exception("Discount level is missing or invalid.", ex);
                    }

                    if (xDescription.SelectSingleNode("//Category") != null)
                    {
                        sCategory = xDescription.SelectSingleNode("//Category").InnerText;
                    }

                    if (xDescription.SelectSingleNode("//NotesToCustomer") != null)
                    {
                        sNotes = xDescription.SelectSingleNode("//NotesToCustomer").InnerText;
                    }

                    if (xDescription.SelectSingleNode("//Quotes") != null)
                    {
                        sQuotes = xDescription.SelectSingleNode("//Quotes").InnerText;
                    }

                    if (xDescription.SelectSingleNode("//Status") != null)
                    {
                        sStatus = xDescription.SelectSingleNode("//Status").InnerText;
                    }

                    if (xDescription.SelectSingleNode("//Expiration") != null)
                    {
                        // Parsed with the current culture. An unparsable date is reported by the
                        // catch below, and the expiration stays at its minimum value.
                        dExpiration = DateTime.Parse(xDescription.SelectSingleNode("//Expiration").InnerText);
                    }
                }
                catch (Exception ex)
                {
                    ShowMessageBox(string.Format("Error retrieving discount properties:\n\n{0}", ex.Message),
                            this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }

                //Constructed Dialog with all possible flags
                dlgMessageBox oDialog = new dlgMessageBox
                {
                    Buttons = new[] { "Yes", "Not Now", "No Remove" },
                    MessageIcon = System.Drawing.SystemIcons.Question,
                    Caption = this.AppObject.AppConfig.ApplicationName
                };

                // For a quote-level discount the user is asked to apply it to every line, unless
                // every priced line already carries it.
                if (eDiscountLevel == DiscountLevel.Quote)
                {
                    if (!this.DiscountExistsAcrossAllLines(oQuote, oDiscount.Name))
                    {
                        // The text shows the code, category, percentage, description, quotes,
                        // status, expiration and notes. The level (argument 1) is passed but not
                        // placed in the text.
                        oDialog.MessageText = string.Format("A discount has been entered for this quote but has not been applied to all Line Items.\n\nWould you like to apply it to all Lines?\n\nDiscount Code: {0}\nCategory: {8}\nPercentage: {2:P}\nDescription: {3}\nQuotes: {7}\nStatus: {4}\nExpiration: {5}\nNotes To Customer: {6}", sDiscountCode, eDiscountLevel, oDiscount.Value, sDescription, sStatus, dExpiration, sNotes, sQuotes, sCategory);
                    }
                    else
                    {
                        // When every priced line already carries the code, the status is set to
                        // Apply, which skips the dialog below on non-change orders.
                        this.QuoteData[oQuote.QuotationID].DiscountStatus = clsQuoteData.DiscountStatusEnum.Apply;
                    }

                    // Order change requests always get a prompt. The text is replaced even when
                    // every line already carries the code.
                    if (oQuote.Status == QuoteStatus.OrderChangeRequested)
                    {
                        oDialog.MessageText = string.Format("A discount has been entered for this quote.\n\nWould you like to apply it to all Lines?\n\nDiscount Code: {0}\nCategory: {8}\nPercentage: {2:P}\nDescription: {3}\nQuotes: {7}\nStatus: {4}\nExpiration: {5}\nNotes To Customer: {6}", sDiscountCode, eDiscountLevel, oDiscount.Value, sDescription, sStatus, dExpiration, sNotes, sQuotes, sCategory);
                    }
                }
                else if (eDiscountLevel == DiscountLevel.Line)
                {
                    // A line-level discount gets prompt text only for order change requests.
                    // Otherwise no message text is set.
                    if (oQuote.Status == QuoteStatus.OrderChangeRequested)
                    {
                        oDialog.MessageText = string.Format("A line level discount has been entered for this quote.\n\nWould you like to apply it to qualifying Lines?\n\nDiscount Code: {0}\nCategory: {8}\nDescription: {3}\nQuotes: {7}\nStatus: {4}\nExpiration: {5}", sDiscountCode, eDiscountLevel, oDiscount.Value, sDescription, sStatus, dExpiration, sNotes, sQuotes, sCategory);
                    }
                }

                //Check for an existing discount code - without running the prompt where applicable
                if (this.QuoteData[oQuote.QuotationID].DiscountStatus == clsQuoteData.DiscountStatusEnum.None || oQuote.Status == QuoteStatus.OrderChangeRequested)
                {
                    Result = ShowModalForm(oDialog);
                }
                else
                {
                    // A decision stored earlier in this session is replayed without asking again.
                    switch (this.QuoteData[oQuote.QuotationID].DiscountStatus)
                    {
                        case clsQuoteData.DiscountStatusEnum.Apply:
                            return this.ApplyDiscount(oQuote, oDiscount.Name, eDiscountLevel, oDiscount.Value);
                        case clsQuoteData.DiscountStatusEnum.Remove:
                            return this.RemoveDiscount(oQuote, oDiscount.Name, eDiscountLevel);
                        default:
                            return false;
                    }
                }
                // If the dialog is closed with no button, ClickedButtonText is null and the method
                // falls through to return true. "Not Now" returns false and stores nothing.
                if (oDialog.ClickedButtonText != null)
                    switch (oDialog.ClickedButtonText.ToUpper())
                    {
                        case "YES":
                            this.QuoteData[oQuote.QuotationID].DiscountStatus = clsQuoteData.DiscountStatusEnum.Apply;
                            // Yes is remembered, so later checks for this quote in the same
                            // session reapply the code without a prompt.
                            return this.ApplyDiscount(oQuote, oDiscount.Name, eDiscountLevel, oDiscount.Value);
                        case "NO REMOVE":
                            this.QuoteData[oQuote.QuotationID].DiscountStatus = clsQuoteData.DiscountStatusEnum.Remove;
                            // No Remove is remembered too, so later checks strip the code again
                            // without asking.
                            return this.RemoveDiscount(oQuote, oDiscount.Name, eDiscountLevel);
                        default:
                            return false;
                    }
            }
            catch (Exception ex)
            {
                // Choosing Cancel on an error returns false. Choosing OK lets the method continue
                // to return true.
                if (ShowMessageBox(string.Format("Error processing discount number:\n\n{0}", ex.Message),
                        this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Cancel)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Returns true, after listing their numbers, when a manufacturer user's quote still has
        /// live line masters from the parts configurator.
        /// </summary>
        private bool Prompt_ContainsOldComponentParts(clsQuotation oQuote)
        {
            if (!this.AppObject.User.Manufacturer)
                return false;

            ConfiguratorStruct oPartConfig = null;
            
            TormeVex.ConfiguratorStructList ConfiguratorList = this.AppObject.LocalDataAccess.GetAllConfigurators();
            string DialogText = "The following line(s) will need to be removed and created as new lines using the Parts series in Window and Door Products:\n";
            
            // First throws if no configurator of type 13 exists, so the null check that follows is
            // never the path taken.
            oPartConfig = ConfiguratorList.First(x => x.ConfiguratorType == 13);

            if (oPartConfig == null)
                return false;

            var OldPartsFound =
                                from LI in oQuote.LineItemMasters.Cast<clsLineItemMaster>().ToArray().AsQueryable()
                                where (LI.ConfiguratorID == oPartConfig.ConfiguratorID && LI.Quantity > 0 && LI.AllLinesCanceled == false && LI.Deleted == false)
                                select new { LineItemMaster = LI };            

            if(OldPartsFound.Count() > 0)
            {
                foreach (var LI in OldPartsFound)
                {
                    DialogText += String.Format("\n Line {0:000}", LI.LineItemMaster.Number);
                }
                ShowMessageBox(DialogText, this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return true;
            }
            
            return false;
        }

        /// <summary>
        /// For a quote-level code, removes every discount whose name contains the code from each
        /// top-level line and adds one freshly computed amount. It throws if that amount exceeds
        /// the dealer price. The Line level only shows a message and returns false.
        /// </summary>
        private bool ApplyDiscount(TormeVex.Quotation.clsQuotation oQuote, string DiscountCode, DiscountLevel DiscountLevel, float DiscountPercent)
        {
            switch (DiscountLevel)
            {
                case DiscountLevel.Quote:
                    foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
                    {
                        foreach (clsLineItem LI in LIM.LineItems)
                        {
                            //If no discounts on line, skip
                            if (LI.Discounts.Count == 0)
                                continue;

                            //Independent while loop because it's going to set the .Remove format since I can't modify lists in an iterator
                            int iDiscountIndex = 0;
                            // This loop uses an index rather than foreach because entries are
                            // removed while it walks the list. The index advances only when
                            // nothing was removed, so the entry that moves into the freed slot is
                            // still checked.
                            while (iDiscountIndex < LI.Discounts.Count)
                            {
                                // Matching is by substring without case, so the code also removes
                                // any discount whose name merely contains it.
                                clsNameValueVisible Discount = LI.Discounts[iDiscountIndex];
                                if (Discount.Name.ToUpper().Contains(DiscountCode.ToUpper()))
                                {
                                    // The removed amount is added back to the dealer price so that
                                    // reapplying the discount does not subtract it twice.
                                    LI.DealerPrice += Discount.ValueD;
                                    LI.Discounts.Remove(Discount);
                                }
                                else
                                    iDiscountIndex++; //If removing, don't increment index
                            }

                            // Lines with a zero dealer price are left without the discount. This
                            // matches DiscountExistsAcrossAllLines, which also skips them.
                            if (LI.DealerPrice == 0)
                                continue;

                            // The discount base is list price minus every non-custom discount. For
                            // example, a list price of 1000 with a 200 standard discount at a rate
                            // of 0.05 gives round(800 × 0.05, 2) = 40.
                            double BaseForDiscount = LI.ListPrice;

                            foreach (clsNameValueVisible Discount in LI.Discounts)
                            {
                                if (!Discount.Custom)
                                    BaseForDiscount = BaseForDiscount - Discount.ValueD;
                            }

                            clsNameValueVisible Discount1 = new clsNameValueVisible();
                            Discount1.Name = DiscountCode;
                            Discount1.Visible = true;
                            Discount1.Custom = true;
                            // DiscountPercent is a fraction, as the P format in the prompt
                            // implies; 0.05 means 5%.
                            Discount1.ValueD = Math.Round(BaseForDiscount * (DiscountPercent), 2);
                            Discount1.OriginalValue = Discount1.ValueD.ToString();

                            //IF ((DEALER PRICE - DISCOUNT) < 0)
                            if (LI.DealerPrice - Discount1.ValueD < 0)
                                throw new Exception(string.Format("The discount amount of ({2:C}) is greater than dealer price ({3:C}) for line {0:000}-{1}.",
                                                                LIM.Number, LI.Number, Discount1.ValueD, LI.DealerPrice));

                            // Added only after the negative check. A throw leaves this line with
                            // the old discount removed and no new one, while earlier lines keep
                            // their new discount.
                            LI.Discounts.Add(Discount1);
                            LI.CalculatePrice = true;
                            LI.DealerPrice -= Discount1.ValueD;
                        }
                    }
                    break;
                case DiscountLevel.Line:
                    ShowMessageBox("Line level discounts not set up yet.", this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Adds each matching discount amount back to the line's dealer price and removes the
        /// discount. Only top-level line items are visited, and the Line level is not handled.
        /// </summary>
        private bool RemoveDiscount(TormeVex.Quotation.clsQuotation oQuote, string DiscountCode, DiscountLevel DiscountLevel)
        {
            switch (DiscountLevel)
            {
                case DiscountLevel.Quote:
                    // If the quote carries the code as an additional quote-level discount, this
                    // returns true without touching any lines.
                    foreach (clsNamefValue Discount in oQuote.AdditionalDiscounts)
                    {
                        if (Discount.Name.ToUpper().Contains(DiscountCode.ToUpper()))
                            return true;
                    }

                    clsNameValueVisible Discount1 = new clsNameValueVisible();

                    Discount1.Name = DiscountCode;
                    Discount1.Visible = true;
                    Discount1.Custom = true;

                    //Loop through all line items and remove discount
                    foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
                    {
                        foreach (clsLineItem LI in LIM.LineItems)
                        {
                            int iDiscountIndex = 0;

                            while (iDiscountIndex < LI.Discounts.Count)
                            {
                                clsNameValueVisible Discount = LI.Discounts[iDiscountIndex];
                                if (Discount.Name.ToUpper().Contains(DiscountCode.ToUpper()))
                                {
                                    // Restores the dealer price from before the discount; for
                                    // example, 760 + 40 = 800.
                                    LI.DealerPrice += Discount.ValueD;
                                    LI.Discounts.Remove(Discount);
                                }
                                else
                                    iDiscountIndex++; //If removing, don't increment index
                            }
                        }
                    }
                    break;
                case DiscountLevel.Line:
                    ShowMessageBox("Line level discounts not set up yet.", this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Re-prices the CDR- custom discounts on one edited line master, using the client's
        /// current discount rates.
        /// </summary>
        private void RecalculateCustomDiscounts(TormeVex.Quotation.clsQuotation oQuote, TormeVex.Quotation.clsLineItemMaster oLIM)
        {
            TormeVex.DiscountInfoList DiscountList;

            if (this.AppObject.User.Manufacturer)
            {
                // Manufacturer users query the main data access, and others the local store. A
                // null list means nothing is recalculated.
                DiscountList = this.AppObject.DataAccess.GetDiscountsForClient(oQuote.ClientID, DateTime.Now);
            }
            else
            {
                DiscountList = this.AppObject.LocalDataAccess.GetDiscountsForClient(oQuote.ClientID, DateTime.Now);
            }

            if (DiscountList == null)
                return;

            foreach (clsLineItem LI in oLIM.LineItems)
            {
                // No entries are removed inside this loop, so each discount is visited exactly
                // once.
                for (int i = 0; i < LI.Discounts.Count; i++)
                {
                    clsNameValueVisible oDiscount = LI.Discounts[i];
                    // Only custom discounts whose name contains the CDR- prefix are recalculated.
                    // Other discounts are left as they are.
                    if (!oDiscount.Custom || !oDiscount.Name.Contains("CDR-"))
                        continue;

                    // Matched by full name without case, unlike ApplyDiscount's substring match.
                    var SearchForDiscount = from Discount in DiscountList.Cast<TormeVex.DiscountInfo>()
                                            where Discount.Name.Equals(oDiscount.Name, StringComparison.InvariantCultureIgnoreCase)
                                            select new { Discount };

                    // A discount no longer offered to the client is left at its old amount instead
                    // of being removed.
                    if (SearchForDiscount.FirstOrDefault() != null)
                    {
                        // This uses the same base as ApplyDiscount, list price minus non-custom
                        // discounts, so an edited line's CDR amount tracks its new list price.
                        double BaseForDiscount = LI.ListPrice;

                        foreach (clsNameValueVisible Discount in LI.Discounts)
                        {
                            if (!Discount.Custom)
                                BaseForDiscount = BaseForDiscount - Discount.ValueD;
                        }

                        TormeVex.DiscountInfo oCustomDiscount = SearchForDiscount.First().Discount;
                        // For example, a base of 800 at a rate of 0.05 gives 40.
                        double nCustomDiscount = Math.Round(BaseForDiscount * (oCustomDiscount.Value), 2);

                        // Both amounts are rounded to two places the same way, so an unchanged
                        // rate compares equal and the line is not touched.
                        if (oDiscount.ValueD == nCustomDiscount) //no change
                            continue;

                        LI.CalculatePrice = true;
                        // The dealer price moves by the difference between the old and new
                        // amounts. For example, an old amount of 40 and a new amount of 45 lower
                        // the dealer price by 5.
                        LI.DealerPrice += oDiscount.ValueD - nCustomDiscount;
                        oDiscount.ValueD = nCustomDiscount;
                        oDiscount.OriginalValue = oDiscount.ValueD.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the distinct discount names that contain SearchString, in the order they first
        /// appear, taken from top-level lines only.
        /// </summary>
        private List<string> GetCustomDiscountsOnQuote(clsQuotation oQuote, string SearchString)
        {
            List<string> lstCustomDiscounts = new List<string>();

            // An empty search string returns no discounts instead of matching every name.
            if (string.IsNullOrEmpty(SearchString))
                return lstCustomDiscounts;

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    // Only the first matching discount per line is collected. Names are compared
                    // without case and listed once each.
                    clsNameValueVisible Discount = LI.Discounts.Find(x => x.Name.ToUpper().Contains(SearchString.ToUpper()));

                    if (Discount != null)
                    {
                        if (!lstCustomDiscounts.Contains(Discount.Name))
                            lstCustomDiscounts.Add(Discount.Name);
                    }
                }
            }

            return lstCustomDiscounts;
        }

        /// <summary>
        /// Returns true when every top-level line with a non-zero dealer price has a discount named
        /// exactly as the code, ignoring case. A quote with no lines also gives true.
        /// </summary>
        private bool DiscountExistsAcrossAllLines(clsQuotation oQuote, string DiscountCode)
        {
            bool DiscountApplied = true;

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    if (LI.DealerPrice == 0)
                        continue;

                    // The comparison ignores case. Lines with a zero dealer price are skipped,
                    // matching ApplyDiscount.
                    if (((List<clsNameValueVisible>)LI.Discounts).Find(x => (String.Equals(x.Name, DiscountCode, StringComparison.OrdinalIgnoreCase))) == null)
                    {
                        return false;
                    }
                }
            }

            return DiscountApplied;
        }

        /// <summary>
        /// Returns true to block ordering once the user has been told about unapproved lines.
        /// </summary>
        private bool Prompt_NeedsLinesApproved(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            if (this.QuoteLinesNeedApproval(oQuote))
            {
                string Message = "This quote contains lines that are not approved.\nThese lines must be approved before this quote can be ordered. Send QUOTE HELP to obtain Milenix approval.";
                ShowMessageBox(Message, oAppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return true;
            }
            else
            {
                return false;
            }
        }

        private bool Prompt_PricingError(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            if (this.QuoteContainsPricingError(oQuote))
            {
                string Message = "This quote contains at least one line priced over $100,000.\n\nDo you want to continue to order this quote?";
                // Answering No cancels the order. Yes lets it continue.
                if (ShowMessageBox(Message, oAppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.No)
                    return true;
                else
                    return false;
            }
            else
            {
                return false;
            }
        }

        private bool Prompt_TwoStepOrder(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            //Accounts that are not authorized to order directly have a '-XY' suffix
            if (oQuote.ClientIntegrationID.Contains("-"))
            {
                // A hyphen anywhere in the integration ID triggers the block, not only in a
                // suffix.
                string Message = "The selected account is not authorized to place orders directly with Milenix.\nFor accurate processing, please go to the \"Sold To\" tab within the quote and change to an authorized account before sending to Milenix";
                ShowMessageBox(Message, oAppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return true;
            }
            else
                return false;
        }

        private void Prompt_ExpressLane(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oApp)
        {
            // The prompt appears only for users whose security XML has the setting with a value
            // other than 0.
            if (this.UserContainsSecurity(oApp.User, "Milenix_ExpressLane"))
            {
                string Message = "Does this order need to be expedited through Milenix Customer Support?";
                if (ShowMessageBox(Message, oApp.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    var HeaderData = QuoteData[oQuote.QuotationID].QuoteHeaderData;
                    // For example, user U appends ";U:RUSH" to the pending flags, which
                    // BeforeQuoteSaveEvent writes into Configurable29.
                    HeaderData.Configurable29 += ";" + oApp.User.UserName + ":RUSH";
                }
            }
        }

        /// <summary>
        /// Returns true only when the user answers No to ordering a quote whose location differs
        /// from their parent branch.
        /// </summary>
        private bool Prompt_OETechInTheWrongLocation(clsQuotation oQuote)
        {
            string QuoteLocation = this.QuoteData[oQuote.QuotationID].Location;

            // The check applies only to manufacturer users on a single-location quote. Mixed
            // quotes are skipped.
            if (!(this.AppObject.User.Manufacturer && QuoteLocation.ToUpper() != "MIXED"))
                return false;

            // When the branch lookup failed at startup, no warning is shown.
            if (sUserParentBranch == null)
                return false;

            // Compared without case, so "Manawa" and "MANAWA" match.
            if (sUserParentBranch.ToUpper() != this.QuoteData[oQuote.QuotationID].Location.ToUpper())
            {
                string Message = string.Format("This quote is a {0} quote, but your user account is associated with {1}.\n\n", QuoteLocation, sUserParentBranch) +
                                 "Are you sure you want to order this quote?";

                if (ShowMessageBox(Message, this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.No)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// For an order change request, lists hidden line masters from the database and can ask it
        /// to show them all. Returns true only when the user cancels.
        /// </summary>
        private bool Prompt_HiddenLines(clsQuotation oQuote)
        {
            string Message = null;
            string HiddenLines = null;
            DialogResult Result = DialogResult.Abort;

            // This runs only for manufacturer users on order-change quotes, and only when a
            // Milenix connection was configured.
            if (!(this.AppObject.User.Manufacturer && this.sConnectionStringMilenix != null && oQuote.Status == QuoteStatus.OrderChangeRequested))
                return false;

            using (SqlConnection cnn = new SqlConnection(this.sConnectionStringMilenix))
            {
                using (SqlCommand cmd = new SqlCommand("FENMERO.[Get-HiddenLineItemMasters]", cnn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    // The quote ID is passed as a hyphenated GUID string (the "D" format).
                    cmd.Parameters.Add(new SqlParameter("@QuoteID", oQuote.QuotationID.ToString("D")));

                    try
                    {
                        cnn.Open();
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            // HiddenLines stays null when no rows come back, so no prompt is
                            // shown. Query errors also leave it null.
                            if (reader.HasRows)
                            {
                                HiddenLines = string.Empty;

                                while (reader.Read())
                                {
                                    for (int i = 0; i < reader.FieldCount; i++)
                                    {
                                        if (reader.GetName(i) == "LineNumber")
                                        {
                                            // For example, line numbers 3 and 12 give "003, 012".
                                            if (HiddenLines != string.Empty)
                                                HiddenLines += string.Format(", {0:000}", reader.GetInt32(i));
                                            else
                                                HiddenLines += string.Format("{0:000}", reader.GetInt32(i));
                                        }
                                    }
                                }
                            }
                            reader.Close();
                        }
                    }
                    catch { }
                    finally
                    {
                        if (cnn.State != System.Data.ConnectionState.Closed)
                            cnn.Close();
                    }
                }
            }

            if (HiddenLines != null)
            {
                Message = string.Format("This quote has the following hidden lines:\n\n{0}\n\n", HiddenLines) +
                          "Would you like to un-hide those lines now?";

                Result = ShowMessageBox(Message, this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);

                // Cancel, or closing the box, returns true to stop the caller. Yes and No both
                // continue.
                if (Result != DialogResult.Yes && Result != DialogResult.No)
                    return true;

                if (Result == DialogResult.Yes)
                {
                    using (SqlConnection cnn = new SqlConnection(this.sConnectionStringMilenix))
                    {
                        try
                        {
                            using (SqlCommand cmd = new SqlCommand("dbo.[QuoteVerification_ShowAllLines]", cnn))
                            {
                                cmd.CommandType = CommandType.StoredProcedure;
                                cmd.Parameters.Add(new SqlParameter("@QuoteID", oQuote.QuotationID.ToString("D")));
                                cmd.Parameters.Add(new SqlParameter("@Reason", "Other"));
                                cmd.Parameters.Add(new SqlParameter("@Comments", "Verifying Quote."));
                                cmd.Parameters.Add(new SqlParameter("@Email", this.AppObject.User.Email));
                                cmd.Parameters.Add(new SqlParameter("@Name", this.AppObject.User.UserFullName));
                                cnn.Open();
                                // Errors from the show-all call are swallowed, so the method
                                // returns false whether or not the lines were unhidden.
                                cmd.ExecuteNonQuery();
                            }
                        }
                        catch { }
                        finally
                        {
                            if (cnn.State != ConnectionState.Closed)
                                cnn.Close();
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// For each top-level line with a real room, calls SetAllRoom with that room.
        /// </summary>
        private void SetLineItemLabels(clsQuotation oQuote)
        {
            string sLabel;
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    sLabel = "";
                    // A blank room or "None Assigned" leaves the line's existing labels alone.
                    if (LI.Room != "" && !LI.Room.Equals("None Assigned", StringComparison.OrdinalIgnoreCase))
                        sLabel = LI.Room;

                    if (sLabel != "")
                    {
                        LI.SetAllRoom(sLabel);
                    }
                }
            }
        }

        /// <summary>
        /// Sets the given room label on every top-level line of one master through SetAllRoom.
        /// </summary>
        private void SetAllLineItemLabels(clsLineItemMaster oLIM, string sLabel)
        {
            foreach (clsLineItem LI in oLIM.LineItems)
            {
                LI.SetAllRoom(sLabel);
            }
        }

        /// <summary>
        /// Writes the same ship date to the line and, recursively, to every child.
        /// </summary>
        private void SetAllLineItemShipDates(clsLineItem LineItem, DateTime ShipDate)
        {
            LineItem.ShipDate = ShipDate;

            foreach (clsLineItem LI in LineItem.LineItems)
            {
                this.SetAllLineItemShipDates(LI, ShipDate);
            }
        }

        /// <summary>
        /// Writes Configurable28 from GetLeadTimeGroups, and clears it when no line names a group.
        /// Errors show a message and leave the field as it was.
        /// </summary>
        private void CalculateLeadTime(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            try
            {
                Dictionary<string, int> dLeadTimeGroups = this.GetLeadTimeGroups(oQuote);
                if (dLeadTimeGroups.Count > 0)
                {
                    string sLeadGroups = string.Empty;
                    foreach (string sKey in dLeadTimeGroups.Keys)
                    {
                        // The result is "group=qty" pairs joined by '|'. For example, A=3 and B=1
                        // give "A=3|B=1".
                        sLeadGroups += "|" + sKey + "=" + dLeadTimeGroups[sKey].ToString();
                    }
                    // The loop puts a '|' before every pair, so the leading one is trimmed.
                    if (sLeadGroups[0] == '|')
                        sLeadGroups = sLeadGroups.TrimStart("|".ToCharArray());

                    UpdateQuoteHeaderConfigurableField(oQuote, "Configurable28", sLeadGroups, false);
                }
                else
                    UpdateQuoteHeaderConfigurableField(oQuote, "Configurable28", "", false);
            }
            catch (Exception ex)
            {
                ShowMessageBox(String.Format("An error has occurred while retrieving the lead time groups for this quote:\n{0}\n\nIf this error message continues to appear, please contact ProQuote Support.", ex.Message),
                    "Error Retrieving Lead Time Groups", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Sums line master quantities per group name found in each master's unit configuration.
        /// Masters without configuration are skipped.
        /// </summary>
        private Dictionary<string, int> GetLeadTimeGroups(clsQuotation oQuote)
        {
            XmlDocument xQuote = new XmlDocument();
            int iQuantity;
            XmlNodeList xLeadTimeGroups;
            Dictionary<string, int> dResult = new Dictionary<string, int>();

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                if (string.IsNullOrEmpty(LIM.UnitConfiguration))
                    continue;

                // Line master quantity is added to every group the line names, so two masters of 2
                // and 3 in group A give A=5.
                iQuantity = (int)LIM.Quantity;
                // The same XmlDocument is reloaded for each master, replacing the previous
                // content. Malformed XML throws to CalculateLeadTime's catch.
                xQuote.LoadXml(LIM.UnitConfiguration);

                //Unit configurators use 'Unit' question group, Service Order Page uses 'Service' question group
                xLeadTimeGroups = xQuote.SelectNodes("//window/questiongroups/questiongroup[(name/@Value='Unit' or name/@Value='Service Information')]/questions/question[(displayname/@Value = 'Extended Leadtime Group' and currentstringvalue/@Value != '')]");
                foreach (XmlNode xNode in xLeadTimeGroups)
                {
                    // A question can list several groups separated by commas. Empty entries are
                    // dropped.
                    foreach (string sGroup in xNode.SelectSingleNode("currentstringvalue/@Value").InnerText.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries))
                    {
                        if (dResult.ContainsKey(sGroup))
                            dResult[sGroup] += iQuantity;
                        else
                            dResult.Add(sGroup, iQuantity);
                    }
                }
            }

            return dResult;
        }

        /// <summary>
        /// Copies the route code, drop number, ship zone and comment from the quote's ship-to
        /// record into the header, the quote and its lines. The header is written back only when
        /// something changed.
        /// </summary>
        private void UpdateQuoteShippingInfo(TormeVex.Quotation.clsQuotation oQuote)
        {
            XmlDocument xQuoteHeader;
            string sRouteCode = string.Empty;
            string sDropNumber = string.Empty;
            string sShipZone = string.Empty;
            string sShipComments = string.Empty;
            Guid gShippingAddressID = Guid.Empty;
            bool bChanged = false;
            XmlNode xField = null;

            try
            {
                xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                // Without a ship ID attribute in the header, the GUID stays empty and the method
                // returns below.
                if (xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/Shipping/ShippingAddress/shipid/@Value") != null)
                {
                    // Guid.Parse throws on a malformed value, and the outer catch reports it.
                    gShippingAddressID = Guid.Parse(xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/Shipping/ShippingAddress/shipid/@Value").InnerText);
                    if (this.AppObject.User.Manufacturer)
                    {
                        // Manufacturer users read the address through the remote SQL access and
                        // others from the local store. The two return different table names.
                        using (DataSet Ds = this.AppObject.RemoteDataAccessSQL.GetClientShipping2(gShippingAddressID))
                        {
                            if (Ds.Tables.Contains("ClientsShipAddresses"))
                            {
                                var ShippingAddressInfo =
                                    from row in Ds.Tables["ClientsShipAddresses"].AsEnumerable()
                                    select new
                                    {
                                        RouteCode = row.Field<string>("RouteCode"),
                                        DropNumber = row.Field<string>("DropNumber"),
                                        ShipZone = row.Field<string>("ShipZone"),
                                        Comment = row.Field<string>("Comment")
                                    };

                                // Values are taken only when exactly one address row matches.
                                // Otherwise empty values are written.
                                if (ShippingAddressInfo.Count() == 1)
                                {
                                    var Result = ShippingAddressInfo.FirstOrDefault();
                                    sRouteCode = Result.RouteCode;
                                    sDropNumber = Result.DropNumber;
                                    sShipZone = Result.ShipZone;
                                    // A null comment becomes empty so it compares cleanly with the
                                    // header's text.
                                    sShipComments = (Result.Comment == null) ? "" : Result.Comment;
                                }
                            }
                        }
                    }
                    else
                    {
                        using (DataSet Ds = this.AppObject.LocalDataAccess.GetShippingAddressByID(gShippingAddressID))
                        {
                            if (Ds.Tables.Contains("Clients"))
                            {
                                var ShippingAddressInfo =
                                    from row in Ds.Tables["Clients"].AsEnumerable()
                                    select new
                                    {
                                        RouteCode = row.Field<string>("RouteCode"),
                                        DropNumber = row.Field<string>("DropNumber"),
                                        ShipZone = row.Field<string>("ShipZone"),
                                        Comment = row.Field<string>("Comment")
                                    };

                                if (ShippingAddressInfo.Count() == 1)
                                {
                                    var Result = ShippingAddressInfo.FirstOrDefault();
                                    sRouteCode = Result.RouteCode;
                                    sDropNumber = Result.DropNumber;
                                    sShipZone = Result.ShipZone;
                                    sShipComments = (Result.Comment == null) ? "" : Result.Comment;
                                }
                            }
                        }
                    }
                }

                // Manufacturer users are warned that route, drop and zone stay unset. Other users
                // return without a message.
                if (gShippingAddressID == Guid.Empty)
                {
                    if (this.AppObject.User.Manufacturer)
                        ShowMessageBox("No shipping address was found for this quote.\n\nRoute code, drop number and ship zone will not be set until a valid shipping address is selected.",
                            this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    return;
                }

                // Configurable30 holds the route code. A missing element is created with a "Route
                // Code" Name attribute.
                xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/Configurable30");
                if (xField != null)
                {
                    if (xField.Attributes["Value"].Value != sRouteCode)
                    {
                        xField.Attributes["Value"].Value = sRouteCode;
                        bChanged = true;
                    }
                }
                else
                {
                    xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader").AppendChild(xQuoteHeader.CreateElement("Configurable30"));
                    xField.Attributes.Append(xQuoteHeader.CreateAttribute("Value"));
                    xField.Attributes.Append(xQuoteHeader.CreateAttribute("Name"));
                    xField.Attributes["Value"].Value = sRouteCode;
                    xField.Attributes["Name"].Value = "Route Code";
                    bChanged = true;
                }

                xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/dropnumber");
                // The drop number is set on the quote whether or not the header changed.
                oQuote.DropNumber = sDropNumber;
                if (xField != null)
                {
                    if (xField.Attributes["Value"].Value != sDropNumber)
                    {
                        xField.Attributes["Value"].Value = sDropNumber;
                        bChanged = true;
                    }
                }
                else
                {
                    xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader").AppendChild(xQuoteHeader.CreateElement("dropnumber"));
                    xField.Attributes.Append(xQuoteHeader.CreateAttribute("Value"));
                    xField.Attributes["Value"].Value = sDropNumber;
                    bChanged = true;
                }

                // An empty ship zone leaves the quote and line zone IDs unchanged.
                if (sShipZone != string.Empty)
                {
                    TormeVex.Scheduling.ShippingZone oShipZone = null;

                    if (this.AppObject.User.Manufacturer)
                        oShipZone = this.AppObject.RemoteDataAccessSQL.GetShippingZoneList().Find(x => x.Name == sShipZone);
                    else
                        oShipZone = this.AppObject.LocalDataAccess.GetShippingZoneList().Find(x => x.Name == sShipZone);

                    if (oShipZone != null)
                    {
                        // The zone ID goes to the quote and to every line and child, whether or
                        // not the header text changed.
                        oQuote.ShippingZoneID = oShipZone.ShippingZoneID;

                        foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
                        {
                            foreach (clsLineItem LI in LIM.LineItems)
                            {
                                this.SetLineItemShippingZoneID(LI, oShipZone.ShippingZoneID);
                            }
                        }

                        xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/shippingzone");

                        if (xField != null)
                        {
                            if (xField.Attributes["Value"].Value != sShipZone)
                            {
                                xField.Attributes["Value"].Value = sShipZone;
                                bChanged = true;
                            }
                        }
                        else
                        {
                            xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader").AppendChild(xQuoteHeader.CreateElement("shippingzone"));
                            xField.Attributes.Append(xQuoteHeader.CreateAttribute("Value"));
                            xField.Attributes["Value"].Value = sShipZone;
                            bChanged = true;
                        }
                    }
                    else if (AppObject.User.Manufacturer)
                    {
                        ShowMessageBox(String.Format("No corresponding shipping zone record was found for '{0}'.\n\nShip zone will not be set until a valid ship zone is selected on the account.", sShipZone),
                            this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    }
                }

                //Shipping Instructions/Comments
                xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/Shipping/ShippingAddress/shipcomment/@Value");
                // Unlike the other fields, a missing shipcomment element is not created.
                if (xField != null)
                {
                    if (xField.InnerText != sShipComments)
                    {
                        xField.InnerText = sShipComments;
                        bChanged = true;
                    }
                }

                // The header is rewritten and marked changed only if some value differed.
                if (bChanged)
                {
                    oQuote.QuoteHeader.QuoteHeaderXML = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                    oQuote.QuoteHeaderFieldsChanged = true;
                    // LastQuoteHeaderChange uses local time, not CurrentTime.
                    oQuote.LastQuoteHeaderChange = DateTime.Now;
                }
            }
            catch (Exception ex)
            {
                ShowMessageBox(String.Format("Error updating shipping information in Milenix Info:\n\n{0}", ex.Message),
                    this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Reconciles the quote's shipping address and method with its special lines. A JSD or EXP
        /// line supplies the ship-to; with neither, an express-style method is put back to the
        /// client default or a qualifying quote moves to its express default; with both, the user
        /// is only warned.
        /// </summary>
        private void UpdateQuoteShippingAddress(clsQuotation oQuote)
        {
            clsLineItemMaster jsdLIM = null;
            clsLineItemMaster expLIM = null;
            clsLineItemMaster crossLine;
            TormeVex.ShippingMethodList AddressMethods;
            TormeVex.Scheduling.ShippingMethod jobsiteShippingMethod = null;
            TormeVex.Scheduling.ShippingMethod currentShippingMethod = null;
            bool crossLineAdded = false;
            bool isShippingExpress = false;
            string DefaultShipping = null;
            // Configurable44 holds "True" when the quote uses the client's default address. A
            // missing value counts as false.
            var IsUsingDefaultAddress = bool.Parse(this.GetQuoteHeaderFieldValue("Configurable44", oQuote) ?? "false");
            // Also returns the client's express default method name through DefaultShipping. An
            // empty name means the quote does not qualify.
            var qualifiesForExpress = this.QuoteQualifiesForExpress(oQuote, ref DefaultShipping);

            //Check for special lines added to the quote
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                // Line masters with zero quantity are ignored, so removed JSD and EXP lines do not
                // count.
                if (LIM.Quantity == 0)
                    continue;

                //Jobsite Delivery and Express Shipping Charges
                if (LIM.LineItems.Count > 0)
                {
                    //Sometimes EXPRESS and JSD Lines remain on a quote even after they are canceled
                    if (((clsLineItem)LIM.LineItems[0]).Canceled == CanceledStatus.Cancelled)
                    {
                        continue;
                    }

                    // The first line item's product code marks the special line. A later master
                    // with the same code replaces an earlier one.
                    switch (((clsLineItem)LIM.LineItems[0]).ProductCode)
                    {
                        case "JSD":
                            jsdLIM = LIM;
                            break;
                        case "EXP":
                            expLIM = LIM;
                            break;
                        default:
                            break;
                    }
                }
                else
                {
                    // A line master with no line items disqualifies the quote from express.
                    qualifiesForExpress = false;
                }
            }

            // quoteShippingInfo must be set here. A null value throws to the caller.
            if (AppObject.User.Manufacturer)
                AddressMethods = AppObject.DataAccess.GetShippingMethods(oQuote.quoteShippingInfo.ClientShippingRecordID, false);
            else
                AddressMethods = AppObject.LocalDataAccess.GetShippingMethods(oQuote.quoteShippingInfo.ClientShippingRecordID, false);

            jobsiteShippingMethod = AddressMethods.FirstOrDefault(method => (method.Name.ToUpper().Contains("JOBSITE")));
            // Null when the quote's method is not offered for this address, which turns off the
            // express-style test below.
            currentShippingMethod = AddressMethods.FirstOrDefault(method => method.ShippingMethodID == oQuote.ShippingMethodID);

            // This expects method names to be at least 3 characters. Express, USPS and jobsite
            // methods all count as express-style shipping.
            if (currentShippingMethod != null &&
                (currentShippingMethod.Name.ToUpper().Trim().Substring(0, 3) == "EXP" ||
                 currentShippingMethod.Name.ToUpper().Contains("USPS") ||
                 currentShippingMethod.Name.ToUpper().Contains("JOBSITE")))
            {
                isShippingExpress = true;
            }

            // With neither special line present, an express-style method is reset to the client's
            // default, or a qualifying quote is moved to its default express method.
            if (expLIM == null && jsdLIM == null)
            {
                // Read through DataAccess for every user type, unlike the method lookups above.
                var clientInfo = AppObject.DataAccess.GetClientShipping(oQuote.ClientID);

                //Orders not qualifying for express default back to the previous address/shipping method
                if (!qualifiesForExpress)
                {
                    if (isShippingExpress)
                    {
                        try
                        {
                        if (clientInfo.Tables.Count > 0)
                        {
                            // This selects the default ship address that has a default method.
                            // Only the first such row is used.
                            var ShipAddress = clientInfo.Tables[0].Select("DefaultShipAddress = 1 AND DefaultShippingMethodID <> ''");

                            if (ShipAddress.Count() != 0)
                            {
                                    foreach (var method in AddressMethods)
                                    {
                                        // The default address is applied only if its default
                                        // method is one of those available for the current
                                        // address.
                                        if (method.ShippingMethodID == (Guid)ShipAddress[0]["DefaultShippingMethodID"])
                                        {
                                            //Use defaults. Leave everything blank.
                                            oQuote.quoteShippingInfo.Name = ShipAddress[0]["Name"].ToString();
                                            oQuote.quoteShippingInfo.Address1 = ShipAddress[0]["Address1"].ToString();
                                            oQuote.quoteShippingInfo.Address2 = ShipAddress[0]["Address2"].ToString();
                                            oQuote.quoteShippingInfo.Address3 = ShipAddress[0]["Address3"].ToString();
                                            oQuote.quoteShippingInfo.City = ShipAddress[0]["City"].ToString();
                                            oQuote.quoteShippingInfo.State = ShipAddress[0]["State"].ToString();
                                            oQuote.quoteShippingInfo.PostalCode = ShipAddress[0]["Zip"].ToString();
                                            oQuote.quoteShippingInfo.County = ShipAddress[0]["County"].ToString();
                                            oQuote.quoteShippingInfo.Country = ShipAddress[0]["Country"].ToString();
                                            oQuote.quoteShippingInfo.Phone = ShipAddress[0]["Phone"].ToString();
                                            oQuote.quoteShippingInfo.MobilePhone = ShipAddress[0]["MobilePhone"].ToString();
                                            oQuote.quoteShippingInfo.Fax = ShipAddress[0]["Fax"].ToString();
                                            oQuote.quoteShippingInfo.Email = ShipAddress[0]["Email"].ToString();
                                            oQuote.quoteShippingInfo.AddressOverride = false;
                                            oQuote.quoteShippingInfo.ClientShippingRecordID = (Guid)ShipAddress[0]["ID"];
                                            // Writes the restored address into the header before
                                            // any method change.
                                            UpdateQuoteHeaderShippingAddress(oQuote);

                                            //use default
                                            if (!IsUsingDefaultAddress)
                                            {
                                                // The method is changed, and the user told, only
                                                // when the header says the quote is not on the
                                                // default address.
                                                this.UpdateQuoteHeaderShippingMethod(oQuote, method.ShippingMethodID, method.Name);
                                                ShowMessageBox("The Job Site or Express Shipping line item has been either removed or cancelled.\n\nShipping Method on this quote has been reset to " + method.Name.Trim() + ".\n\nPlease verify your shipping method and shipping address information.", "Milenix ProQuote", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
                                            }
                                            break;
                                        }
                                    }                                
                            }
                        }
                    }
                        catch { };
                    }
                }
                else
                {
                    // A quote on the default address keeps its method.
                    if (!IsUsingDefaultAddress)
                    {
                        //Check to see if current address has different shipping method on it
                        if (currentShippingMethod != null && clientInfo.Tables[0].Select(string.Format("ID = '{0}' AND (DefaultShippingMethodID IS NULL OR DefaultShippingMethodID = '{1}')",
                            oQuote.quoteShippingInfo.ClientShippingRecordID, currentShippingMethod.ShippingMethodID)).Length == 0)
                        {
                            return;
                        }

                        // The client's express default is preferred, then the fixed express
                        // method. The third lookup repeats the second.
                        var blackList = AddressMethods.FirstOrDefault(method => string.Equals(method.Name, DefaultShipping, StringComparison.InvariantCultureIgnoreCase))
                                        ?? AddressMethods.FirstOrDefault(method => string.Equals(method.Name, ExpressDefaultShippingMethod, StringComparison.InvariantCultureIgnoreCase))
                                        ?? AddressMethods.FirstOrDefault(method => string.Equals(method.Name, ExpressDefaultShippingMethod, StringComparison.InvariantCultureIgnoreCase));

                        if (blackList == null)
                        {
                            return;
                        }

                        //If quote is ordered, tell them that the order switched to the default shipping method
                        if (oQuote.Status == QuoteStatus.Ordered && currentShippingMethod != blackList)
                        {
                            // Ordered quotes get a notice. For other quotes the switch happens
                            // silently.
                            ShowMessageBox("This order is now eligible for automatic ground shipping (" + blackList.Name + ").", "Milenix ProQuote", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
                        }

                        // UpdateQuoteHeaderShippingMethod also sets the method on every line and
                        // marks the lines dirty where it differed.
                        if (currentShippingMethod != blackList)
                            this.UpdateQuoteHeaderShippingMethod(oQuote, blackList.ShippingMethodID, blackList.Name);
                    }
                }
            }
            else if (expLIM != null && jsdLIM != null)
            {
                // A quote with both lines is only warned about. Neither address is applied.
                ShowMessageBox("Quote contains both the Jobsite and Express lines. Only one can exist.\n\nPlease remove one and create another quote if you must ship some lines differently.",
                    "Milenix ProQuote", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
            else
            {
                // When only one special line exists, its ship-to answers replace the quote
                // shipping address.
                if (expLIM != null)
                    crossLine = expLIM;
                else
                {
                    crossLine = jsdLIM;
                    // crossLineAdded marks the jobsite case. Below, it forces the shipping method
                    // to jobsite delivery.
                    crossLineAdded = true;
                }

                XmlDocument oUnitConfig = new XmlDocument();

                string sShipName = string.Empty;
                string sShipAddress1 = string.Empty;
                string sShipAddress2 = string.Empty;
                string sShipOther = string.Empty;
                string sShipCity = string.Empty;
                string sShipState = string.Empty;
                string sShipZip = string.Empty;
                string sShipCountry = string.Empty;
                string sShipPhone = string.Empty;
                string sShipMethod = string.Empty;

                //Go through the unit config ship to tab and get shipping information
                oUnitConfig.LoadXml(crossLine.UnitConfiguration);

                // Only visible questions with a value are read. Answers with unknown IDs are
                // ignored.
                foreach (XmlNode xShipAddress in oUnitConfig.SelectNodes("windowgroup/windowsets/windowset/windows/window/questiongroups/questiongroup/questions/question[visible/@Value='True' and currentstringvalue/@Value != '']"))
                {
                    // Question IDs are compared in upper case to match the case labels below.
                    string questionid = xShipAddress.SelectSingleNode("id/@Value").InnerText.ToUpper();
                    string currentstringvalue = xShipAddress.SelectSingleNode("currentstringvalue/@Value").InnerText;

                    switch (questionid)
                    {
                        //Name
                        case "2272DB1C-057B-4124-AE47-F2E5EDD58E4B":
                        case "EA6EA820-2069-4E19-BB31-6FC4FF5BF674":
                            sShipName = currentstringvalue;
                            break;

                        //Company name
                        case "F10BA54C-7713-42F5-AD92-9E4E48AB91DC":
                            // The company name goes in front of any name already read. If the name
                            // question comes later, it replaces this combined value.
                            sShipName = currentstringvalue + " / " + sShipName;
                            break;

                        //Address1 - Jobsite
                        case "8A414185-CEE4-4085-A460-20F503D7E324":
                        //Address1 - Express
                        case "DE21074A-83FE-44E6-A3FF-15238D7441EA":
                            sShipAddress1 = currentstringvalue;
                            break;

                        //Address2 - Jobsite
                        case "51C378EF-ACF8-4E37-9164-1EBCDB60B9E0":
                        //Addresss2 - Express
                        case "B85A317E-27B7-4DA1-84B7-D92748A2289D":
                            sShipAddress2 = currentstringvalue;
                            break;

                        case "36CD1936-4943-4F43-9A7C-E9D8A7951C55":
                            sShipOther = currentstringvalue;
                            break;

                        //City
                        case "865EEEA2-402B-4EC8-8469-456F8984C4C0":
                        case "A1DF136F-4DEA-4228-A297-9F1A90276E56":
                            sShipCity = currentstringvalue;
                            break;

                        //State
                        case "09318A0D-75A2-4FCF-BF8F-AB09AB326752":
                        case "9BBF3C0B-7F5C-4F87-8AE5-98154156DFA2":
                            sShipState = currentstringvalue;
                            break;

                        //Zip
                        case "64C42525-1D6E-48E0-BA8F-F2D9C9D92BCE":
                        case "3942EBAE-83E4-4CF4-B8E7-4E39FD90DD38":
                            sShipZip = currentstringvalue;
                            break;

                        //Country
                        case "035949C1-F987-47F3-A486-7E1080271A06":
                        case "DD35551D-9DBE-4401-B217-4C6BEBC1A11B":
                            sShipCountry = currentstringvalue;
                            break;

                        //Phone
                        case "62FA7043-A56C-460E-85B1-DD8025CBECDC":
                        case "14E81F27-1496-42C7-8FE3-7137C4B7BD79":
                            sShipPhone = currentstringvalue;
                            break;

                        //Express shipping method
                        case "11087BD7-50D1-4544-8053-8584FF7E0B25":
                            sShipMethod = currentstringvalue;

                            // Answers from the express line are mapped to method names. Unlisted
                            // answers are kept as they are and may match no method.
                            switch (sShipMethod.ToUpper())
                            {
                                case "CUSTOMER PICK UP":
                                    sShipMethod = "Customer Pick Up";
                                    break;
                                case "2ND DAY DELIVERY":
                                    sShipMethod = "Express - 2nd Day";
                                    break;
                                case "OVERNIGHT":
                                    sShipMethod = "Express - Overnight";
                                    break;
                                case "REGULAR":
                                    sShipMethod = ExpressDefaultShippingMethod;
                                    break;
                                case "SATURDAY AM":
                                    sShipMethod = "Express - Saturday AM";
                                    break;
                                case "STANDARD MAIL (USPS)":
                                    sShipMethod = "Standard Mail (USPS)";
                                    break;
                                case "COMMON CARRIER":
                                    sShipMethod = "Common Carrier";
                                    break;
                            }
                            break;
                        default:
                            break;
                    }
                }

                //Prefill Header Topmost Shipping Information
                oQuote.quoteShippingInfo.Name = sShipName;
                oQuote.quoteShippingInfo.Address1 = sShipAddress1;
                oQuote.quoteShippingInfo.Address2 = sShipAddress2;
                oQuote.quoteShippingInfo.Address3 = string.Empty;
                oQuote.quoteShippingInfo.City = sShipCity;
                oQuote.quoteShippingInfo.State = sShipState;
                oQuote.quoteShippingInfo.PostalCode = sShipZip;
                oQuote.quoteShippingInfo.Country = sShipCountry;
                oQuote.quoteShippingInfo.Phone = sShipPhone;
                // The override flag marks the address as typed in, not the client's record.
                oQuote.quoteShippingInfo.AddressOverride = true;
                oQuote.quoteShippingInfo.Address3 = "";
                oQuote.quoteShippingInfo.County = "";
                oQuote.quoteShippingInfo.MobilePhone = "";
                oQuote.quoteShippingInfo.Email = "";
                oQuote.quoteShippingInfo.Fax = "";

                // Writes the new ship-to into the header's ShippingAddress fields. A header
                // without that node is left unchanged.
                UpdateQuoteHeaderShippingAddress(oQuote);

                //Automatically set matching Shipping Methods
                if (!IsUsingDefaultAddress)
                {
                    if (AddressMethods != null)
                    {
                        // For a jobsite line the answered method is ignored and the jobsite
                        // delivery method is used instead.
                        if (crossLineAdded)
                            sShipMethod = "JOBSITE DELIVERY";

                        foreach (TormeVex.Scheduling.ShippingMethod Method in AddressMethods)
                        {
                            // Methods are matched by trimmed name without case, and the first
                            // match is applied.
                            if (Method.Name.Trim().ToUpper() == sShipMethod.Trim().ToUpper())
                            {
                                this.UpdateQuoteHeaderShippingMethod(oQuote, Method.ShippingMethodID, Method.Name);
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when the quote does not override its address, or when the override matches
        /// the client's default address field by field. If an exception occurs, the value reached
        /// so far is returned: true before the override flag is read, false after.
        /// </summary>
        private bool IsDefaultShippingAddress(TormeVex.Quotation.clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            bool bDefaultShipping = true;

            try
            {
                // A quote not marked as overriding counts as default without any lookup.
                bDefaultShipping = !oQuote.quoteShippingInfo.AddressOverride;

                if (!bDefaultShipping)
                {
                    DataSet clientInfo;
                    if (oAppObject.User.Manufacturer)
                        clientInfo = oAppObject.DataAccess.GetClientShipping(oQuote.ClientID);
                    else
                        clientInfo = oAppObject.LocalDataAccess.GetClientShipping(oQuote.ClientID);

                    if (clientInfo.Tables.Count > 0)
                    {
                        var ShipAddress = clientInfo.Tables[0].Select("DefaultShipAddress = 1 AND DefaultShippingMethodID <> ''");

                        if (ShipAddress.Count() != 0)
                        {
                            TormeVex.ShippingMethodList clientShippingMethods;
                            if (oAppObject.User.Manufacturer)
                                clientShippingMethods = oAppObject.DataAccess.GetShippingMethods(oQuote.quoteShippingInfo.ClientShippingRecordID, false);
                            else
                                clientShippingMethods = oAppObject.LocalDataAccess.GetShippingMethods(oQuote.quoteShippingInfo.ClientShippingRecordID, false);

                            foreach (TormeVex.Scheduling.ShippingMethod method in clientShippingMethods)
                            {
                                // Only the default address whose default method is offered for the
                                // quote's current address record is compared.
                                if (method.ShippingMethodID == (Guid)ShipAddress[0]["DefaultShippingMethodID"])
                                {
                                    // Both sides are lower-cased, so the address matches whatever its case.
                                    if (oQuote.quoteShippingInfo.Name.ToLower() == ShipAddress[0]["Name"].ToString().ToLower() &&
                                        oQuote.quoteShippingInfo.Address1.ToLower() == ShipAddress[0]["Address1"].ToString().ToLower() &&
                                        oQuote.quoteShippingInfo.Address2.ToLower() == ShipAddress[0]["Address2"].ToString().ToLower() &&
                                        oQuote.quoteShippingInfo.Address3.ToLower() == ShipAddress[0]["Address3"].ToString().ToLower() &&
                                        oQuote.quoteShippingInfo.City.ToLower() == ShipAddress[0]["City"].ToString().ToLower() &&
                                        oQuote.quoteShippingInfo.State.ToLower() == ShipAddress[0]["State"].ToString().ToLower() &&
                                        oQuote.quoteShippingInfo.PostalCode.ToLower() == ShipAddress[0]["Zip"].ToString().ToLower())
                                    {
                                        bDefaultShipping = true;
                                    }
                                    // The loop stops at the matching method whether or not the
                                    // address matched.
                                    break;
                                }
                            }
                        }
                    }

                }
            }
            catch { }
            return bDefaultShipping;
        }

        private void UpdateLineItemShippingMethod(clsLineItem oLI, clsQuotation oQuote)
        {
            // Any difference marks the quote's lines dirty, which locks saves of an ordered quote.
            if (oLI.ShippingMethodID != oQuote.ShippingMethodID)
            {
                this.QuoteData[oQuote.QuotationID].HasDirtyLines = true;
            }
            // Assigned even when equal; only the dirty flag depends on the comparison.
            oLI.ShippingMethodID = oQuote.ShippingMethodID;

            foreach (clsLineItem LI in oLI.LineItems)
            {
                this.UpdateLineItemShippingMethod(LI, oQuote);
            }
        }

        /// <summary>
        /// Aligns every line's shipping branch with the header branch, resolving the mixed header
        /// branches as below.
        /// </summary>
        private void UpdateAllLinesShippingBranch(clsQuotation oQuote)
        {
            Guid ShippingBranchID = oQuote.ShippingBranchID;
            bool SetToManufacturingBranch = false;
            // Mixed-from headers are resolved to a real branch for the lines. Mixed-from-both
            // sends each line to its own manufacturing branch.
            switch (this.ShippingBranches.Find(Y => Y.ShippingBranchID == ShippingBranchID).Name.ToUpper())
            {
                case "MIXED FROM BRADEDOR":
                    // Lines under a mixed-from-Bradedor header get the plain Bradedor branch.
                    // Mixed from Manawa works the same way.
                    ShippingBranchID = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "BRADEDOR").ShippingBranchID;
                    break;
                case "MIXED FROM MANAWA":
                    ShippingBranchID = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "MANAWA").ShippingBranchID;
                    break;
                case "MIXED FROM BOTH":
                    SetToManufacturingBranch = true;
                    break;
            }

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    this.UpdateLineItemShippingBranch(LI, oQuote.QuotationID, ShippingBranchID, SetToManufacturingBranch);
                }
            }
        }

        private void UpdateLineItemShippingBranch(clsLineItem oLI, Guid QuoteID, Guid ShippingBranchID, bool SetToManufacturingBranch)
        {
            // Lines already on NOT SHIPPED keep that branch, and so do their children.
            if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == oLI.ShippingBranchID && Y.Name.ToUpper() == "NOT SHIPPED") != null)
                return;

            if (!SetToManufacturingBranch)
            {
                if (oLI.ShippingBranchID != ShippingBranchID)
                {
                    this.QuoteData[QuoteID].HasDirtyLines = true;
                }
                oLI.ShippingBranchID = ShippingBranchID;
            }
            else
            {
                if (oLI.ShippingBranchID != oLI.ManufacturingBranchID)
                {
                    this.QuoteData[QuoteID].HasDirtyLines = true;
                }
                oLI.ShippingBranchID = oLI.ManufacturingBranchID;
            }

            foreach (clsLineItem LI in oLI.LineItems)
                this.UpdateLineItemShippingBranch(LI, QuoteID, ShippingBranchID, SetToManufacturingBranch);
        }

        /// <summary>
        /// Sets the quote's branch ID and mirrors it into the header's shippingbranch field. Errors
        /// are swallowed.
        /// </summary>
        private void UpdateQuoteHeaderShippingBranch(clsQuotation oQuote, TormeVex.ShippingBranch oShippingBranch)
        {
            try
            {
                oQuote.ShippingBranchID = oShippingBranch.ShippingBranchID;

                XmlDocument xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                string sQuoteHeader;

                XmlNode xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/shippingbranch");
                if (xField != null)
                {
                    // The header is rewritten only when the stored ID differs. A header without
                    // the field is left unchanged apart from the quote property.
                    if (xField.Attributes["Value"].Value != oShippingBranch.ShippingBranchID.ToString())
                    {
                        xField.Attributes["Value"].Value = oShippingBranch.ShippingBranchID.ToString();
                        xField.Attributes["Name"].Value = oShippingBranch.Name;

                        sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                        oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                        oQuote.QuoteHeaderFieldsChanged = true;
                        oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Sets the method on the quote and all lines first, then on the header. A header failure
        /// is ignored, but the changes already made to the lines stay.
        /// </summary>
        private void UpdateQuoteHeaderShippingMethod(clsQuotation oQuote, Guid ShippingMethodID, string ShippingMethodName)
        {
            oQuote.ShippingMethodID = ShippingMethodID;
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                    this.UpdateLineItemShippingMethod(LI, oQuote);
            }

            try
            {
                XmlDocument xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                string sQuoteHeader;

                XmlNode xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/shippingmethod");
                if (xField != null)
                {
                    if (xField.Attributes["Value"].Value != ShippingMethodID.ToString())
                    {
                        xField.Attributes["Value"].Value = ShippingMethodID.ToString();
                        xField.Attributes["Name"].Value = ShippingMethodName;

                        sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                        oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                        oQuote.QuoteHeaderFieldsChanged = true;
                        oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Copies the quote's shipping info into the header's ShippingAddress node. A missing child
        /// element stops the update before anything is written back.
        /// </summary>
        private void UpdateQuoteHeaderShippingAddress(clsQuotation oQuote)
        {
            string Name = oQuote.quoteShippingInfo.Name;
            string Address1 = oQuote.quoteShippingInfo.Address1;
            string Address2 = oQuote.quoteShippingInfo.Address2;
            string Address3 = oQuote.quoteShippingInfo.Address3;
            string City = oQuote.quoteShippingInfo.City;
            string State = oQuote.quoteShippingInfo.State;
            string PostalCode = oQuote.quoteShippingInfo.PostalCode;
            string Country = oQuote.quoteShippingInfo.Country;
            string Phone = oQuote.quoteShippingInfo.Phone;
            bool gModifyAddress = oQuote.quoteShippingInfo.AddressOverride;

            string County = oQuote.quoteShippingInfo.County;
            string MobilePhone = oQuote.quoteShippingInfo.MobilePhone;
            string Email = oQuote.quoteShippingInfo.Email;
            string Fax = oQuote.quoteShippingInfo.Fax;

            try
            {
                XmlDocument xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                string sQuoteHeader;

                XmlNode xAddress = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/Shipping/ShippingAddress");
                if (xAddress != null)
                {
                    //User Shipping Information
                    xAddress.SelectSingleNode("name").Attributes["Value"].Value = Name;
                    xAddress.SelectSingleNode("address1").Attributes["Value"].Value = Address1;
                    xAddress.SelectSingleNode("address2").Attributes["Value"].Value = Address2;
                    xAddress.SelectSingleNode("address3").Attributes["Value"].Value = Address3;
                    xAddress.SelectSingleNode("city").Attributes["Value"].Value = City;
                    xAddress.SelectSingleNode("state").Attributes["Value"].Value = State;
                    xAddress.SelectSingleNode("zip").Attributes["Value"].Value = PostalCode;
                    xAddress.SelectSingleNode("country").Attributes["Value"].Value = Country;
                    xAddress.SelectSingleNode("phone").Attributes["Value"].Value = Phone;
                    xAddress.SelectSingleNode("modifyaddress").Attributes["Value"].Value = gModifyAddress.ToString();
                    xAddress.SelectSingleNode("county").Attributes["Value"].Value = County;
                    xAddress.SelectSingleNode("mobilephone").Attributes["Value"].Value = MobilePhone;
                    xAddress.SelectSingleNode("email").Attributes["Value"].Value = Email;
                    xAddress.SelectSingleNode("fax").Attributes["Value"].Value = Fax;

                    sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                    oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                    oQuote.QuoteHeaderFieldsChanged = true;
                    oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                }
            }
            catch { }
        }

        /// <summary>
        /// Copies the quote's billing info into the header's BillingAddress node, including the
        /// integration ID. A missing child stops the update before it is written back.
        /// </summary>
        private void UpdateQuoteHeaderBillingAddress(clsQuotation oQuote)
        {
            string Name = oQuote.QuoteBillingInfo.Name;
            string Address1 = oQuote.QuoteBillingInfo.Address1;
            string Address2 = oQuote.QuoteBillingInfo.Address2;
            string Address3 = oQuote.QuoteBillingInfo.Address3;
            string City = oQuote.QuoteBillingInfo.City;
            string State = oQuote.QuoteBillingInfo.State;
            string PostalCode = oQuote.QuoteBillingInfo.PostalCode;
            string Country = oQuote.QuoteBillingInfo.Country;
            string Phone = oQuote.QuoteBillingInfo.Phone;
            bool gModifyAddress = oQuote.QuoteBillingInfo.AddressOverride;
            string County = oQuote.QuoteBillingInfo.County;
            string MobilePhone = oQuote.QuoteBillingInfo.MobilePhone;
            string Email = oQuote.QuoteBillingInfo.Email;
            string Fax = oQuote.QuoteBillingInfo.Fax;
            string IntegrationID = oQuote.QuoteBillingInfo.IntegrationID;

            try
            {
                XmlDocument xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                string sQuoteHeader;

                XmlNode xAddress = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/Billing/BillingAddress");
                if (xAddress != null)
                {
                    xAddress.SelectSingleNode("name").Attributes["Value"].Value = Name;
                    xAddress.SelectSingleNode("address1").Attributes["Value"].Value = Address1;
                    xAddress.SelectSingleNode("address2").Attributes["Value"].Value = Address2;
                    xAddress.SelectSingleNode("address3").Attributes["Value"].Value = Address3;
                    xAddress.SelectSingleNode("city").Attributes["Value"].Value = City;
                    xAddress.SelectSingleNode("state").Attributes["Value"].Value = State;
                    xAddress.SelectSingleNode("zip").Attributes["Value"].Value = PostalCode;
                    xAddress.SelectSingleNode("county").Attributes["Value"].Value = County;
                    xAddress.SelectSingleNode("country").Attributes["Value"].Value = Country;
                    xAddress.SelectSingleNode("phone").Attributes["Value"].Value = Phone;
                    xAddress.SelectSingleNode("mobilephone").Attributes["Value"].Value = MobilePhone;
                    xAddress.SelectSingleNode("email").Attributes["Value"].Value = Email;
                    xAddress.SelectSingleNode("fax").Attributes["Value"].Value = Fax;
                    xAddress.SelectSingleNode("integrationid").Attributes["Value"].Value = IntegrationID;
                    xAddress.SelectSingleNode("modifyaddress").Attributes["Value"].Value = gModifyAddress.ToString();

                    sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                    oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                    oQuote.QuoteHeaderFieldsChanged = true;
                    oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                }
            }
            catch { }
        }

        /// <summary>
        /// Sets or appends one header configurable field, creating it with a Name equal to the
        /// field name when it is missing. A null value is treated as empty.
        /// </summary>
        private void UpdateQuoteHeaderConfigurableField(clsQuotation oQuote, string FieldName, string Value, bool Append)
        {
            XmlDocument xQuoteHeader;
            string sQuoteHeader;
            bool bChanged = false;
            if (Value == null)
                Value = string.Empty;

            try
            {
                xQuoteHeader = this.GetQuoteHeaderXML(oQuote);

                // FieldName goes into the XPath as is, so it must be a plain element name.
                XmlNode xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/" + FieldName);

                if (xField != null)
                {
                    // Appending to an empty value becomes a plain set, so no leading line break is
                    // written.
                    if (string.IsNullOrEmpty(xField.Attributes["Value"].Value))
                        Append = false;

                    if (!Append)
                    {
                        // An unchanged value leaves the header and its change flags untouched.
                        if (xField.Attributes["Value"].Value != Value)
                        {
                            xField.Attributes["Value"].Value = Value;
                            bChanged = true;
                        }
                    }
                    else
                    {
                        // In append mode the value is added on a new line every time, even if it
                        // repeats the existing text.
                        xField.Attributes["Value"].Value = xField.Attributes["Value"].Value + "\r\n" + Value;
                        // For example, an existing "A" with "B" appended becomes "A", a CRLF line
                        // break, then "B".
                        bChanged = true;
                    }
                }
                else
                {
                    // A header without a QuoteHeader node makes this throw, and the catch drops
                    // the update.
                    xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader").AppendChild(xQuoteHeader.CreateElement(FieldName));
                    xField.Attributes.Append(xQuoteHeader.CreateAttribute("Value"));
                    xField.Attributes.Append(xQuoteHeader.CreateAttribute("Name"));
                    xField.Attributes["Value"].Value = Value;
                    xField.Attributes["Name"].Value = FieldName;
                    bChanged = true;
                }

                if (bChanged)
                {
                    sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                    oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                    oQuote.QuoteHeaderFieldsChanged = true;
                    oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                }
            }
            catch { }
        }

        /// <summary>
        /// Writes the header comment field, appending on a new line. Unlike
        /// UpdateQuoteHeaderConfigurableField, it always marks the header changed.
        /// </summary>
        private void UpdateQuoteHeaderOrderNotes(clsQuotation oQuote, string Value, bool Append)
        {
            XmlDocument xQuoteHeader;
            string sQuoteHeader;
            bool bChanged = false;

            try
            {
                xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                // PreserveWhitespace is set after loading, so it affects only how the document is
                // saved.
                xQuoteHeader.PreserveWhitespace = true;

                XmlNode xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/comment");

                if (xField != null)
                {
                    // An empty comment is overwritten instead of appended, to avoid a leading line
                    // break.
                    if (!Append || string.IsNullOrEmpty(xField.Attributes["Value"].Value))
                    {
                        xField.Attributes["Value"].Value = Value;
                    }
                    else
                    {
                        xField.Attributes["Value"].Value = xField.Attributes["Value"].Value + "\r\n" + Value;
                    }
                    bChanged = true;
                }
                else
                {
                    xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader").AppendChild(xQuoteHeader.CreateElement("comment"));
                    xField.Attributes.Append(xQuoteHeader.CreateAttribute("Value"));
                    xField.Attributes["Value"].Value = Value;
                    bChanged = true;
                }

                if (bChanged)
                {
                    sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                    oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                    oQuote.QuoteHeaderFieldsChanged = true;
                    oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                }
            }
            catch { }
        }

        private XmlDocument GetQuoteHeaderXML(TormeVex.Quotation.clsQuotation oQuote)
        {
            XmlDocument Result = new XmlDocument();
            try
            {
                // This returns null for an empty or unparsable header. Callers that use the result
                // directly rely on their own catch.
                if (string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
                    return null;

                Result.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
                return Result;
            }
            catch { return null; }
        }

        /// <summary>
        /// LINQ to XML counterpart used by GetQuoteHeaderFieldValue. Parse errors propagate to that
        /// caller's catch.
        /// </summary>
        private XDocument GetQuoteHeader(TormeVex.Quotation.clsQuotation oQuote)
        {
            XDocument Result = null;

            if (string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
                return null;

            Result = XDocument.Parse(oQuote.QuoteHeader.QuoteHeaderXML);
            return Result;
        }

        /// <summary>
        /// Reads only the direct QuoteHeader child by path, unlike GetQuoteHeaderFieldValue, which
        /// takes the first matching element anywhere in the header.
        /// </summary>
        private string GetQuoteHeaderConfigurableFieldValue(string NodeName, TormeVex.Quotation.clsQuotation oQuote)
        {
            XmlDocument xQuote;
            string Value = null;

            try
            {
                xQuote = this.GetQuoteHeaderXML(oQuote);
                XmlNode xConfigField = xQuote.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/" + NodeName + "/@Value");

                if (xConfigField != null)
                {
                    Value = xConfigField.InnerText;
                }
            }
            catch { }

            return Value;
        }

        /// <summary>
        /// An empty header also yields null, because the null document throws inside the try.
        /// </summary>
        private string GetQuoteHeaderFieldValue(string NodeName, TormeVex.Quotation.clsQuotation oQuote)
        {
            XDocument xQuote;
            string Value = null;

            try
            {
                xQuote = this.GetQuoteHeader(oQuote);
                // First throws when the node is missing. The catch turns that into null.
                XAttribute xConfigField = xQuote.Descendants(NodeName).First().Attribute("Value");

                if (xConfigField != null)
                {
                    Value = xConfigField.Value;
                }
            }
            catch { }

            return Value;
        }

        /// <summary>
        /// Serialises the header without an XML declaration, indented two spaces with CRLF line
        /// breaks. Returns null on failure.
        /// </summary>
        private string GetQuoteHeaderXMLToString(XmlDocument QuoteHeaderXML)
        {
            string Result = null;

            try
            {
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.OmitXmlDeclaration = true;
                settings.Indent = true;
                settings.IndentChars = "  ";
                settings.NewLineChars = "\r\n";
                settings.NewLineHandling = NewLineHandling.Replace;

                using (XmlWriter writer = XmlWriter.Create(sb, settings))
                {
                    QuoteHeaderXML.Save(writer);
                }

                settings = null;
                Result = sb.ToString();
            }
            catch { return null; }

            return Result;
        }

        /// <summary>
        /// Clears the transfer state, line ship dates and the configured header fields and tabs
        /// when a quote is copied, made an alternate, or turned into a service order, following
        /// each entry's reset flag for that type.
        /// </summary>
        private void ResetQuoteHeaderFields(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject, CopyType Type)
        {
            // Custom2Tiny is the flag BeforeQuoteOpen checks for pending processing, so clearing
            // it lets the new quote open.
            oQuote.Custom2Tiny = 0;
            // The last-transferred date is reset to DateTime.MinValue text and the transfer errors
            // are cleared, so the copy is treated as never sent.
            this.UpdateQuoteHeaderConfigurableField(oQuote, "Configurable32", "01/01/0001 00:00:00", false); //Reset Last Transferred to Milenix
            this.UpdateQuoteHeaderConfigurableField(oQuote, "Configurable25", "", false); //Reset Transfer Errors

            //Reset line item ship dates
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    // DateTime.MinValue marks every line and child as having no ship date.
                    this.SetAllLineItemShipDates(LI, DateTime.MinValue);
                }
            }

            bool bChanged = false;
            try
            {
                XmlDocument xQuoteHeader = this.GetQuoteHeaderXML(oQuote);
                string sQuoteHeader;
                XmlNode xField;
                string strValue;
                DateTime dValue;

                foreach (string FieldName in this.QuoteHeaderFieldsToReset.Keys)
                {
                    // Each configured field says whether it resets on copy, alternate or service
                    // order. Fields not marked for this type are skipped.
                    switch (Type)
                    {
                        case CopyType.Alternate:
                            if (!this.QuoteHeaderFieldsToReset[FieldName].ResetOnAlternate)
                                continue;
                            break;
                        case CopyType.Copy:
                            if (!this.QuoteHeaderFieldsToReset[FieldName].ResetOnCopy)
                                continue;
                            break;
                        case CopyType.ServiceRequest:
                            if (!this.QuoteHeaderFieldsToReset[FieldName].ResetOnServiceOrder)
                                continue;
                            break;
                        default:
                            break;
                    }

                    // Known field names are reset on the quote object directly. Any other name is
                    // looked up in the header XML.
                    switch (FieldName.ToLower())
                    {
                        //Clientside Quote Header Reset
                        case ("ponumber"):
                            oQuote.PONumber = "";
                            break;
                        case ("ordertype"):
                            oQuote.OrderType = 0;
                            break;
                        case ("businesssegment"):
                            oQuote.BusinessSegment = 0;
                            break;
                        case ("daterequested"):
                            oQuote.DateRequested = DateTime.MinValue;
                            break;
                        case ("dealerdisclaimer"):
                            oQuote.ClientDisclaimerID = -1;
                            break;
                        case ("completiondate"):
                            oQuote.CompletionDate = DateTime.MinValue;
                            break;
                        case ("loaddate"):
                            oQuote.LoadDate = DateTime.MinValue;
                            break;
                        case ("shipdate"):
                            oQuote.ShipDate = DateTime.MinValue;
                            break;
                        case ("leadtime"):
                            // -1 clears the lead time on every line master.
                            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
                                LIM.LeadTime = -1;
                            break;
                        case ("rush"):
                            oQuote.Rush = false;
                            break;
                        case ("depositrecieved"):
                            oQuote.DepositReceived = false;
                            break;
                        // Sales person and shipping branch are listed as reset fields, but nothing
                        // is done for them here.
                        case ("salesperson"):
                            break;
                        case ("shippingbranch"):
                            break;
                        case ("shippingmethod"):
                            // Resetting the method resets the whole shipping tab, address
                            // included.
                            ResetQuoteHeaderShippingTab(oQuote, oAppObject);
                            break;
                        default:
                            //Server Side Quote Header Reset
                            //Configurables, or not applicable
                            xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/" + FieldName);

                            // This tries the exact field name first, then the lower-case name.
                            if (xField == null)
                                xField = xQuoteHeader.SelectSingleNode("/QuoteHeaderXML/QuoteHeaderData/QuoteHeader/" + FieldName.ToLower());

                            if (xField != null)
                            {
                                // For example, "True" becomes "false" and "Express" becomes empty.
                                strValue = xField.Attributes["Value"].Value;
                                // Header values are reset according to their form: booleans become
                                // "false", dates become the minimum date, and anything else
                                // becomes empty.
                                if (strValue.ToLower() == "true" || strValue.ToLower() == "false")
                                {
                                    xField.Attributes["Value"].Value = "false";
                                }
                                else if (DateTime.TryParse(strValue, out dValue))
                                {
                                    xField.Attributes["Value"].Value = "01/01/0001 00:00:00";
                                }
                                else
                                {
                                    xField.Attributes["Value"].Value = "";
                                }

                                bChanged = true;
                            }
                            break;
                    }
                }

                //Make changes in server field if any of the fields were in fact reset
                if (bChanged)
                {
                    sQuoteHeader = this.GetQuoteHeaderXMLToString(xQuoteHeader);
                    oQuote.QuoteHeader.QuoteHeaderXML = sQuoteHeader;

                    oQuote.QuoteHeaderFieldsChanged = true;
                    oQuote.LastQuoteHeaderChange = System.DateTime.Now;
                }
            }
            catch { }

            // Tabs are reset after the fields, so a shipping tab reset can overwrite an address
            // changed above.
            foreach (string TabName in this.QuoteHeaderTabsToReset.Keys)
            {
                switch (Type)
                {
                    case CopyType.Alternate:
                        if (!this.QuoteHeaderTabsToReset[TabName].ResetOnAlternate)
                            continue;
                        break;
                    case CopyType.Copy:
                        if (!this.QuoteHeaderTabsToReset[TabName].ResetOnCopy)
                            continue;
                        break;
                    case CopyType.ServiceRequest:
                        if (!this.QuoteHeaderTabsToReset[TabName].ResetOnServiceOrder)
                            continue;
                        break;
                    default:
                        break;
                }

                // Only the SHIPPING and BILLING tabs are acted on. Other configured tab names are
                // ignored.
                switch (TabName.ToUpper())
                {
                    case "SHIPPING":
                        ResetQuoteHeaderShippingTab(oQuote, oAppObject);
                        break;
                    case "BILLING":
                        ResetQuoteHeaderBillingTab(oQuote, oAppObject);
                        break;
                }
            }
        }

        /// <summary>
        /// Sets the sales rep code to the client's first sales person. Errors are ignored.
        /// </summary>
        private void ResetQuoteSalesPerson(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            try
            {
                TormeVex.SalesRepList SalesReps = oAppObject.DataAccess.GetSalesPeople(oQuote.ClientID);
                TormeVex.Clients oClient = oAppObject.LocalDataAccess.GetClientBilling(oQuote.ClientID);
                if (SalesReps.Count > 0)
                    oQuote.SalesRepCode = SalesReps[0].SalesRepCode;
            }
            catch { }
        }

        /// <summary>
        /// Restores the client's default ship-to address and method on the quote and header when
        /// that method is offered for the current address record.
        /// </summary>
        private void ResetQuoteHeaderShippingTab(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            try
            {
                TormeVex.ShippingMethodList Methods;
                if (oAppObject.User.Manufacturer)
                    Methods = oAppObject.DataAccess.GetShippingMethods(oQuote.quoteShippingInfo.ClientShippingRecordID, false);
                else
                    Methods = oAppObject.LocalDataAccess.GetShippingMethods(oQuote.quoteShippingInfo.ClientShippingRecordID, false);

                // Read via DataAccess for all users, while dealers get their method list from
                // local access.
                DataSet clientInfo = oAppObject.DataAccess.GetClientShipping(oQuote.ClientID);
                if (clientInfo.Tables.Count > 0)
                {
                    var ShippingInfo = clientInfo.Tables[0].Select("DefaultShipAddress = 1 AND DefaultShippingMethodID <> ''");

                    if (ShippingInfo.Count() != 0)
                    {
                        foreach (TormeVex.Scheduling.ShippingMethod method in Methods)
                        {
                            // The default address and method are applied only if its method is
                            // available for the quote's current address record.
                            if (method.ShippingMethodID == (Guid)ShippingInfo[0]["DefaultShippingMethodID"])
                            {
                                //Use defaults. Leave everything blank.
                                oQuote.quoteShippingInfo.Name = ShippingInfo[0]["Name"].ToString();
                                oQuote.quoteShippingInfo.Address1 = ShippingInfo[0]["Address1"].ToString();
                                oQuote.quoteShippingInfo.Address2 = ShippingInfo[0]["Address2"].ToString();
                                oQuote.quoteShippingInfo.Address3 = ShippingInfo[0]["Address3"].ToString();
                                oQuote.quoteShippingInfo.City = ShippingInfo[0]["City"].ToString();
                                oQuote.quoteShippingInfo.State = ShippingInfo[0]["State"].ToString();
                                oQuote.quoteShippingInfo.PostalCode = ShippingInfo[0]["Zip"].ToString();
                                oQuote.quoteShippingInfo.County = ShippingInfo[0]["County"].ToString();
                                oQuote.quoteShippingInfo.Country = ShippingInfo[0]["Country"].ToString();
                                oQuote.quoteShippingInfo.Phone = ShippingInfo[0]["Phone"].ToString();
                                oQuote.quoteShippingInfo.MobilePhone = ShippingInfo[0]["MobilePhone"].ToString();
                                oQuote.quoteShippingInfo.Fax = ShippingInfo[0]["Fax"].ToString();
                                oQuote.quoteShippingInfo.Email = ShippingInfo[0]["Email"].ToString();
                                oQuote.quoteShippingInfo.AddressOverride = false;
                                oQuote.quoteShippingInfo.ClientShippingRecordID = (Guid)ShippingInfo[0]["ID"];
                                UpdateQuoteHeaderShippingAddress(oQuote);
                                UpdateQuoteHeaderShippingMethod(oQuote, method.ShippingMethodID, method.Name);
                                break;
                            }
                        }
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Copies the client's billing record into the quote's billing info and header, and marks
        /// the address as not overridden.
        /// </summary>
        private void ResetQuoteHeaderBillingTab(clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            try
            {
                TormeVex.Clients oClient = oAppObject.DataAccess.GetClientBilling(oQuote.ClientID);
                if (oClient != null)
                {
                    oQuote.QuoteBillingInfo.Name = oClient.BillName;
                    oQuote.QuoteBillingInfo.Address1 = oClient.BillAddress1;
                    oQuote.QuoteBillingInfo.Address2 = oClient.BillAddress2;
                    oQuote.QuoteBillingInfo.Address3 = oClient.BillAddress3;
                    oQuote.QuoteBillingInfo.City = oClient.BillCity;
                    oQuote.QuoteBillingInfo.State = oClient.BillState;
                    oQuote.QuoteBillingInfo.PostalCode = oClient.BillZip;
                    oQuote.QuoteBillingInfo.County = oClient.BillCounty;
                    oQuote.QuoteBillingInfo.Country = oClient.BillCountry;
                    oQuote.QuoteBillingInfo.Phone = oClient.BillPhone;
                    oQuote.QuoteBillingInfo.MobilePhone = oClient.BillMobilePhone;
                    oQuote.QuoteBillingInfo.Fax = oClient.BillFax;
                    oQuote.QuoteBillingInfo.Email = oClient.Email;
                    oQuote.QuoteBillingInfo.IntegrationID = oClient.IntegrationID; //Act Number
                    oQuote.QuoteBillingInfo.AddressOverride = false; //Not Allow New Address to be inserted into tab
                    UpdateQuoteHeaderBillingAddress(oQuote);
                }
            }
            catch { }
        }

        //***********Braberen Controls for ShippingBranch**************
        private void UpdateShippingBranchIDs(clsQuotation oQuote)
        {
            // Picks one header shipping branch from the quote's series, its route code and the
            // lines' manufacturing branches, then aligns the lines with it. A header marked mixed
            // keeps its branch.
            Guid gLineManufacturingBranchID;

            //Series (Branches)
            List<string> Series = this.QuoteData[oQuote.QuotationID].QuoteSeries;
            string sRouteCode = this.GetQuoteRouteCode(oQuote);
            // Forgent-only means Forgent is the only series. EnableForgentBranch means Forgent
            // mixed with other series.
            bool IsForgentOnly = (Series.Contains("Forgent Windows and Doors") && Series.Count == 1);
            bool EnableForgentBranch = (Series.Contains("Forgent Windows and Doors") && Series.Count > 1);
            // This expects a non-null route code. A route code starting with "M" selects the
            // Manawa rules for Forgent quotes.
            bool ReadRouteCode = sRouteCode.ToUpper().IndexOf("M") == 0;
            bool IsBradedor = false;
            bool IsManawa = false;
            bool IsForgent = false;
            TormeVex.ShippingBranch MixedBradedor = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "MIXED FROM BRADEDOR");
            TormeVex.ShippingBranch MixedManawa = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "MIXED FROM MANAWA");
            TormeVex.ShippingBranch MixedBoth = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "MIXED FROM BOTH");
            TormeVex.ShippingBranch Bradedor = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "BRADEDOR");
            TormeVex.ShippingBranch Manawa = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "MANAWA");
            bool bLIHasSpecialDelivery = false;

            string IsMixedQuote = this.GetQuoteHeaderConfigurableFieldValue("Configurable40", oQuote);
            // When the header marks the quote as mixed, the header branch is kept and only the
            // lines are aligned to it.
            if (IsMixedQuote != null)
            {
                if (IsMixedQuote.ToUpper().Trim() == "TRUE")
                {
                    //Update All Lines, but not headers and return
                    this.UpdateAllLinesShippingBranch(oQuote);
                    return;
                }
            }

            TormeVex.ShippingBranch oShippingBranch = null;
            // Distinct, non-empty manufacturing branch IDs of the counted unit lines.
            List<Guid> gLineItemShippingBranches = new List<Guid>();

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    // Because non-unit lines are skipped here, the Services check below never
                    // applies to a line.
                    if (LI.Quantity == 0 || LI.ConfiguratorType != TormeVex.ConfiguratorTypes.Unit)
                        continue;

                    // A special delivery form line sends the whole quote to the EXPRESS branch and
                    // stops the scan.
                    if (LI.Category2.ToUpper() == "SPECIAL DELIVERY REQUEST FORM")
                    {
                        oShippingBranch = this.ShippingBranches.Find(Y => Y.Name.ToUpper() == "EXPRESS");
                        // break leaves only the inner loop. The check after that loop ends the
                        // outer one.
                        break;
                    }

                    //Ignore Service Item Shipping Branch IDs
                    if (LI.ConfiguratorType == TormeVex.ConfiguratorTypes.Services || LI.ProductCode == "EXP" ||
                        LI.ProductCode == "JSD")
                        continue;

                    gLineManufacturingBranchID = LI.ManufacturingBranchID;

                    if (gLineManufacturingBranchID != Guid.Empty)
                        if (!gLineItemShippingBranches.Contains(gLineManufacturingBranchID))
                            gLineItemShippingBranches.Add(gLineManufacturingBranchID);

                    //Check if there is a mix of forgent and other branches
                    if ((EnableForgentBranch || IsForgentOnly) && (!IsBradedor && !IsManawa))
                    {
                        // A non-Forgent line's manufacturing branch name decides whether the quote
                        // also draws from Manawa or from Bradedor.
                        if (LI.Series.IndexOf("FORGENT", StringComparison.OrdinalIgnoreCase) == -1)
                        {
                            //Mixed quote contains a non-forgent product
                            if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineManufacturingBranchID).Name.ToUpper().IndexOf("MANAWA") == 0)
                            {
                                IsManawa = true;
                            }
                            if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineManufacturingBranchID).Name.ToUpper().IndexOf("BRADEDOR") == 0)
                            {
                                IsBradedor = true;
                            }
                        }
                        else if (!IsForgent)
                        {
                            //Forgent quote has line where it shipped from Bradedor
                            if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineManufacturingBranchID).Name.ToUpper().IndexOf("BRADEDOR") == 0)
                            {
                                IsForgent = true;
                            }
                        }                              
                    }
                }

                if (oShippingBranch != null)
                {
                    break;
                }
            }

            if (oShippingBranch == null)
            {
                // A Forgent-only quote without an M route ships mixed from Bradedor. With an M route
                // it is plain Manawa only if every line is made at Manawa, and mixed from Manawa
                // otherwise.
                if (IsForgentOnly)
                {
                    if (!ReadRouteCode)
                    {
                        oShippingBranch = MixedBradedor;
                    }
                    else
                    {
                        if (gLineItemShippingBranches.Count > 1)
                        {
                            oShippingBranch = MixedManawa;
                        }
                        if (gLineItemShippingBranches.Count == 1)
                        {
                            if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineItemShippingBranches[0]).Name.ToUpper() != "MANAWA")
                            {
                                oShippingBranch = MixedManawa;
                            }
                        }
                    }
                    // Covers one Manawa branch, or no branches at all, with an M route.
                    if (oShippingBranch == null)
                    {
                        oShippingBranch = Manawa;
                    }
                }
                else if (EnableForgentBranch)
                {
                    if (!ReadRouteCode)
                    {
                        oShippingBranch = MixedBradedor;
                    }
                    else
                    {
                        // With an M route and no Bradedor non-Forgent line, the quote ships from
                        // Manawa, or mixed from Manawa if a Forgent line is made at Bradedor.
                        if (!IsBradedor)
                        {
                            if (IsForgent)
                            {
                                oShippingBranch = MixedManawa;
                            }
                            else
                            {
                                oShippingBranch = Manawa;
                            }
                        }
                        else
                        {
                            if (bLIHasSpecialDelivery)
                            {
                                oShippingBranch = MixedBoth;
                            }
                            else
                            {
                                oShippingBranch = MixedBradedor;
                            }
                        }
                    }
                }
                else if (gLineItemShippingBranches.Count == 1)
                {
                    // For a single branch: a W route code or a Fort Collins or Bradedor branch
                    // gives Bradedor, a Manawa branch gives Manawa, and any other branch is kept
                    // as it is.
                    if (sRouteCode.ToUpper().IndexOf("W") == 0)
                        oShippingBranch = Bradedor;
                    else if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineItemShippingBranches[0]).Name.ToUpper() == "FORT COLLINS")
                        oShippingBranch = Bradedor;
                    else if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineItemShippingBranches[0]).Name.ToUpper().IndexOf("BRADEDOR") == 0)
                        oShippingBranch = Bradedor;
                    else if (this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineItemShippingBranches[0]).Name.ToUpper().IndexOf("MANAWA") == 0)
                        oShippingBranch = Manawa;
                    else
                        oShippingBranch = this.ShippingBranches.Find(Y => Y.ShippingBranchID == gLineItemShippingBranches[0]);
                }
                else if (gLineItemShippingBranches.Count > 1)
                {
                    // Several branches without Forgent always ship mixed from Bradedor.
                    oShippingBranch = MixedBradedor;
                }
            }

            //Update Header
            if (oShippingBranch != null)
            {
                this.UpdateQuoteHeaderShippingBranch(oQuote, oShippingBranch);

                //Update Lines
                this.UpdateAllLinesShippingBranch(oQuote);
            }
        }

        /// <summary>
        /// Returns true when the client's groupings include one whose backend name equals GroupName
        /// exactly. A null at any level returns false.
        /// </summary>
        private bool IsClientInGroup(Guid ClientID, string GroupName, ZALDETIA.ApplicationObject.clsApplicationObject oApp)
        {
            TormeVex.ClientInformationPassedToConfigurator oClientInformation;
            bool bIsInGroup = false;

            if (!oApp.User.Manufacturer)
                oClientInformation = oApp.LocalDataAccess.GetClientInformationPassedToConfigurator(ClientID, Guid.Empty, false, DateTime.Now, true, null);
            else
                oClientInformation = oApp.DataAccess.GetClientInformationPassedToConfigurator(ClientID, Guid.Empty, false, DateTime.Now, false, null);

            if (oClientInformation != null)
            {
                if (oClientInformation.ClientInfo != null)
                {
                    if (oClientInformation.ClientInfo.Groupings != null)
                    {
                        foreach (TormeVex.ClientGrouping oClientGrouping in oClientInformation.ClientInfo.Groupings)
                        {
                            if (oClientGrouping.GroupBackendName == GroupName)
                            {
                                bIsInGroup = true;
                                break;
                            }
                        }
                    }
                }
            }

            return bIsInGroup;
        }

        private bool UserContainsSecurity(ZALDETIA.User.clsUser User, string SecuritySetting)
        {
            if (User.SecurityXML != null)
            {
                System.Xml.XmlDocument xTest = new System.Xml.XmlDocument();
                // Malformed security XML throws to the caller.
                xTest.LoadXml(User.SecurityXML);

                // A setting counts as granted when its element exists with a value attribute other
                // than '0'. A missing attribute also counts as granted.
                if (xTest.SelectSingleNode("//" + SecuritySetting + "[@value!='0']") != null)
                    return true;
            }
            return false;
        }
        private void GetUserBranch()
        {
            if (this.sConnectionStringMilenix != null && this.AppObject.User.Manufacturer)
            {
                using (SqlConnection cnn = new SqlConnection(this.sConnectionStringMilenix))
                {
                    using (SqlCommand cmd = new SqlCommand("FENMERO.[Get-UserParentBranch]", cnn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        // The user ID is sent as a hyphenated GUID string.
                        cmd.Parameters.Add(new SqlParameter("@UserID", this.AppObject.User.UserID.ToString("D")));
                        try
                        {
                            cnn.Open();
                            // If the lookup fails the branch stays null, and the wrong-location
                            // warning is then skipped.
                            this.sUserParentBranch = (string)cmd.ExecuteScalar();
                        }
                        catch { }
                        finally
                        {
                            if (cnn.State != ConnectionState.Closed)
                                cnn.Close();
                        }
                    }
                }
            }
        }

        private void SetQuoteData(Guid QuoteID, bool Refresh = false)
        {
            // This creates the entry if missing. With Refresh set it replaces an existing one,
            // dropping stored prompts, status and dirty flags.
            if (!this.QuoteData.ContainsKey(QuoteID))
            {
                this.QuoteData.Add(QuoteID, new clsQuoteData());
            }
            else if (Refresh)
            {
                this.QuoteData.Remove(QuoteID);
                this.QuoteData.Add(QuoteID, new clsQuoteData());
            }
        }

        /// <summary>
        /// Sets Location to "Mixed", to the default "Bradedor", or to the name of the single
        /// counted branch.
        /// </summary>
        private void SetQuoteLocation(TormeVex.Quotation.clsQuotation oQuote)
        {
            // Bradedor is the default when no line has a known manufacturing branch.
            string Location = "Bradedor";

            if (oQuote.LineItemMasters.Count > 0)
            {
                List<Guid> lstManufacturingBranches = new List<Guid>();

                foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
                {
                    foreach (clsLineItem oLI in LIM.LineItems)
                    {
                        if (oLI.ManufacturingBranchID == Guid.Empty)
                            continue;

                        // A branch is counted only if its upper-cased name occurs within the
                        // string "BRADEDOR|MANAWA|FORT COLLINS".
                        if (!lstManufacturingBranches.Contains(oLI.ManufacturingBranchID))
                            if ("BRADEDOR|MANAWA|FORT COLLINS".Contains(this.ShippingBranches.Find(Y => Y.ShippingBranchID == oLI.ManufacturingBranchID).Name.ToUpper()))
                                lstManufacturingBranches.Add(oLI.ManufacturingBranchID);
                    }
                }

                // Two or more counted branches make the quote "Mixed", which the wrong-location
                // check skips.
                if (lstManufacturingBranches.Count > 1)
                    Location = "Mixed";
                else if (lstManufacturingBranches.Count == 1)
                {
                    //Need to get the Shipping Branch from the ManufacturingBranchID since .ShippingBranchID is not set at this point
                    Location = this.ShippingBranches.Find(Y => Y.ShippingBranchID == lstManufacturingBranches[0]).Name;
                }
            }

            // Stored for the temp file write and the wrong-location check.
            this.QuoteData[oQuote.QuotationID].Location = Location;
        }

        /// <summary>
        /// Queries a SharePoint list through its Lists web service, using the caller's query and
        /// one FieldRef per list field. Returns null when no list is configured or the call fails.
        /// </summary>
        private XmlNode GetDiscounts(XmlElement xQuery)
        {
            CydeTro.SPLists.ListsSoapClient oClient;
            BasicHttpBinding binding;

            XmlElement xViewFields = null;
            XmlElement xDiscounts = null;
            XmlDocument xDoc = new XmlDocument();

            if (this.DiscountsList == null)
                return null;

            //Setup View Fields from SP List
            xViewFields = xDoc.CreateElement("ViewFields");
            foreach (SPField oField in this.DiscountsList.Fields.Values)
            {
                XmlNode xNode = xViewFields.AppendChild(xDoc.CreateElement("FieldRef"));
                xNode.Attributes.Append(xDoc.CreateAttribute("Name"));
                // The XPath looks for the new FieldRef with an empty Name and fills it in.
                xViewFields.SelectSingleNode("/FieldRef/@Name[.='']").Value = oField.InternalName;
            }

            try
            {
                // TransportCredentialOnly sends the NTLM credentials over HTTP without transport
                // encryption.
                binding = new BasicHttpBinding(BasicHttpSecurityMode.TransportCredentialOnly);

                binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Ntlm;

                if (this.CurrentEnvironment == FENMEROEnvironment.Test)
                {
                    oClient = new CydeTro.SPLists.ListsSoapClient(binding, new System.ServiceModel.EndpointAddress(DiscountsList.SiteUrl + "/_vti_bin/lists.asmx"));
                }
                else
                {
                    oClient = new CydeTro.SPLists.ListsSoapClient(binding, new System.ServiceModel.EndpointAddress(DiscountsList.SiteUrl + "/_vti_bin/lists.asmx"));
                }

                oClient.ClientCredentials.Windows.AllowedImpersonationLevel = System.Security.Principal.TokenImpersonationLevel.Impersonation;
                oClient.ClientCredentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials;

                // This requests at most 100 list items using the caller's Windows credentials over
                // NTLM.
                xDiscounts = oClient.GetListItems(DiscountsList.Title, null, xQuery, xViewFields, "100", null, null);

                oClient = null;
                binding = null;
            }
            catch (Exception ex)
            {
                // Choosing Cancel returns null. OK also returns null, because nothing was fetched.
                if (ShowMessageBox(string.Format("Error checking SharePoint for discounts:\n\n{0}", ex.Message), this.AppObject.AppConfig.ApplicationName, MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Cancel)
                    return null;
            }

            return xDiscounts;
        }

        /// <summary>
        /// Collects the distinct series names of lines that are not cancelled, and of their
        /// children. A line with a Forgent Category3 adds the Forgent series and skips the rest of
        /// that master's lines.
        /// </summary>
        private List<string> GetQuoteSeries(TormeVex.Quotation.clsQuotation oQuote)
        {
            List<string> lstQuoteSeries = new List<string>();

            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    if (LI.Canceled == CanceledStatus.Cancelled)
                        continue;

                    //Must Check First - forgent quotes count all lines as one series
                    if (LI.Category3.IndexOf("FORGENT", StringComparison.OrdinalIgnoreCase) != -1)
                    {
                        if (!lstQuoteSeries.Contains("Forgent Windows and Doors"))
                            lstQuoteSeries.Add("Forgent Windows and Doors");
                        break;
                    }
                    this.GetLineSeries(LI, ref lstQuoteSeries);
                }
            }

            return (lstQuoteSeries);
        }

        /// <summary>
        /// Marks a master's lines, and all their children, as cancelled.
        /// </summary>
        private void SetLineItemMasterCancelled(clsLineItemMaster LIM)
        {
            foreach (clsLineItem LI in LIM.LineItems)
            {
                this.SetLineItemCancelled(LI);
            }
        }

        private void SetLineItemCancelled(clsLineItem LI)
        {
            LI.Canceled = CanceledStatus.Cancelled;

            foreach (clsLineItem CI in LI.LineItems)
            {
                this.SetLineItemCancelled(CI);
            }
        }

        /// <summary>
        /// Adds the line's series, then recurses into its children.
        /// </summary>
        private void GetLineSeries(clsLineItem oLI, ref List<string> Series)
        {
            //Skip Not Shipped Lines (ie completion items counted, but have no outcome on ordering - cross lines or split kit/unit)
            if (oLI.ShippingBranchID != Guid.Empty && this.ShippingBranches.Find(Y => Y.ShippingBranchID == oLI.ShippingBranchID).Name.ToUpper() == "NOT SHIPPED")
                return;
            if (!Series.Contains(oLI.Series))
                Series.Add(oLI.Series);

            foreach (clsLineItem LI in oLI.LineItems)
                this.GetLineSeries(LI, ref Series);
        }

        private List<string> GetLineSeries(clsLineItemMaster oLIM)
        {
            List<string> lstLineSeries = new List<string>();

            foreach (clsLineItem oLI in oLIM.LineItems)
                this.GetLineSeries(oLI, ref lstLineSeries);

            return lstLineSeries;
        }

        private bool QuoteLinePricesNegative(clsQuotation oQuote)
        {
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                if (LIM.Quantity == 0)
                    continue;

                foreach (clsLineItem LI in LIM.LineItems)
                {
                    // Canceled and LEGACY lines may carry negative prices without blocking the
                    // save.
                    if (LI.Canceled == CanceledStatus.Cancelled || LI.Category5 == "LEGACY")
                        continue;

                    if (LI.DealerPrice < 0)
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns true on the first live line priced above either limit.
        /// </summary>
        private bool QuoteContainsPricingError(clsQuotation oQuote)
        {
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                if (LIM.Quantity == 0)
                    continue;

                foreach (clsLineItem LI in LIM.LineItems)
                {
                    if (LI.Canceled == CanceledStatus.Cancelled)
                        continue;

                    // A line is flagged as a pricing error above 500,000 list or 100,000 dealer.
                    if (LI.ListPrice > 500000)
                        return true;
                    else if (LI.DealerPrice > 100000)
                        return true;
                }
            }

            return false;
        }

        private bool QuoteLinesNeedApproval(clsQuotation oQuote)
        {
            foreach (clsLineItemMaster LIM in oQuote.LineItemMasters)
            {
                if (LIM.Quantity == 0)
                    continue;

                foreach (clsLineItem LI in LIM.LineItems)
                {
                    if (LI.Canceled == CanceledStatus.Cancelled)
                        continue;

                    // The NOT APPROVED marker is searched in Category4 of the line and all its
                    // nested child lines.
                    if (this.Category4Contains(LI, "NOT APPROVED"))
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns an empty list when offline. Throws if the remote fill fails.
        /// </summary>
        private ClientNoteList GetClientNotes(Guid ClientID)
        {
            ClientNoteList ClientNotes = new ClientNoteList();

            if (this.AppObject.NetworkIsAvailable)
                if (this.AppObject.RemoteDataAccess.FillClientNotes(ref ClientNotes, System.Guid.Empty, ClientID) != ReturnCodes.Succeeded)
                    throw new Exception("Error retrieving client notes.");
            return ClientNotes;
        }

        /// <summary>
        /// A quote qualifies when every live unit line is made at a Bradedor or NOT-style branch,
        /// every collected Category4 has an express-default or hide-ship marker, and at least one
        /// has the express-default marker.
        /// </summary>
        private bool QuoteQualifiesForExpress(clsQuotation Quote, ref string ExpressShippingDefault)
        {
            Dictionary<Guid, string> Category4s = new Dictionary<Guid, string>();
            if (this.AppObject.User.Manufacturer)
                ExpressShippingDefault = this.AppObject.DataAccess.GetClientExtraField(Quote.ClientID, 18);
            else
                ExpressShippingDefault = this.AppObject.LocalDataAccess.GetClientExtraField(Quote.ClientID, 18);

            // A client with no express default shipping method never qualifies.
            if (string.IsNullOrEmpty(ExpressShippingDefault))
                return false;

            foreach (clsLineItemMaster LIM in Quote.LineItemMasters)
            {
                if (LIM.Quantity > 0)
                {
                    foreach (clsLineItem LI in LIM.LineItems)
                    {
                        //Ignore shipping cost lines... along with units from partial quoting
                        if (LI.ConfiguratorType == TormeVex.ConfiguratorTypes.Unit && LI.Canceled == CanceledStatus.NotCanceled && LI.Quantity > 0)
                        {
                            //If any manufacturing branch is not at Bradedor or not shipped, return false
                            if (this.ShippingBranches.FirstOrDefault(branch => branch.ShippingBranchID == LI.ManufacturingBranchID &&
                                (branch.Name.ToUpper().Contains("BRADEDOR") || branch.Name.ToUpper().Contains("NOT "))) == null)
                            {
                                return false;
                            }

                            // Collects Category4 from the unit line and all its children, keyed by
                            // line ID.
                            this.GetCategory4(LI, ref Category4s);
                        }
                    }
                }
            }

            //if any category4/expdflt/hideship lines are not express, return false
            if (Category4s.Count(line => !(line.Value.ToUpper().Contains(Cat4ExpressDefault) || line.Value.ToUpper().Contains(Cat4HideShip))) > 0)
            {
                return false;
            }
            // For example, Category4 values "EXPDFLT" and "HIDESHIP" qualify, while "HIDESHIP"
            // alone does not.
            return (Category4s.Count(line => line.Value.ToUpper().Contains(Cat4ExpressDefault)) > 0);
        }

        private void GetCategory4(clsLineItem LI, ref Dictionary<Guid, string> Category4)
        {
            // Add throws if the same line ID is reached twice.
            Category4.Add(LI.ID, LI.Category4);

            foreach (clsLineItem cLI in LI.LineItems)
            {
                this.GetCategory4(cLI, ref Category4);
            }
        }

        /// <summary>
        /// Returns true if the text occurs in Category4 of the line or of any descendant.
        /// </summary>
        private bool Category4Contains(clsLineItem oLI, string Value)
        {
            if (oLI.Category4.Contains(Value))
                return true;

            foreach (clsLineItem LI in oLI.LineItems)
            {
                if (LI.Category4.Contains(Value))
                    return true;

                if (this.Category4Contains(LI, Value))
                    return true;
            }

            return false;
        }

        private void SetLineItemShippingZoneID(clsLineItem LI, Guid ShippingZoneID)
        {
            LI.ShippingZoneID = ShippingZoneID;

            foreach (clsLineItem CI in LI.LineItems)
            {
                this.SetLineItemShippingZoneID(CI, ShippingZoneID);
            }
        }

        private void ProcessLeadTime(TormeVex.Quotation.clsQuotation Quote)
        {
            int iBaseLeadTime = 0;

            // Lead time processing runs only for quotes whose name contains "leadtimetest".
            if (!Quote.QuotationName.ToLower().Contains("leadtimetest"))
                return;

            foreach (clsLineItemMaster LIM in Quote.LineItemMasters)
            {
                foreach (clsLineItem LI in LIM.LineItems)
                {
                    // For a UNIT line, children get the unit's lead time plus an offset. Other
                    // lines use a base of zero.
                    if (LI.Category2.ToUpper().Contains("UNIT"))
                    {
                        // A UNIT line's own lead time is the base for its children. The unit's own
                        // lead time is not changed here.
                        iBaseLeadTime = LI.LeadTime;

                        foreach (clsLineItem CI in LI.LineItems)
                        {
                            // The master's lead time is passed through each call and only ever
                            // rises.
                            LIM.LeadTime = this.SetLineItemLeadTime(CI, iBaseLeadTime, LIM.LeadTime);
                        }
                    }
                    else
                    {
                        iBaseLeadTime = 0;

                        LIM.LeadTime = this.SetLineItemLeadTime(LI, iBaseLeadTime, LIM.LeadTime);
                    }
                }
            }
        }

        private int SetLineItemLeadTime(clsLineItem LI, int baseLeadTime, int LIMLeadTime)
        {
            // Screens add 15, and hardware and handles add 10. Other codes keep their lead time
            // but still feed into the maximum.
            switch (LI.ProductCode.ToUpper())
            {
                case "SCREEN":
                    LI.LeadTime = baseLeadTime + 15;
                    break;
                case "HARDWARE":
                    LI.LeadTime = baseLeadTime + 10;
                    break;
                case "HANDLE":
                    LI.LeadTime = baseLeadTime + 10;
                    break;
            }

            // The line master lead time becomes the largest lead time among its lines. For
            // example, a unit at 20 with a screen gives 35.
            if (LI.LeadTime > LIMLeadTime)
                LIMLeadTime = LI.LeadTime;

            foreach (clsLineItem CI in LI.LineItems)
            {
                LIMLeadTime = this.SetLineItemLeadTime(CI, baseLeadTime, LIMLeadTime);
            }

            return LIMLeadTime;
        }

        /// <summary>
        /// Serialises with the XML declaration kept, unlike GetQuoteHeaderXMLToString. Returns null
        /// on failure.
        /// </summary>
        private string XmlDocumentToString(XmlDocument xDoc)
        {
            try
            {
                StringBuilder sbXml = new StringBuilder();
                XmlWriterSettings oSettings = new XmlWriterSettings();
                oSettings.Indent = true;
                oSettings.IndentChars = "  ";
                oSettings.NewLineChars = "\r\n";
                oSettings.NewLineHandling = NewLineHandling.Replace;

                using (XmlWriter xmlWriter = XmlWriter.Create(sbXml, oSettings))
                {
                    xDoc.Save(xmlWriter);
                }

                oSettings = null;
                return sbXml.ToString();
            }
            catch { return null; }
        }

        /// <summary>
        /// Returns null for a null node. Otherwise it reads the node's XML into a DataSet,
        /// inferring the tables from its elements.
        /// </summary>
        public static DataSet XmlNodeToDataSet(System.Xml.XmlNode xInput)
        {
            DataSet DsInput = null;
            if (xInput != null)
            {
                System.Xml.XmlTextReader TextReader = new System.Xml.XmlTextReader(xInput.OuterXml,
                                                                                   System.Xml.XmlNodeType.Element, null);
                DsInput = new DataSet();
                DsInput.ReadXml(TextReader);
            }
            return DsInput;
        }

        /// <summary>
        /// Static, so it can be called before AppObject is set, for example from the startup error
        /// handlers.
        /// </summary>
        public static DialogResult ShowMessageBox(string Message, string Caption, MessageBoxButtons Buttons, MessageBoxIcon Icon, MessageBoxDefaultButton DefaultButton)
        {
            System.Diagnostics.Process oCurrentProcess = System.Diagnostics.Process.GetCurrentProcess();
            WindowWrapper oWindowWrapper = null;
            // Dialogs are parented to the host's main window so they stay on top of it; with no
            // main window (always under Mono, whose dialogs refuse an owner with none) they have no owner.
            if (oCurrentProcess != null && oCurrentProcess.MainWindowHandle != IntPtr.Zero) { oWindowWrapper = new WindowWrapper(oCurrentProcess.MainWindowHandle); }

            if (oWindowWrapper != null)
                return MessageBox.Show(oWindowWrapper, Message, Caption, Buttons, Icon, DefaultButton);
            else
                return MessageBox.Show(Message, Caption, Buttons, Icon, DefaultButton);
        }

        /// <summary>
        /// Unlike ShowMessageBox, the owner wrapper is created even when the main window handle is
        /// zero.
        /// </summary>
        public static DialogResult ShowModalForm(System.Windows.Forms.Form frm)
        {
            System.Diagnostics.Process oCurrentProcess = System.Diagnostics.Process.GetCurrentProcess();
            WindowWrapper oWindowWrapper = null;
            if (oCurrentProcess != null) { oWindowWrapper = new WindowWrapper(oCurrentProcess.MainWindowHandle); }

            if (oWindowWrapper != null)
                return frm.ShowDialog(oWindowWrapper);
            else return frm.ShowDialog();
        }

    }
}
