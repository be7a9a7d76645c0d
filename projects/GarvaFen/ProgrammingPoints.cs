/*
 * Applies custom quoting rules at the base class's overridable hooks: product groups, buyout
 * quotes, the Job Site Delivery setup charge, delivery zones and ship dates, workflows, discounts
 * and company validation. Many hooks adjust the quote passed in and then defer to the base
 * implementation. Product-group hooks mostly reset a quote's associated groups to its base groups
 * and then narrow them by what its line masters allow. Instance fields carry state between hooks:
 * a delivery-zone cache filled on load and emptied on close, the last shipping-address change, the
 * lazily parsed custom configuration and the cached application object. A static map records each
 * quote's workflow type when its order starts, and workflow lookup reads it later; manufacturer
 * users reach data through SQL, other users through a custom WCF service.
 */
using System;
using System.Collections.Generic;
using System.Text;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.Quotation;
using TormeVex.UnitConfigurator;
using TormeVex.ABTesting;
using WeltaRia.WebCommon;
using System.Data;
using TormeVex;
using TormeVex.ProductGroups;
using System.Windows.Forms;
using System.Xml;
using LorriTro;
using FenveTor;
using WeltaRia.SpecialRows;
using PrineDex;
using ZALDETIA.CustomUIFramework;
using System.ServiceModel;
using System.Data.SqlClient;
using ZALDETIA.WCF;
using ZALDETIA.IDataAccess;
using WeltaRia.ParagigmPlusLib.Functions;
using ZALDETIA.Callout;
using System.Linq;
using WeltaRia;
using System.Xml.Linq;
using WeltaRia.Log;
using System.Drawing;
using ZALDETIA.CallOldParadigm;
using TormeVex.NameValue;
using ObbeLor;
using ObbeLor.Views;
using WeltaRia.PricingEngine;
using System.Windows;
using TenTec.Windows.iGridLib;
using WeltaRia.ProgrammingPoints.OperationsMenuEvents;
using GarbeLia;
using System.Globalization;
using BrataTec;
using SolvaNor;
using TalsaVel;
using ValmeVo;
using MessageBox = System.Windows.Forms.MessageBox;


namespace GarvaFen
{
    public class ProgrammingPoints : WeltaRia.ProgrammingPoints.AProgrammingPoints
    {
        /// <summary>
        /// Static, so every instance shares it. Maps a quote ID to the workflow flags computed when
        /// that quote's order starts. Only types other than None are stored, and FindWorkflow reads
        /// this map to pick a template.
        /// </summary>
        private static Dictionary<Guid, WFQType> m_oQuoteWFQType
            = new Dictionary<Guid, WFQType>();

        /// <summary>
        /// Delivery zones keyed by client integration ID, with "|" and the ship-to address GUID
        /// appended when an address is set. GetDeliveryZones adds an entry only after a load
        /// without error, and BeforeCloseQuote removes the entry for the closing quote.
        /// </summary>
        private Dictionary<string, List<ClientDeliveryZone>> m_oDeliveryZoneCache = new Dictionary<string, List<ClientDeliveryZone>>();

        #region Stored-off Data
        private const int PRODUCT_GROUP_FIELD = 16;
        /// <summary>
        /// Application object kept from the first hook that supplies one. The menu click handlers
        /// and BeforeQuoteOrder read it later, so one of those hooks must have run before them.
        /// </summary>
        private clsApplicationObject m_oAppObject = null;
        private ABootstrapper m_oUIBootstrapperInstance = null;
        /// <summary>
        /// Custom configuration parsed from the app config's CustomXML. It is built at launch, and
        /// several helpers build it themselves when it is still null. Icon paths, lead-time brands,
        /// workflow mappings and web service quotas are read from it.
        /// </summary>
        private LorriTro.LorriTro m_oAlvevioConfig = null;
        /// <summary>
        /// Last shipping address change seen, kept so that a later CalculateSetupCharge for the
        /// same quote compares the newly chosen address. AfterClientChange sets it back to null.
        /// </summary>
        private AfterShippingAddressChangeInfo m_oShippingChangeInfo;
        /// <summary>
        /// Quote operations captured in BeforeCustomMenuOptionClickEvent and handed to the Delayed
        /// Release form.
        /// </summary>
        private SimpleQuoteOperations m_oSimpleQuoteOperations;
        #endregion

        #region Eaves Special Row and Co
        /// <summary>
        /// Hides buyout quotes from users without CALRILIN_CanViewBuyouts and gives them a buyout icon
        /// for users who have it. Returning false with the row hidden keeps the quote out of the
        /// project grid.
        /// </summary>
        public override bool BeforeAddOrUpdateQuoteInProjectGrid(BeforeAddOrUpdateQuoteInProjectGridParameters param)
        {
            // Both flags stay false unless the user is a manufacturer and the network is up, so
            // for any other user the row is always shown.
            bool hasBuyouts = false;
            bool isAlternate = false;
            string connectionString = param.AppObject.AppConfig.SQLServerConnectionString;

            if (param.AppObject.User.Manufacturer && param.AppObject.NetworkIsAvailable)
            {
                hasBuyouts = CustomRemoteDataAccess.CheckIfQuoteHasBuyoutLine(param.Quote.QuoteID, connectionString);
                isAlternate = CustomRemoteDataAccess.CheckIfQuoteIsAlternate(param.Quote.QuoteID, connectionString);
            }

            clsQuotation oParentQuote = new clsQuotation();
            // Only child quotes are checked, and only when they are not rush children and have no
            // custom image yet. The icon is therefore loaded once per quote object.
            if (hasBuyouts && param.Quote.ParentQuoteID != Guid.Empty
                && param.Quote.ChildType != ChildQuoteTypes.Rush
                && param.Quote.CustomImage == null)
            { 
                // Much of this code looks like it's performing a custom function. However, if the param.Quote contains any database connections, it will cause subsequent queries directed to different connections
                //  to throw exceptions.

                SimpleQuoteOperations oSimpleQuoteOperations = new SimpleQuoteOperations(param.AppObject);

                // An alternate quote counts as a buyout only when its parent is also an alternate.
                // The parent is loaded header-only into a fresh quote object for this check.
                if (isAlternate)
                {
                    oSimpleQuoteOperations.LoadQuote(param.Quote.ParentQuoteID, ref oParentQuote, new LineLoadingOptions { CheckLocking = false, LoadQuoteWithoutLines = true, LoadUnitConfigurations = false, SkipLoadingUnitDrawings = true, });
                    if (!oParentQuote.IsAlternateQuote)
                    {
                        hasBuyouts = false;
                    }
                }
                if (hasBuyouts)
                {
                    if (param.AppObject.User.ValidateSecurity("CALRILIN_CanViewBuyouts"))
                    {
                        try
                        {
                            // The icon path is relative to the application base directory. Any
                            // failure, such as a missing file or a configuration not yet parsed,
                            // is swallowed and leaves the quote without an icon.
                            param.Quote.CustomImage = System.Drawing.Image.FromFile(System.AppDomain.CurrentDomain.BaseDirectory + m_oAlvevioConfig.BuyoutIconPath);
                        }
                        catch
                        { }
                    }
                    else
                    {
                        param.Row.Visible = false;
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Computes the quote's workflow flags, records them in the static map for FindWorkflow and
        /// returns true when any workflow applies.
        /// </summary>
        public override bool OrderStartWorkflow(OrderStartWorkflowParams param)
        {
            return DetermineWorkflowTypeForQuote(param.AppObject, param.Quote, m_oQuoteWFQType);
        }

        /// <summary>
        /// Time zone used as the server's "now" when valid ship dates are computed. It is set at
        /// launch, from the database server clock for manufacturers. It is replaced each time
        /// delivery zones come from the web service, and it must be set before AfterQuoteCopy uses
        /// it.
        /// </summary>
        public static TimeZoneInfo ServerTimeZone { get; set; }

        public override void BeforeDXFGeneration(DXFGenerationParameters param)
        {
            base.BeforeDXFGeneration(param);

            // The custom creator writes the DXF output, and SkipStandardDXFGeneration is then set
            // so the standard generator does not write a second one.
            AlveVioRenderDXFFileCreator.CreateDXFFile(param.DXFInfo.PrimeContainers, param.DXFInfo.VisibilityLayers, false);
            
            param.DXFInfo.SkipStandardDXFGeneration = true;
        }

        public override void BeforeLaunchBraberen(BeforeLaunchBraberenInfo launchInfo)
        {
            base.BeforeLaunchBraberen(launchInfo);

            // Parses the custom configuration at launch. Helpers that may run earlier create it
            // themselves when it is still null.
            m_oAlvevioConfig = new LorriTro.LorriTro(launchInfo.AppObject.AppConfig.CustomXML);
        }

        public override bool BeforeQuoteOrder(BeforeQuoteOrderParameters param)
        {

            // Keeps the first non-null application object. The header-warning lookup below reads
            // the cached object, not the parameter.
            if (m_oAppObject == null && param.AppObject != null)
            {
                m_oAppObject = param.AppObject;
            }
            // When the ManualLineWarning node has text, that text is shown once if any line is a
            // DesignPak configurator line. The flag breaks out of both loops after the first
            // match.
            XmlNode customWarning = m_oAppObject.AppConfig.CustomXML.SelectSingleNode("ManualLineWarning");
            
            bool doneProcessing = false;
            if (customWarning != null && !String.IsNullOrEmpty(customWarning.InnerText))
            {
                foreach (clsLineItemMaster limTemp in param.Quote.LineItemMasters)
                {
                    foreach (clsLineItem liTemp in limTemp.LineItems)
                    {
                        if (liTemp.ConfiguratorType == ConfiguratorTypes.DesignPak)
                        {
                            MessageBox.Show(customWarning.InnerText, "Warning");
                            doneProcessing = true;
                            break;
                        }
                    }
                    if (doneProcessing)
                    {
                        break;
                    }
                }
            }

            // The delivery zone text from the custom header is copied into quote extra field 8. A
            // missing header or node stores an empty string, which overwrites any earlier value.
            string zip = String.Empty;

            if (param.Quote.QuoteHeader != null && !String.IsNullOrEmpty(param.Quote.QuoteHeader.QuoteHeaderXML))
            {
                XmlDocument xd = new XmlDocument();
                xd.LoadXml(param.Quote.QuoteHeader.QuoteHeaderXML);
                XmlNode deliveryZoneNode = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/DeliveryZone");
                if (deliveryZoneNode != null)
                {
                    zip = deliveryZoneNode.InnerText;
                }
            }

            // Extra field 8 is written on every order attempt, so it always reflects the header as
            // it stands at ordering time.
            param.Quote.ExtraFields[8] = zip;

            return base.BeforeQuoteOrder(param);
        }

        /// <summary>
        /// For copies and alternates, the custom preparation runs first, and the base hook runs
        /// only if that preparation succeeded. UpdateQuoteHeader is raised together with the header
        /// XML changes made by that preparation.
        /// </summary>
        public override bool BeforeQuoteUpdatePK(BeforeAndAfterQuoteUpdatePKInfo param)
        {
            bool isGood = true;

            if (param.ForCopyOrAlternate)
            {
                isGood = BeforeQuoteCopyAndAlternateCommon(param.OriginalQuote, param.Quote, param.AppObject);
                param.UpdateQuoteHeader = true;
            }

            if (isGood)
            {
                isGood = base.BeforeQuoteUpdatePK(param);
            }

            return isGood;
        }

        /// <summary>
        /// Edits each product group's client list for the quote's client; the comments below treat
        /// that list as an exclude list. In debug mode the client is added to every list. Otherwise
        /// the base groups are seeded from the groups that list the client, the associated groups
        /// default to a copy of the base groups, and each list is then reconciled. Results: an
        /// associated group always ends with the client listed. A non-associated include group ends
        /// without the client. A non-associated exclude group first loses the client and then has
        /// it added back.
        /// </summary>
        public override void SetCustomConfiguratorProductGroups(CustomConfiguratorProductGroupsSettings customProductGroupSettings)
        {
            // Without a quote there is no client to reconcile, so nothing is changed.
            if (customProductGroupSettings.Quote == null)
            {
                return;
            }

            if (customProductGroupSettings.DebugMode)
            {
                var clientGuid = customProductGroupSettings.ClientID;

                clientGuid = customProductGroupSettings.ClientID;

                foreach (KeyValuePair<string, clsProductGroup> entry in customProductGroupSettings.ProductGroupsByName)
                {
                    if (!entry.Value.ClientList.Contains(clientGuid))
                    {
                        entry.Value.ClientList.Add(clientGuid);
                    }
                }
            }
            else
            {
                // Base groups are seeded only when the quote has none, so an existing base list is
                // never replaced here.
                if (customProductGroupSettings.Quote.BaseProductGroups.Count < 1)
                {
                    //First look for the excludes to populate the base product group list
                    foreach (KeyValuePair<string, clsProductGroup> entry in customProductGroupSettings.ProductGroupsByName)
                    {
                        if (entry.Value.ClientList.Contains(customProductGroupSettings.Quote.ClientID))
                        {
                            customProductGroupSettings.Quote.BaseProductGroups.Add(entry.Key);
                        }
                    }
                }

                //even if we did not change the base product group ones, we need to check on the associated product groups
                if (customProductGroupSettings.Quote.AssociatedProductGroups.Count < 1)
                {
                    // A new list is created so that later changes to the associated groups do not
                    // alter the base list.
                    customProductGroupSettings.Quote.AssociatedProductGroups = new List<string>(customProductGroupSettings.Quote.BaseProductGroups);
                }

                foreach (KeyValuePair<string, clsProductGroup> entry in customProductGroupSettings.ProductGroupsByName)
                {
                    //If the client is in the exclude list, and we are not supposed to have it in the associated, then remove from the exclude list
                    if (entry.Value.ClientList.Contains(customProductGroupSettings.Quote.ClientID))
                    {
                        if (!customProductGroupSettings.Quote.AssociatedProductGroups.Contains(entry.Key))
                        {
                            entry.Value.ClientList.Remove(customProductGroupSettings.Quote.ClientID);
                        }
                    }
                    else // if the client is not in the exclude list, and it needs to be in the associated, then add it to the exclude
                    {
                        if (customProductGroupSettings.Quote.AssociatedProductGroups.Contains(entry.Key))
                        {
                            entry.Value.ClientList.Add(customProductGroupSettings.Quote.ClientID);
                        }
                    }

                    //Fix up all the product groups that were not in removed list before this call, only if they are not in the associated product group list
                    if (!customProductGroupSettings.Quote.AssociatedProductGroups.Contains(entry.Key))
                    {
                        //Only if we are exclude, and they are not already in it would we add it to the exclude list
                        if (!entry.Value.IsInclude)
                        {
                            if (!entry.Value.ClientList.Contains(customProductGroupSettings.Quote.ClientID))
                            {
                                entry.Value.ClientList.Add(customProductGroupSettings.Quote.ClientID);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Recomputes the ship date for the new address and adds or removes the Job Site Delivery
        /// setup charge. When either step ran, it asks the screen to refresh its lines. A value of
        /// "1" in quote extra field 9 marks setup charges edited by hand, and the automatic charge
        /// step is then skipped.
        /// </summary>
        public override bool AfterShippingAddressChange(AfterShippingAddressChangeInfo Param)
        {
            string sErrorMessage;
            bool result = false;

            
            // A null value is turned into an empty string so the later ToString comparison cannot
            // fail. Empty means automatic charges are allowed.
            if (Param.Quote.ExtraFields[9] == null)
                Param.Quote.ExtraFields[9] = "";

            if (Param.Quote.LineItemMasterCount() > 0 &&
                IsLeadTimeLogicEnabled(Param.Quote, Param.AppObject))
                 {
                    // The header's current estimated ship date is passed as the cut-off. The
                    // latest allowed ship date is today plus the configured number of restriction
                    // days.
                    DateTime dtCutOffDate = SolvaNor.SolvaNor.GetEstimatedShipDateFromQuoteHeader(Param.Quote);
                    List<ClientDeliveryZone> lstClientDZones = GetDeliveryZones(Param.Quote, Param.AppObject, out sErrorMessage);
                    ExcludedDatesList excludedDatesList = Param.AppObject.DataAccess.GetAllExcludedDates();
                    DateTime maxShipDate = DateTime.Now.AddDays(Param.AppObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                    SolvaNor.SolvaNor.CalculateShipDate(Param.Quote, excludedDatesList, lstClientDZones, maxShipDate, dtCutOffDate, null);
                    result = true;                 
                 }
            //
            // Bug 34645-Job site delivery charge is not cleared when there is no shipping address .
            //
            if (Param.Quote.ExtraFields[9].ToString() != "1" && Param.Quote.LineItemMasters.Count > 0)
            {
                // The first row with a non-null ID is taken as the company's first shipping
                // address, which is the address that carries no setup charge.
                DataSet oShippingInfoRes = Param.AppObject.DataAccess.GetClientShipping(Param.Quote.ClientID);

                string sCompanyShippingAddressID = "";

                 if (Param.ShippingInfo != null)
                 {
                     string CSAID = Param.ShippingInfo.ClientShippingRecordID.ToString();
                     // get the company shipping address ID
                     if (oShippingInfoRes.Tables[0] != null)
                     {
                         foreach (DataRow cRow in oShippingInfoRes.Tables[0].Rows)
                         {
                             if (cRow.IsNull("ID") == false)
                             {
                                 sCompanyShippingAddressID = cRow["ID"].ToString();
                                 break;
                             }
                         }
                     }
                     // Kept so that a later CalculateSetupCharge for this quote uses the newly
                     // chosen address instead of the one stored on the quote.
                     m_oShippingChangeInfo = Param;
                  
                     
                     // if the shipping address is the first shipping address in the company remove the setup charge
                     if ((!string.IsNullOrEmpty(CSAID)
                                  && sCompanyShippingAddressID == CSAID
                                  && Param.ShippingInfo.AddressOverride == false
                                  && ((Param.Quote.SetupCharges != null && Param.Quote.SetupCharges.Count > 0))
                                  || (Param.Quote.LineItemMasters.Count == 0 && Param.Quote.SetupCharges.Count > 0)))
                     {

                             RemoveSetUpCharge(Param.Quote, Param.AppObject);

                     }
                    
                     // If the shipping address is not the first shipping address in the the company;
                     // or there is a override on the address 
                     // add the setup charge
                     else if (!string.IsNullOrEmpty(CSAID))
                     {
                         if (sCompanyShippingAddressID != CSAID || Param.ShippingInfo.AddressOverride == true)
                         {
                             AddSetUpCharge(Param.Quote, Param.AppObject);
                         }
                     }

                 }
                result = true;
             }
            
            if (result)
            {
                Param.RefreshLines?.Invoke(Param.Quote, true); // Changed to true to get the setup charges on the screen as soon as a shipping address is selected
            }

            return base.AfterShippingAddressChange(Param);
        }

        /// <summary>
        /// Rebuilds the base and associated product groups for the new client and warns if any line
        /// is now stopped as outside those groups. It drops the remembered shipping change so that
        /// setup charges use the quote's own address, and it recalculates the setup charge unless
        /// the charges were edited by hand.
        /// </summary>
        public override bool AfterClientChange(ClientChangeInfo Param)
        {
            Param.Quote.AssociatedProductGroups.Clear();
            Param.Quote.BaseProductGroups = AlvevioShared.GetProductGroupsForClient(Param.AfterClientID, Param.AppObject);
            Param.Quote.AssociatedProductGroups = new List<string>(Param.Quote.BaseProductGroups);
            AlvevioShared.CalculateAssociatedProductGroups(Param.Quote, Param.AppObject);
            RefreshQuote = true;

            if (CheckForInvalidLineItemMasterAfterQuoteCopy(Param.Quote))
            {
                MessageBox.Show("Some or all of the lines in the quote are incompatible with the product groups available for the new client.", "New Client Line Item Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }

            m_oShippingChangeInfo = null;
            
            if (Param.Quote.ExtraFields[9] == null)
                Param.Quote.ExtraFields[9] = "";

            if (Param.Quote.ExtraFields[9].ToString() != "1")
            {
                CalculateSetupCharge(Param.Quote, Param.AppObject);
            }    
              
            return base.AfterClientChange(Param);
        }

        /// <summary>
        /// Recomputes the quote's associated groups and narrows them by the new line master. It
        /// then clears the delayed-release completion flags that the new lines reopen, and always
        /// returns true.
        /// </summary>
        public override bool AfterNewLineItem(clsQuotation oQuote, clsLineItemMaster oNewLIM, clsApplicationObject oAppObject)
        {
            AlvevioShared.CalculateAssociatedProductGroups(oQuote, oAppObject);
            SpecialLineAssociatedProductGroups(oQuote, oNewLIM, oAppObject);

            UpdateQuoteDelayedReleaseFlag(oQuote, oNewLIM);

            return true;
        }

        /// <summary>
        /// Narrows the quote's associated groups first to those shared with the line master's
        /// associated groups, when the master has any, and then to those in its comma-separated
        /// ProductGroup extra field. Example: quote groups A, B, C, line groups B, C and field "C,
        /// D" give B, C and then C. When any group remains, the first one decides the shipping
        /// branch; an empty result leaves the branch unchanged.
        /// </summary>
        private void SpecialLineAssociatedProductGroups(clsQuotation quote, clsLineItemMaster LIMNotInQuote, clsApplicationObject AppObject)
        {
            if (quote.AssociatedProductGroups != null && LIMNotInQuote.AssociatedProductGroups !=null && LIMNotInQuote.AssociatedProductGroups.Count > 0)
            {
                quote.AssociatedProductGroups = quote.AssociatedProductGroups.Intersect(LIMNotInQuote.AssociatedProductGroups).ToList();
            }

            string productGroupTemp = AlvevioShared.GetLineItemMasterExtraField(LIMNotInQuote, "ProductGroup");

            if (!String.IsNullOrEmpty(productGroupTemp))
            {
                // Entries are trimmed, so "A, B" matches groups A and B.
                List<string> limProductGroups = productGroupTemp.Split(',').Select(g => g.Trim()).ToList();
                quote.AssociatedProductGroups = quote.AssociatedProductGroups.Intersect(limProductGroups).ToList();
            }

            if (quote.AssociatedProductGroups.Count > 0)
            {
                string assocProductGroup = quote.AssociatedProductGroups[0];
                RefreshQuote = AlvevioShared.SetQuoteShippingBranchId(assocProductGroup, quote, false, AppObject);
            }
        }

        /// <summary>
        /// Seeds the base groups from the client and starts the associated groups as a separate
        /// copy, so later narrowing does not change the base list.
        /// </summary>
        public override bool AfterNewQuote(NewQuoteInfo newQuoteInfo)
        {
            newQuoteInfo.NewQuote.BaseProductGroups = AlvevioShared.GetProductGroupsForClient(
                newQuoteInfo.NewQuote.ClientID,
                newQuoteInfo.AppObject);
            newQuoteInfo.NewQuote.AssociatedProductGroups = new List<string>(newQuoteInfo.NewQuote.BaseProductGroups);

            return base.AfterNewQuote(newQuoteInfo);
        }

        /// <summary>
        /// This is used because of a strange step AF takes for line item delete
        /// </summary>
        /// <param name="deleteLineItemInfo"></param>
        /// <returns></returns>
        public override bool LineItemDeleteBeforeScreenRefresh(DeleteLineItemInfo deleteLineItemInfo)
        {
            // The associated groups are rebuilt from the base groups before recalculating, because
            // the deleted line may have been the one that narrowed them.
            deleteLineItemInfo.Quote.AssociatedProductGroups.Clear();
            deleteLineItemInfo.Quote.AssociatedProductGroups = new List<string>(deleteLineItemInfo.Quote.BaseProductGroups);
            RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(deleteLineItemInfo.Quote, deleteLineItemInfo.AppObject);

            return base.LineItemDeleteBeforeScreenRefresh(deleteLineItemInfo);
        }

        /// <summary>
        /// Rebuilds the associated groups from base after a delete and removes the Job Site
        /// Delivery charge once no line masters remain.
        /// </summary>
        public override bool AfterDeleteLineItem(TormeVex.Quotation.clsQuotation oQuote, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            oQuote.AssociatedProductGroups.Clear();
            oQuote.AssociatedProductGroups = new List<string>(oQuote.BaseProductGroups);
            RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(oQuote, oAppObject);

            // This code to remove the setup charge if the line item is deleted and when structure of the quote is changed
            
            if (oQuote.SetupCharges != null && oQuote.LineItemMasters.Count == 0 && oQuote.SetupCharges.Count > 0)
            {
                // This runs only when the last line master is gone and charges exist. Otherwise
                // the charges stay as they were, even if the remaining total would change them.
                RemoveSetUpCharge(oQuote, oAppObject);
            }
            return base.AfterDeleteLineItem(oQuote, oAppObject);
        }

        /// <summary>
        /// A non-empty extra field 11 on the selected master's first line marks a buyout line, as
        /// in LineIsBuyout. In that case the matching master in the related buyout quotes is
        /// deleted and that quote is saved. Only the first master found whose source is the
        /// selected master is changed. The hook returns true in every case.
        /// </summary>
        public override bool BeforeDeleteLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject)
        {
            clsLineItem li = (clsLineItem)oSelectedLIM.LineItems[0];
            SimpleQuoteOperations oSimpleQuoteOperations = new SimpleQuoteOperations(oAppObject);
            bool result = false;

            if (li.ExtraFields[11] != null && !String.IsNullOrEmpty(li.ExtraFields[11].ToString()))
            {
                foreach (clsQuotation oTemp in CustomRemoteDataAccess.GetAllBuyoutQuotes(oQuote, oAppObject))
                {
                    foreach (clsLineItemMaster oTempLIM in oTemp.LineItemMasters)
                    {
                        if (oTempLIM.SourceLineItemMaster == oSelectedLIM.LineItemMasterID)
                        {
                            oTemp.DeleteLineItemMaster(oTempLIM);
                            
                            // The master is marked deleted after it leaves the buyout quote. That
                            // quote is saved immediately, apart from the save of the quote being
                            // edited.
                            oTempLIM.Deleted = true;
                            oSimpleQuoteOperations.SaveQuote(oTemp, true, true, true);
                            result = true;
                            break;
                        }
                    }
                    if (result)
                    {
                        break;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Refuses the copy when the target quote and the line master share no associated group.
        /// Example: a quote with A and a line with B is refused, and so is any copy into a quote
        /// that has no associated groups.
        /// </summary>
        public override bool BeforeCopyLIToQuote(CopyLineItemInfo Param)
        {
            List<string> intersectResults = Param.Quote.AssociatedProductGroups.Intersect(Param.LIM.AssociatedProductGroups).ToList();
            if (intersectResults.Count == 0)
            {
                MessageBox.Show("The line you are trying to copy is incompatible with the product groups you’ve selected in the target quote.", "Copy Line Item Error");
                return false;
            }

            return base.BeforeCopyLIToQuote(Param);
        }

        /// <summary>
        /// Restores the stop type, clears the delayed-release completion flags that the copy
        /// reopens and recalculates the quote's associated groups.
        /// </summary>
        public override bool AfterCopyLineItem(TormeVex.Quotation.clsQuotation oQuote, TormeVex.Quotation.clsLineItemMaster oSelectedLIM, TormeVex.Quotation.clsLineItemMaster oNewLIM, ZALDETIA.ApplicationObject.clsApplicationObject oAppObject)
        {
            // The stop type gets lost during the copy.
            oNewLIM.StopType = oSelectedLIM.StopType;
            
            UpdateQuoteDelayedReleaseFlag(oQuote, oNewLIM);
            RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(oQuote, oAppObject);

            return base.AfterCopyLineItem(oQuote, oSelectedLIM, oNewLIM, oAppObject);
        }

        /// <summary>
        /// Narrows the target quote's groups to those shared with the cloned master before
        /// recalculating. RefreshQuote is then set to true whatever the recalculation returned.
        /// </summary>
        public override bool AfterCopyLIToQuote(CopyLineItemInfo Param)
        {
            Param.Quote.AssociatedProductGroups = Param.Quote.AssociatedProductGroups.Intersect(Param.LIMClone.AssociatedProductGroups).ToList();
            RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(Param.Quote, Param.AppObject);
            RefreshQuote = true;

            UpdateQuoteDelayedReleaseFlag(Param.Quote, Param.LIMClone);

            return base.AfterCopyLIToQuote(Param);
        }

        /// <summary>
        /// Re-adds every A/B test code with the reason Neither. It then runs the SolvaNor helpers
        /// for extra field 4, the original submission time and the custom header ERP value on the
        /// new alternate.
        /// </summary>
        public override bool AfterCreateAlternate(AfterQuoteCopyOrAlternateInfo Params)
        {
            //make a copy of the collection
            ABTestCodeCollection testCodes = Params.NewQuote.TestCodes.Clone();
            // The codes were cloned first because the live collection is cleared here and refilled
            // from the copy; iterating the live collection would find it empty.
            Params.NewQuote.TestCodes.Clear();

            foreach (ABTestCode test in testCodes)
            {
                Params.NewQuote.TestCodes.AddTestCode(test.Code, test.ActionCode, test.Group, ABTestGroupReason.Neither);
            }

            SolvaNor.SolvaNor.HandleExtraField4OnAlternateAndCopy(Params.NewQuote);

            if (Params.NewQuote != null)
            {
                SolvaNor.SolvaNor.ClearOriginalSubmissionTime(Params.NewQuote);
            }

            SolvaNor.SolvaNor.ClearCustomQuoteHeaderERP(Params.NewQuote);

            return base.AfterCreateAlternate(Params);

        }

        /// <summary>
        /// Lets the base build its result first, then clears the copy's original submission time
        /// before the copy is written.
        /// </summary>
        public override DuringCopyQuoteBeforeUpdateResults DuringCopyQuoteBeforeUpdateWithOutput(DuringCopyQuoteBeforeUpdateParameters Param)
        {
            DuringCopyQuoteBeforeUpdateResults r = base.DuringCopyQuoteBeforeUpdateWithOutput(Param);

            if (Param.Quote != null)
            {
                SolvaNor.SolvaNor.ClearOriginalSubmissionTime(Param.Quote);
            }

            return r;
        }

        /// <summary>
        /// Only when the base allows the save does the service-order child lose its rush flag, its
        /// estimated and confirmed dates and its original submission time. The service team is
        /// kept.
        /// </summary>
        public override bool BeforeServiceOrderSave(CreateServiceOrderInfo Param)
        {
            bool result = base.BeforeServiceOrderSave(Param);

            if (result)
            {
                Param.ChildQuote.Rush = false;
                ClearShipDateInformation(Param.ChildQuote, false);
                SolvaNor.SolvaNor.ClearOriginalSubmissionTime(Param.ChildQuote);
            }

            return result;
        }

        public override bool AfterOrderQuoteValidation(AfterOrderQuoteValidationParams param)
        {
            return base.AfterOrderQuoteValidation(param);
        }

        /// <summary>
        /// Works like AfterCreateAlternate, but test codes get the reason Copied. Non-manufacturers
        /// also lose configurable header fields they may not see. Ship-date data and the service
        /// team are always cleared. When lead times are generated locally, the network is up and
        /// lead-time logic applies, the first valid ship date is written back into the header.
        /// </summary>
        public override bool AfterQuoteCopy(AfterQuoteCopyOrAlternateInfo Params)
        {
            //make a copy of the collection
            ABTestCodeCollection testCodes = Params.NewQuote.TestCodes.Clone();
            Params.NewQuote.TestCodes.Clear();

            foreach (ABTestCode test in testCodes)
            {
                Params.NewQuote.TestCodes.AddTestCode(test.Code, test.ActionCode, test.Group, ABTestGroupReason.Copied);
            }

            SolvaNor.SolvaNor.HandleExtraField4OnAlternateAndCopy(Params.NewQuote);

            Boolean _isManufacturer = Params.AppObject.User.Manufacturer;

            if (!_isManufacturer)
            {
                ClearConfigurableQuoteHeaderFields(Params.NewQuote, Params.AppObject);
            }

            ClearShipDateInformation(Params.NewQuote, true);

            
            if (Params.AppObject.AppConfig.GenerateLeadTimesLocally && Params.NewQuote.LineItemMasters.Count > 0 && Params.AppObject.NetworkIsAvailable && IsLeadTimeLogicEnabled(Params.NewQuote, Params.AppObject))
            {
                string sError;
                List<ClientDeliveryZone> lstClientDZones = GetDeliveryZones(Params.NewQuote, Params.AppObject, out sError);
                ExcludedDatesList excludedDatesList = Params.AppObject.DataAccess.GetAllExcludedDates();
                DateTime maxShipDate = DateTime.Now.AddDays(Params.AppObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                ClientDeliveryZone selectedZone;
                // Valid dates start from now converted to ServerTimeZone and end at the maximum
                // ship date, based on the longest lead time among the lines. The zone that
                // produced them comes back through selectedZone. When no date is valid, the header
                // keeps no ship date.
                var availableDates = SolvaNor.SolvaNor.GetValidShipDates(
                    TimeZoneInfo.ConvertTime(DateTime.Now, ServerTimeZone),
                    lstClientDZones,
                    excludedDatesList,
                    SolvaNor.SolvaNor.GetLongestLeadTime(Params.NewQuote),
                    maxShipDate,
                    null,
                    out selectedZone
                    );

                if (availableDates.Count > 0)
                {
                    SolvaNor.SolvaNor.SetCustomQuoteHeaderInformation(
                        Params.NewQuote, availableDates.First(), selectedZone);
                }
            }

            RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(Params.NewQuote, Params.AppObject);

            return base.AfterQuoteCopy(Params);
        }

        /// <summary>
        /// Toggling the lock-out checkbox requests a line refresh; any other field goes straight to
        /// the base.
        /// </summary>
        public override bool AfterQuoteHeaderFieldValueChange(AfterQuoteHeaderFieldValueChangeParam oParam)
        {
            if (oParam.FieldChanged != null && oParam.FieldChanged.Name == "cbxLockOut")
            {
                oParam.RefreshLines = true;
            }

            return base.AfterQuoteHeaderFieldValueChange(oParam);
        }

        /// <summary>
        /// Removes addresses whose ExtraField1 is "1" from the first table and returns the same
        /// DataSet, so the caller's instance is changed. The loop runs backward so that RemoveAt
        /// does not skip the row that moves into the removed index. Rows where ExtraField1 is
        /// DBNull are kept.
        /// </summary>
        public override System.Data.DataSet FilterClientShippingAddress(FilterClientShippingAddressParameters param)
        {
            System.Data.DataSet clientShippingAddresses = param.ClientShippingAddresses;
            DataRowCollection rows = clientShippingAddresses.Tables[0].Rows;
            for (int i = rows.Count - 1; i >= 0; --i)
            {
                if (rows[i]["ExtraField1"] != System.DBNull.Value && rows[i]["ExtraField1"].ToString() == "1")
                    rows.RemoveAt(i);
            }

            return clientShippingAddresses;
        }

        /// <summary>
        /// Manufacturers read the workflow directly from SQL. Other users need the network and the
        /// custom service, and an exception is thrown without either. A successful reply with an
        /// empty template string returns null, and any other return code throws with the service's
        /// details.
        /// </summary>
        public Workflow GetWorkflow(clsApplicationObject appObject, int workflowID)
        {
            Workflow oWorkflow = null;

            if (appObject.User.Manufacturer)
            {
                oWorkflow = appObject.RemoteDataAccessSQL.GetWorkflow(workflowID);
            }
            else
            {
                if (!appObject.NetworkIsAvailable)
                {
                    throw new Exception("Network problems");
                }

                IAlveVioWebService oAlveVioService = CreateAlveVioCustomCPServicesWCF(appObject);
                if (oAlveVioService == null)
                {
                    throw new Exception("Unable to get an instance to custom webservice.");
                }

                GetWorkflowParameters parmIn = new GetWorkflowParameters(workflowID);
                GetWorkflowResponse response = oAlveVioService.GetWorkflow(parmIn);

                if (response.ServiceReturnCode == ReturnCodes.Success)
                {
                    if (!String.IsNullOrEmpty(response.WorkflowTemplateString))
                    {
                        oWorkflow = new Workflow();
                        oWorkflow.LoadSerialization(response.WorkflowTemplateString);
                    }
                }
                else
                {
                    throw new Exception(response.ReturnCodeDetails);
                }
            }

            return oWorkflow;
        }

        /// <summary>
        /// Flags are combined with bitwise OR, so one quote can get Prepay, SuperService and
        /// DelayedOrder together. Prepay applies to prepay clients except rush children whose total
        /// dealer price is zero: a rush child at 0 gets no Prepay, while one at 100 does. For
        /// SuperService, the trigger text returned by reference from the match is written to the
        /// database or the service first, and a failed service update throws.
        /// </summary>
        public WFQType GetWorkflowType(clsApplicationObject appObject, clsQuotation quote)
        {
            WFQType eType = WFQType.None;

            string workflowTrigger = String.Empty;
            bool isPrepay = GetClientPrepayStatus(appObject, quote.ClientID);
            bool isSuperService = SolvaNor.SolvaNor.IsMatchSuperServiceWorkflow(quote, appObject, ref workflowTrigger);
            bool isDelayedOrder = SolvaNor.SolvaNor.IsMatchDelayedOrderWorkflow(quote);

            if (isSuperService)
            {
                if (appObject.User.Manufacturer)
                {
                    CustomRemoteDataAccess.UpdateWFTriggers(quote.QuotationID, workflowTrigger, appObject.AppConfig.SQLServerConnectionString);
                }
                else if (appObject.NetworkIsAvailable)
                {
                    IAlveVioWebService oAlveVioService = null;
                    oAlveVioService = CreateAlveVioCustomCPServicesWCF(appObject);
                    if (oAlveVioService != null)
                    {
                        UpdateWFTriggersParameters parmIn = new UpdateWFTriggersParameters(quote.QuotationID, workflowTrigger);
                        UpdateWFTriggersResponse response = oAlveVioService.UpdateWFTriggers(parmIn);
                        if (response.ServiceReturnCode != ReturnCodes.Success)
                        {
                            throw new Exception("There was an error when updating the workflow triggers" + response.ServiceReturnCode.ToString());
                        }
                    }
                }
            }

            if (isPrepay)
            {
                if (quote.ChildType != ChildQuoteTypes.Rush 
                    || (quote.ChildType == ChildQuoteTypes.Rush && quote.TotalDealerPrice != 0))
                {
                    eType |= WFQType.Prepay;
                }
            }
            if (isSuperService)
            {
                eType |= WFQType.SuperService;
            }
            if (isDelayedOrder)
            {
                eType |= WFQType.DelayedOrder;
            }
           
            return eType;
        }

        /// <summary>
        /// Runs SetExtraFields on each line master before computing the type; BeforeQuoteSave uses
        /// the same order. The type is then stored in the map passed in, and the original
        /// submission time is stamped only when a workflow applies.
        /// </summary>
        public bool DetermineWorkflowTypeForQuote(clsApplicationObject appObject, clsQuotation quote, Dictionary<Guid, WFQType> m_oQuoteWFQType)
        {
            if (quote != null && quote.LineItemMasters != null)
            {
                foreach (clsLineItemMaster lim in quote.LineItemMasters)
                {
                    SolvaNor.SolvaNor.SetExtraFields(lim);
                }
            }

            WFQType type = this.GetWorkflowType(appObject, quote);
            this.UpdateWorkflowTypeMapping(quote.QuotationID,
                type, m_oQuoteWFQType);
            if (type != WFQType.None)
            {
                SolvaNor.SolvaNor.UpdateOriginalSubmissionTime(quote);
            }

            return (type != WFQType.None);
        }


        /// <summary>
        /// Keeps the map free of None entries. None removes an existing key, and any other type
        /// inserts or overwrites the entry, so FindWorkflow finds a key only for quotes that need a
        /// workflow.
        /// </summary>
        public void UpdateWorkflowTypeMapping(Guid quoteId, WFQType type, Dictionary<Guid, WFQType> m_oQuoteWFQType)
        {
            if (m_oQuoteWFQType.ContainsKey(quoteId))
            {
                if (type == WFQType.None)
                {
                    m_oQuoteWFQType.Remove(quoteId);                  
                }
                else
                {
                    m_oQuoteWFQType[quoteId] = type;
                }
            }
            else
            {
                if (type != WFQType.None)
                {
                    m_oQuoteWFQType.Add(quoteId, type);
                }
            }
        }

        /// <summary>
        /// Manufacturers query SQL. Other users ask the service only when online and a client could
        /// be built; otherwise false is returned. A failed service call throws instead of returning
        /// false.
        /// </summary>
        private bool GetClientPrepayStatus(clsApplicationObject appObject, Guid clientID)
        {
            bool prepayStatus = false;

            if (appObject.User.Manufacturer)
            {
                prepayStatus = appObject.RemoteDataAccessSQL.GetPrepayStatus(clientID);
            }
            else if (appObject.NetworkIsAvailable)
            {
                IAlveVioWebService oAlveVioService = null;
                oAlveVioService = CreateAlveVioCustomCPServicesWCF(appObject);
                if (oAlveVioService != null)
                {
                    GetClientPrepayStatusParameters parmIn = new GetClientPrepayStatusParameters(clientID);
                    GetClientPrepayStatusResponse response = oAlveVioService.GetClientPrepayStatus(parmIn);
                    if (response.ServiceReturnCode != ReturnCodes.Success)
                    {
                        prepayStatus = false;
                        throw new Exception("There was an error attempting to get the client prepay status." + response.ServiceReturnCode.ToString());
                    }
                    else
                    {
                        prepayStatus = response.PrepayStatusResult;
                    }
                }
            }

            return prepayStatus;
        }

        /// <summary>
        /// For line masters whose brand is listed for lead time, every Part line gets the
        /// configured part production lead time, and the master takes the same value. Masters of
        /// other brands are left unchanged.
        /// </summary>
        public void SetPartProductionLeadTime(clsLineItemMaster lim, clsApplicationObject appObject)
        {
            if (m_oAlvevioConfig == null)
            {
                m_oAlvevioConfig = new LorriTro.LorriTro(appObject.AppConfig.CustomXML);
            }

            if (m_oAlvevioConfig.BrandsForLeadTime.Contains(lim.BrandID.ToString()))
            {
                foreach (clsLineItem li in lim)
                {
                    if (li.ConfiguratorType == ConfiguratorTypes.Part)
                    {
                        li.LeadTime = m_oAlvevioConfig.PartProductionLeadTime;
                        lim.LeadTime = m_oAlvevioConfig.PartProductionLeadTime;
                    }
                }
            }
        }

        /// <summary>
        /// Removes the estimated ship date, the delivery date range and the confirmed delivery date
        /// from the custom header, and the service team when requested, then writes the whole
        /// document back. Each lookup removes only the first matching node. A missing or empty
        /// header is left as it is.
        /// </summary>
        public void ClearShipDateInformation(clsQuotation quote, bool clearServiceTeam)
        {
            if (quote.QuoteHeader != null && !String.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
            {
                string sQuoteHeaderXML = quote.QuoteHeader.QuoteHeaderXML;

                XmlDocument xd = new XmlDocument();
                xd.LoadXml(sQuoteHeaderXML);

                XmlNode node = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/EstimatedShipDate");
                if (node != null)
                {
                    node.ParentNode.RemoveChild(node);
                }

                node = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/EstimatedDeliveryDateRange");
                if (node != null)
                {
                    node.ParentNode.RemoveChild(node);
                }

                node = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/ConfirmedDeliveryDate");
                if (node != null)
                {
                    node.ParentNode.RemoveChild(node);
                }

                if (clearServiceTeam)
                {
                    // When the date is removed the service team will not be able to be determined either
                    node = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/ServiceTeam");
                    if (node != null)
                    {
                        node.ParentNode.RemoveChild(node);
                    }
                }

                quote.QuoteHeader.QuoteHeaderXML = xd.OuterXml;
            }
        }

        /// <summary>
        /// Loads zones for the quote's client and ship-to address through the cache. Manufacturers
        /// use SQL, online users use the service, and offline users get an error. Example keys:
        /// integration ID X with no address gives "X", and with address G gives "X|G". Errors are
        /// shown to the user and not cached, and an empty integration ID returns an empty list.
        /// After a load without error, zones flagged AlertUser are reported once and the last
        /// update check is recorded.
        /// </summary>
        public List<ClientDeliveryZone> GetDeliveryZones(clsQuotation quote, clsApplicationObject appObject,
            out string sErrorMessage)
        {
            sErrorMessage = String.Empty;
            List<ClientDeliveryZone> deliveryZones = new List<ClientDeliveryZone>();

            string clientIntegrationId = appObject.DataAccess.GetClientIntegrationID(quote.ClientID);
            Guid shippingAddressID = SolvaNor.SolvaNor.GetShipAddressIDFromQuoteHeader(quote);

            if (!String.IsNullOrEmpty(clientIntegrationId))
            {
                string cacheKey = clientIntegrationId + (shippingAddressID == Guid.Empty ? 
                    "" : ("|" + shippingAddressID.ToString()));

                if (m_oDeliveryZoneCache.ContainsKey(cacheKey))
                {
                    deliveryZones = m_oDeliveryZoneCache[cacheKey];
                }
                else
                {
                    if(appObject.User.Manufacturer)
                    {
                        // The integration ID is passed by reference and may come back changed. The
                        // cache key was already built from the original value.
                        deliveryZones = CustomRemoteDataAccess.GetDeliveryZones(
                            shippingAddressID, ref clientIntegrationId, appObject.User.UserID, appObject.AppConfig.SQLServerConnectionString);
                    }
                    else if (!appObject.NetworkIsAvailable)
                    {
                        sErrorMessage = "Delivery zones and estimated ship date are not available in disconnected mode.";
                    }
                    else
                    {
                        deliveryZones = LoadDeliveryZonesFromWebService(shippingAddressID, ref clientIntegrationId, appObject, out sErrorMessage);
                    }

                    if (String.IsNullOrEmpty(sErrorMessage))
                    {
                        // The cached list is the same object that is returned, so later changes to
                        // its zones also show in the cache.
                        m_oDeliveryZoneCache.Add(cacheKey, deliveryZones);
                    }
                }
            }

            if (!String.IsNullOrEmpty(sErrorMessage))
            {
                MessageBox.Show("The system was unable to load delivery zone information. You will not be able to set the ship date on the quote."
                    + Environment.NewLine + Environment.NewLine + sErrorMessage);
            }
            else
            {
                if (deliveryZones.Any(x => x.AlertUser))
                {
                    StringBuilder sb = new StringBuilder();

                    sb.AppendLine("Your delivery zone has been updated.");

                    foreach (ClientDeliveryZone zone in deliveryZones.Where(x => x.AlertUser))
                    {
                        // Clearing AlertUser on the zone object also clears it in the cached list,
                        // so the same alert is not shown again for this key until the entry is
                        // evicted.
                        zone.AlertUser = false;

                        // An EffectiveEndDate of DateTime.MinValue means the zone has no end, so
                        // only the start date is listed.
                        if (zone.EffectiveEndDate != DateTime.MinValue)
                        {
                            sb.AppendLine(
                                String.Format("{0} - Starting on {1} and ending on {2}",
                                zone.Name, zone.EffectiveStartDate.ToShortDateString(), zone.EffectiveEndDate.ToShortDateString()));
                        }
                        else
                        {
                            sb.AppendLine(
                                String.Format("{0} - Starting on {1}",
                                zone.Name, zone.EffectiveStartDate.ToShortDateString()));
                        }
                    }

                    MessageBox.Show(sb.ToString(), "Delivery Zone Alert");
                }

                // The last update check is recorded under the integration ID as it stands after
                // the load. This also happens for an empty ID and for a cache hit.
                if (appObject.User.Manufacturer)
                {

                    using (SqlConnection connection = new SqlConnection(appObject.AppConfig.SQLServerConnectionString))
                    {
                        connection.Open();
                        CustomRemoteDataAccess.SetLastUpdateCheck(appObject.User.UserID, clientIntegrationId, connection);
                    }
                }
                else
                {
                    IAlveVioWebService oAlveVioService = CreateAlveVioCustomCPServicesWCF(appObject);

                    if (oAlveVioService != null)
                    {
                        LastUpdateCheckInputParam parameters = new LastUpdateCheckInputParam();
                        parameters.ClientIntegrationId = clientIntegrationId;
                        parameters.UserId = appObject.User.UserID;
                        oAlveVioService.SetLastUpdateCheck(parameters);

                    }
                }
            }

            return deliveryZones;
        }

        /// <summary>
        /// This is required to fix a bug in Braberen where the custom control XML does not remove children as
        /// the user role is changed.
        /// </summary>
        /// <param name="quote"></param>
        private void ClearConfigurableQuoteHeaderFields(clsQuotation quote, clsApplicationObject appobject)
        {
            XmlDocument quoteHeaderXML = new XmlDocument();
            XmlNode pCustomQuoteHeaderNode = null;

            quoteHeaderXML.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
            XmlNode oQuotationHeaderNode = quoteHeaderXML.DocumentElement;                     

            List<XmlNode> toBeRemoved = new List<XmlNode>();

            // Children of QuoteHeaderData/QuoteHeader under the root are marked for removal when
            // three things hold: the name contains "Configurable", the header configuration gives
            // the field a visible-security right, and the user lacks that right. Fields with no
            // right configured stay.
            pCustomQuoteHeaderNode = oQuotationHeaderNode.SelectSingleNode("QuoteHeaderData/QuoteHeader"); 
            if (pCustomQuoteHeaderNode != null)
            {
                foreach (XmlNode oChild in pCustomQuoteHeaderNode.ChildNodes)
                {
                    if (oChild.Name.IndexOf("Configurable") > -1
                        && appobject.AppConfig.baseQuoteHeaderConfiguration.ConfigValues.ContainsKey(oChild.Name))
                    {
                        BaseQuoteHeaderField oField = appobject.AppConfig.baseQuoteHeaderConfiguration.ConfigValues[oChild.Name];
                        if (!String.IsNullOrEmpty(oField.VisibleSecurity)
                            && !appobject.User.ValidateSecurity(oField.VisibleSecurity))
                        {
                            toBeRemoved.Add(oChild);
                        }
                    }
                }

                // Nodes are removed only after the walk ends, because removing children while
                // enumerating ChildNodes would disturb the enumeration.
                foreach (XmlNode oRemove in toBeRemoved)
                {
                    pCustomQuoteHeaderNode.RemoveChild(oRemove);
                }

                // The header is written back only when the QuoteHeader node was found.
                quote.QuoteHeader.QuoteHeaderXML = oQuotationHeaderNode.OuterXml;
            }
        }

        /// <summary>
        /// Refreshes the base groups from the client on every open, and computes associated groups
        /// only when the quote has base groups but no associated ones. It shows the effective-date
        /// notice unless the user has the right that turns it off. For editable quotes that are not
        /// ordered, it regenerates stale lead times. It also copies the lockout status into special
        /// header data.
        /// </summary>
        public override bool AfterQuoteOpen(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            XmlDocument xd = new XmlDocument();

            oQuote.BaseProductGroups = AlvevioShared.GetProductGroupsForClient(oQuote.ClientID, oAppObject);

            //If we have product groups, but no associated populate the quote
            if (oQuote.BaseProductGroups.Count > 0 && oQuote.AssociatedProductGroups.Count <= 0)
            {
                RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(oQuote, oAppObject);
            }

            if (!oAppObject.User.ValidateSecurity("CALRILIN_DisableEffectiveDateMessageOnOpen")
                && oQuote.QuoteHeader != null
                && !string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
            {
                XmlNode oQuoteEffectiveDate = null;
                xd.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
                oQuoteEffectiveDate = xd.DocumentElement.SelectSingleNode("QuoteHeaderData/QuoteHeader/QuoteEffectiveDate");
                if (oQuoteEffectiveDate != null && oQuoteEffectiveDate.Attributes.Count > 0)
                {
                    XmlAttribute oAttribute = oQuoteEffectiveDate.Attributes["Value"];
                    if (oAttribute != null && !string.IsNullOrWhiteSpace(oAttribute.Value))
                    {
                        MessageBox.Show("This quote has a Quote Effective Date. Pricing and configuration data may be inaccurate.", "Quote Effective Date", MessageBoxButtons.OK);
                    }
                }
            }

            if (oAppObject.AppConfig.GenerateLeadTimesLocally
                && oQuote.Status != QuoteStatus.Ordered
                && !oQuote.ReadOnly
                && IsLeadTimeLogicEnabled(oQuote, oAppObject))
            {
                GenerateLeadTimes(oQuote, oAppObject);
            }

            // The same XmlDocument is reused; LoadXml replaces whatever the earlier load put in
            // it.
            if (!string.IsNullOrEmpty(oQuote.QuoteHeader.QuoteHeaderXML))
            {
                xd.LoadXml(oQuote.QuoteHeader.QuoteHeaderXML);
                XmlNode oLockOutStatus = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/LockoutStatus");
                if (oLockOutStatus != null)
                {
                    // Stored as the special header value DeferredReleaseValue. When the node is
                    // absent, the previous value stays.
                    oQuote.SetSpecialHeaderData("DeferredReleaseValue", oLockOutStatus.InnerText);
                }
            }

            return base.AfterQuoteOpen(oQuote, oAppObject);
        }

        /// <summary>
        /// Offline users get a message and no lead time only when lead-time logic applies to this
        /// quote; otherwise the base decides.
        /// </summary>
        public override bool BeforeQuoteLeadTime(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            if (!oAppObject.NetworkIsAvailable &&
                IsLeadTimeLogicEnabled(oQuote, oAppObject))
            {
                MessageBox.Show("Lead time is not available in disconnected mode.");
                return false;
            }
            return base.BeforeQuoteLeadTime(oQuote, oAppObject);
        }

        /// <summary>
        /// Starts from the local zone. For manufacturers it builds a fixed-offset zone from the
        /// database server's clock. The offset is the local UTC offset plus the gap to server time,
        /// moved 30 seconds away from zero and then cut to whole minutes, which rounds it to the
        /// nearest minute. Example: a local offset of -5:00 and a server ahead by 1:00:12 give
        /// -3:59:48, then -4:00:18, then -4:00.
        /// </summary>
        public override void AfterLaunchBraberen(AfterLaunchBraberenInfo launchInfo)
        {
            base.AfterLaunchBraberen(launchInfo);

            ServerTimeZone = TimeZoneInfo.Local;

            if (launchInfo.AppObject.User.Manufacturer)
            {
                DateTime serverTime = launchInfo.AppObject.RemoteDataAccessSQL.GetServerTime();

                TimeSpan tsOffset = TimeZoneInfo.Local.GetUtcOffset(DateTime.Now) + (serverTime - DateTime.Now);
                
                if (tsOffset.TotalSeconds > 0)
                    tsOffset = tsOffset.Add(new TimeSpan(0, 0, 30));
                else
                    tsOffset = tsOffset.Add(new TimeSpan(0, 0, -30));

                // Only hours and minutes are kept, so the seconds left after rounding are dropped.
                tsOffset = new TimeSpan(tsOffset.Hours, tsOffset.Minutes, 0);

                string serverTimeZoneName = "AlveVio Server Time";
                ServerTimeZone = TimeZoneInfo.CreateCustomTimeZone(serverTimeZoneName, tsOffset, serverTimeZoneName, serverTimeZoneName);
            }
        }

        /// <summary>
        /// Runs the base check first and returns its result unless the buyout check refuses the
        /// open. A quote counts as a buyout when its first line has a buyout location, its first
        /// master has a source master, it is not a child quote and it has a parent. An alternate
        /// with one parent stays a buyout only if that parent is also an alternate. The outcome is
        /// stored as "True" or "False" under isBuyout, which GetDefaultShippingBranchIdForQuote
        /// reads.
        /// </summary>
        public override bool BeforeQuoteOpen(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            bool canOpen = base.BeforeQuoteOpen(oQuote, oAppObject);

            clsLineItemMaster oParentLIM = new clsLineItemMaster();
            clsLineItem oParentLI = new clsLineItem();
            bool isBuyout = false;
            SimpleQuoteOperations oSimpleQuoteOperations = new SimpleQuoteOperations(oAppObject);
            if (oQuote.LineItemMasters.Count > 0)
            {
                oParentLIM = (clsLineItemMaster)oQuote.LineItemMasters[0];

                // Only the first line master's first line is examined, so the result depends on
                // which master comes first.
                isBuyout = (!String.IsNullOrEmpty(((clsLineItem)oParentLIM.LineItems[0]).ExtraFields[11].ToString())
                    && oParentLIM.SourceLineItemMaster != Guid.Empty
                    && oQuote.ChildType == ChildQuoteTypes.None 
                    && oQuote.ParentQuotes.Count > 0);
                if (isBuyout && oQuote.IsAlternateQuote && oQuote.ParentQuotes.Count == 1)
                {
                    // Much of this code looks like it's performing a custom function. However, if the oQuote contains any database connections, it will cause subsequent queries directed to different connections
                    // to throw exceptions. To avoid this, we're creating a new quote.
                    clsQuotation quote = new clsQuotation();
                    QuoteRelationShip oQuoteRelationShip = (QuoteRelationShip)oQuote.ParentQuotes[0];
                    quote.QuotationID = oQuoteRelationShip.ParentID;
                    oSimpleQuoteOperations.LoadQuote(oQuoteRelationShip.ParentID, ref quote, new LineLoadingOptions { CheckLocking = false, LoadQuoteWithoutLines = true, LoadUnitConfigurations = false, SkipLoadingUnitDrawings = true, });
                    if (!quote.IsAlternateQuote)
                    {
                        isBuyout = false;
                    }
                }
            }
            oQuote.SetSpecialHeaderData("isBuyout", isBuyout.ToString());

            if (!oAppObject.User.ValidateSecurity("CALRILIN_CanViewBuyouts"))
            {
                if (isBuyout)
                {
                    MessageBox.Show("You do not have permission to view this quote");
                    return false;
                }
            }

            // Manufacturers who may view buyouts are warned about related buyout quotes with lines
            // in production, but they are not blocked.
            if (oAppObject.User.Manufacturer)
            {
                List<string> quotesInProduction = CustomRemoteDataAccess.GetBuyoutQuotesBeingManufactured(oQuote.QuoteNumber, oAppObject.AppConfig.SQLServerConnectionString);
                if (oAppObject.User.ValidateSecurity("CALRILIN_CanViewBuyouts") && quotesInProduction.Count > 0)
                {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine("One or more lines on the following related quotes are in production. Do not cancel this order");
                    foreach (string quoteNumber in quotesInProduction)
                    {
                        sb.AppendLine(quoteNumber);
                    }
                    MessageBox.Show(sb.ToString());
                }
            }
       
            // Saved quotes with lines get their ship date recalculated against the current
            // delivery zones and excluded dates, with the header's estimated ship date as the
            // cut-off.
            if (oQuote.LineItemMasterCount() > 0
                && oQuote.Status == QuoteStatus.Saved
                && IsLeadTimeLogicEnabled(oQuote, oAppObject))
            {
                string error;
                DateTime cutOffTime = SolvaNor.SolvaNor.GetEstimatedShipDateFromQuoteHeader(oQuote);
                List<ClientDeliveryZone> deliveryZones = GetDeliveryZones(oQuote, oAppObject, out error);
                ExcludedDatesList excludedDatesList = oAppObject.DataAccess.GetAllExcludedDates();
                DateTime maxShipDate = DateTime.Now.AddDays(oAppObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                SolvaNor.SolvaNor.CalculateShipDate(
                    oQuote, excludedDatesList, deliveryZones, maxShipDate, cutOffTime, null);
            }

            return canOpen;
        }

        /// <summary>
        /// Evicts the delivery-zone cache entry for the closing quote, so the next open reloads its
        /// zones. The key must be built exactly as in GetDeliveryZones, or the entry stays in the
        /// cache.
        /// </summary>
        public override void BeforeCloseQuote(BeforeCloseQuoteInfo closeQuoteInfo)
        {
            string integrationID = closeQuoteInfo.AppObject.DataAccess.GetClientIntegrationID(
                closeQuoteInfo.Quote.ClientID);
            Guid shipID = SolvaNor.SolvaNor.GetShipAddressIDFromQuoteHeader(closeQuoteInfo.Quote);

            if (!String.IsNullOrEmpty(integrationID))
            {
                string cacheKey = integrationID + (shipID == Guid.Empty ? 
                    "" : ("|" + shipID.ToString()));

                if (m_oDeliveryZoneCache.ContainsKey(cacheKey))
                {
                    m_oDeliveryZoneCache.Remove(cacheKey);
                }
            }
        }

        /// <summary>
        /// A non-empty extra field 11 on the first line marks a buyout line. Users who may reorder
        /// are manufacturers with Reorder or anyone with ReOrderQuote. For them, the location and
        /// the configuration hash are saved in special header data for AfterEditLineItem. They are
        /// refused if this quote is itself a buyout or the line is already in production; otherwise
        /// the line's pricing is unlocked.
        /// </summary>
        public override bool BeforeEditLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject)
        {
            bool retVal = true;
            string buyoutLocation = String.Empty;
            clsLineItem oFirstLine = oSelectedLIM.FirstLineOrNull;
            
            if (oFirstLine != null)
            {
                buyoutLocation = oFirstLine.ExtraFields[11].ToString();
            }

            if (!String.IsNullOrEmpty(buyoutLocation))
            {
                if ((oAppObject.User.Manufacturer && oAppObject.User.ValidateSecurity("Reorder")) || 
                    oAppObject.User.ValidateSecurity("ReOrderQuote"))
                {
                    oQuote.SetSpecialHeaderData("BuyoutLocation", buyoutLocation);
                    oQuote.SetSpecialHeaderData("LIMHashCode", oSelectedLIM.UnitConfigurationHashCode);
                    if (oQuote.ParentQuotes.Count > 0 
                        && oQuote.ChildType == ChildQuoteTypes.None 
                        && !oQuote.IsAlternateQuote)
                    {
                        MessageBox.Show("You can not edit a line on a buyout quote");
                        return false;
                    }

                    if (CustomRemoteDataAccess.CheckIfChildLineItemIsInProduction(oSelectedLIM.LineItemMasterID, oQuote.QuotationID, oAppObject.AppConfig.SQLServerConnectionString))
                    {
                        MessageBox.Show("This is a buyout line and is already in production. You can not edit this line.");
                        return false;
                    }

                    UnlockLineItemPricing(oSelectedLIM);
                    MessageBox.Show("You are editing a buyout line. After editing this line both this quote and the related buyout quote will be saved.");
                }
                else
                {
                    MessageBox.Show("You can not reorder this quote so you can not edit this line item");
                }
            }

            // When product-group dates are on, a Part line stopped as outside the quote's groups
            // cannot be edited. Two confirmations mark it deleted, and the edit is refused either
            // way.
            if (oAppObject.AppConfig.UseProductGroupDates && 
                ((clsLineItem)(oSelectedLIM.LineItems[0])).ConfiguratorType == ConfiguratorTypes.Part &&
                oSelectedLIM.StopType == StopTypeEnum.NoLongerAvailableAssociatedProductGroup)
            {
                if (MessageBox.Show("This line is incompatible with the available product groups for this quote and cannot be edited. Would you like to delete this part line item?", "Product Group Line Item Error", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                {
                    if (MessageBox.Show("Are you sure you would like to delete this part line item?", "Product Group Line Item Error", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                    {
                        oSelectedLIM.Deleted = true;
                    }
                }

                retVal = false;
            }

            //This code just ensures that we do not calculate the wrong associated product groups right away, we actually need to do it in the AfterEditLineItem
            oQuote.AssociatedProductGroups = new List<string>(oQuote.BaseProductGroups);

            // Groups are narrowed only by the ProductGroup fields of other live, uncanceled
            // masters. The master being edited is left out, so its old groups do not restrict the
            // edit.
            if (oQuote.LineItemMasters.Count > 0)
            {
                foreach (clsLineItemMaster limTemp in oQuote.LineItemMasters)
                {
                    if (limTemp.Deleted == false &&
                        limTemp.AllLinesCanceled == false &&
                        limTemp.LineItemMasterID != oSelectedLIM.LineItemMasterID)
                    {
                        string productGroupTemp = AlvevioShared.GetLineItemMasterExtraField(limTemp, "ProductGroup");
                        if (!String.IsNullOrEmpty(productGroupTemp))
                        {
                            List<string> limProdGroups = productGroupTemp.Split(',').Select(g => g.Trim()).ToList();
                            oQuote.AssociatedProductGroups = oQuote.AssociatedProductGroups.Intersect(limProdGroups).ToList();
                        }

                        List<string> limAssocGroups = oQuote.AssociatedProductGroups.Intersect(limTemp.AssociatedProductGroups).ToList();
                    }
                }
            }

            return retVal; 
        }

        /// <summary>
        /// Resets the associated groups to base. When a manufacturer edits a buyout line whose
        /// configuration hash changed, the location is stamped on its lines. The sourced master in
        /// the buyout quote is then replaced with a zero-priced, price-locked clone of the edited
        /// master, and both quotes are saved. The saved header data is cleared afterwards, and the
        /// setup charge is recalculated unless it was edited by hand.
        /// </summary>
        public override bool AfterEditLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsApplicationObject oAppObject)
        {
            oQuote.AssociatedProductGroups = new List<string>(oQuote.BaseProductGroups);

            string buyoutLocation = oQuote.GetSpecialHeaderData("BuyoutLocation");
            SimpleQuoteOperations oSimpleQuoteOperations = new SimpleQuoteOperations(oAppObject);

            // Only manufacturers replace the buyout copy; for other users the saved header data is
            // just cleared below.
            if (oAppObject.User.Manufacturer && !String.IsNullOrEmpty(buyoutLocation))
            {
                if (oSelectedLIM.UnitConfigurationHashCode != oQuote.GetSpecialHeaderData("LIMHashCode"))
                {
                    SetBuyoutExtraField(oSelectedLIM, buyoutLocation);
                    List<clsQuotation> childQuotes = CustomRemoteDataAccess.GetAllBuyoutQuotes(oQuote, oAppObject);
                    clsQuotation buyoutQuote = FindBuyoutQuote(buyoutLocation, childQuotes);
                    
                    if (buyoutQuote != null)
                    {
                        foreach (clsLineItemMaster oLIM in buyoutQuote.LineItemMasters)
                        {
                            if (oLIM.SourceLineItemMaster == oSelectedLIM.LineItemMasterID)
                            {
                                oLIM.Deleted = true;

                                // The clone is numbered one past the buyout quote's current master
                                // count and points back at the edited master through
                                // SourceLineItemMaster.
                                clsLineItemMaster oClonedLim = oSelectedLIM.SmartClone(buyoutQuote.LineItemMasters.Count + 1);

                                oClonedLim.SourceLineItemMaster = oSelectedLIM.LineItemMasterID;
                                ZeroOutLineItemMaster(oClonedLim);
                                buyoutQuote.AddLineItemMaster(oClonedLim);
                                buyoutQuote.DeleteLineItemMaster(oLIM);
                                oSimpleQuoteOperations.SaveQuote(buyoutQuote, true, true, true);
                                oSimpleQuoteOperations.SaveQuote(oQuote, true, true, true);

                                break;
                            }
                        }

                    }

                }
            }

            oQuote.SetSpecialHeaderData("LIMHashCode", String.Empty);
            oQuote.SetSpecialHeaderData("BuyoutLocation", String.Empty);

            //This is required because AF doesn't call RefreshLines line after this event like it does after the editing has been complete
            
            if (oQuote.ExtraFields[9] == null)
                oQuote.ExtraFields[9] = "";

            if (oQuote.ExtraFields[9].ToString() != "1")
            {
                CalculateSetupCharge(oQuote, oAppObject);

            }

            return base.AfterEditLineItem(oQuote, oSelectedLIM, oAppObject);
        }

        /// <summary>
        /// Narrows the quote's groups by the edited master once the edit attempt has finished.
        /// </summary>
        public override bool AfterEditLineItemAttempt(clsQuotation quote, clsLineItemMaster LIM, clsApplicationObject appObject, bool currentResult)
        {
            SpecialLineAssociatedProductGroups(quote, LIM, appObject);

            return base.AfterEditLineItemAttempt(quote, LIM, appObject, currentResult);
        }

        /// <summary>
        /// Narrows the quote's groups by the inserted master, in the same way as for a new line.
        /// </summary>
        public override bool AfterInsertLineItem(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsLineItemMaster oInsertedLIM, clsApplicationObject oAppObject)
        {
            SpecialLineAssociatedProductGroups(oQuote, oInsertedLIM, oAppObject);

            return base.AfterInsertLineItem(oQuote, oSelectedLIM, oInsertedLIM, oAppObject);
        }

        /// <summary>
        /// Fills the base groups from the client when they are empty and picks the associated
        /// groups by how many line masters use each base group. The first chosen group then sets
        /// the shipping branch.
        /// </summary>
        public override bool AfterQuoteUpdatePK(BeforeAndAfterQuoteUpdatePKInfo Parameters)
        {
            if (Parameters.Quote.BaseProductGroups.Count < 1)
            {
                Parameters.Quote.BaseProductGroups = AlvevioShared.GetProductGroupsForClient(Parameters.Quote.ClientID, Parameters.AppObject);
            }

            CalculateAssociatedProductGroupsAfterPKUpdate(Parameters.Quote);
            if (Parameters.Quote.AssociatedProductGroups.Count > 0)
            {
                string assocProductGroup = Parameters.Quote.AssociatedProductGroups[0];
                RefreshQuote = AlvevioShared.SetQuoteShippingBranchId(assocProductGroup, Parameters.Quote, false, Parameters.AppObject);
            }

            return base.AfterQuoteUpdatePK(Parameters);
        }

        #endregion
    
        #region Delayed Release and Co.
        //Custom Menu Option Related:
        public override List<TormeVex.CustomerCPMenuOption> GetCustomMenuOptions(GetCustomerCPMenuOptionsParameters parameters)
        {
            var customMenuOptions = new List<TormeVex.CustomerCPMenuOption>();

            // The application object is cached here because the click handlers receive only sender
            // and event arguments.
            if (m_oAppObject == null && parameters.AppObject != null)
            {
                m_oAppObject = parameters.AppObject;
            }

            if (m_oAppObject.User.ValidateSecurity("AllowBidSheetCreation"))
            {
                customMenuOptions.Add(new TormeVex.CustomerCPMenuOption() { Name = "Bid Sheets", ClickEvent = LaunchBidSheet_Click });
            }

            if (parameters.AppObject.User.ValidateSecurity("CALRILIN_CanScheduleDelayedRelease"))
            {
                customMenuOptions.Add(new TormeVex.CustomerCPMenuOption() { Name = "Delayed Release", ClickEvent = LaunchDelayedRelease_Click });
            }

            if (m_oAppObject.User.ValidateSecurity("CNR_ReadOnlyDiscountEditor") || m_oAppObject.User.ValidateSecurity("CNR_AccessToDiscountEditor"))
            {
                customMenuOptions.Add(new TormeVex.CustomerCPMenuOption() { Name = "Client/Company Discounts", ClickEvent = LaunchClientCompanyDiscounts_Click });
            }

            if (m_oAppObject.User.ValidateSecurity("CNR_AccessToDiscountWindow"))
            {
                customMenuOptions.Add(new TormeVex.CustomerCPMenuOption() { Name = "Edit Discounts...", ClickEvent = LaunchEditDiscounts_Click });
            }

            return customMenuOptions;
        }

        /// <summary>
        /// Launches the Edit Discounts screen.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LaunchEditDiscounts_Click(object sender, EventArgs e)
        {
            // Without a connection string the discount screen cannot open, so an error is shown
            // instead.
            if (!String.IsNullOrWhiteSpace(this.m_oAppObject.AppConfig.SQLServerConnectionString))
            {
                Discounts d = new Discounts(this.m_oAppObject.AppConfig.SQLServerConnectionString, this.m_oAppObject.AppConfig.ApplicationIconActual, this.m_oAppObject.AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP);
                d.ShowDialog(); 
            }
            else
            {
                MessageBox.Show("Can't find Braberen database.", "Error");
            }
        }

        /// <summary>
        /// Launches the Manage Client and Company Discounts screen
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LaunchClientCompanyDiscounts_Click(object sender, EventArgs e)
        {
            bool isReadOnly = false;

            // The editor is read-only only when the user has the read-only right and lacks full
            // access; a user holding both rights gets full access.
            isReadOnly = m_oAppObject.User.ValidateSecurity("CNR_ReadOnlyDiscountEditor") && !m_oAppObject.User.ValidateSecurity("CNR_AccessToDiscountEditor") ? true : false;
            bool allowDelete = m_oAppObject.User.ValidateSecurity("CNR_DiscountEditorAllowDelete");
            bool clearLog = m_oAppObject.User.ValidateSecurity("CNR_DiscountEditorClearLog");

            ObbeLor.Views.ClientDiscountDialogView dialog = new ClientDiscountDialogView(this.m_oAppObject.AppConfig.SQLServerConnectionString, this.m_oAppObject.User.UserID, isReadOnly, allowDelete, clearLog);
            dialog.ShowDialog();
        }
        #endregion

        #region RunCustomIntegration and Co
        /// <summary>
        /// Blocks the BOM export while the quote has unsaved changes, so the export matches the
        /// saved quote.
        /// </summary>
        public override bool BeforeRunCustomIntegration(BeforeRunCustomIntegrationData beforeRunCustomIntegrationParam)
        {
            if(beforeRunCustomIntegrationParam.QuoteDirtyStatus  != DirtyStatus.Saved)
            {
                MessageBox.Show("There are changes on current quote. Please first save quote then Export BOM.", "Warning Message",  MessageBoxButtons.OK);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Asks for a folder and writes the quote's BOM cost export as a CSV named after the quote
        /// number, for example "Q123 Cost Export.csv". Cancelling the dialog or getting a null cost
        /// result writes nothing.
        /// </summary>
        public override void RunCustomIntegration(RunCustomIntegrationData param)
        {
            if (param != null && param.Quote != null)
            {
                string m_sPath = string.Empty;
                FolderBrowserDialog oFolder = new FolderBrowserDialog();

                if (oFolder.ShowDialog() == DialogResult.OK)
                {
                    AlveVioExportBom exportBom = new AlveVioExportBom();
                    QuoteBomCost quoteBomCost = exportBom.GenerateQuoteBomCost(param.AppObject, param.Quote);
                    if (quoteBomCost != null)
                    {
                        string fileName = param.Quote.QuoteNumber + " Cost Export.csv";
                        m_sPath = oFolder.SelectedPath;
                        exportBom.GenerateCSVDataToExport(quoteBomCost).Save(fileName, m_sPath);
                    }
                }
            }
        }

        /// <summary>
        /// Shown only to manufacturer users with the PGExportBOMCSV right. A null application
        /// object or user hides the button.
        /// </summary>
        public override bool CustomIntegrationButtonVisible(clsApplicationObject appObject)
        {
            if (appObject != null && appObject.User != null && appObject.User.Manufacturer && appObject.User.ValidateSecurity("PGExportBOMCSV")) 
            {
                return true;
            }
            return false;
        }
        #endregion
        /// <summary>
        /// Enabled only when the application is not disabled and the quote has at least one line
        /// master.
        /// </summary>
        public override bool CustomIntegrationButtonEnabled(clsApplicationObject appObject, clsQuotation quote)
        {
            bool result = false;

            if (appObject.ApplicationDisabled)
            {
                return result;
            }
            
            if (quote != null && quote.LineItemMasters.Count > 0)
            {
                result = true;
            }

            return result;
        }

        /// <summary>
        /// A buyout line shades the row in the configured buyout color and ends the loop.
        /// Otherwise, styling the first master resets the line master extra fields on the quote. A
        /// row that is still white, on a quote whose workflow is not complete, gets a fixed
        /// highlight when the selected line matches the super service or delayed order workflow.
        /// The method returns true in every case.
        /// </summary>
        public override bool GetLineItemStyle(clsQuotation oQuote, clsLineItemMaster oSelectedLIM, clsLineItem oSelectedLI, clsApplicationObject oAppObject, ref TormeVex.LineItemStyle Style)
        {

            foreach (clsLineItem oLI in oSelectedLIM.LineItems)
            {
                if (LineIsBuyout(oLI))
                {
                    Style.BackColor = ColorTranslator.FromHtml(m_oAlvevioConfig.BuyoutShadingValue);
                    break;
                }

                if (oSelectedLIM.Number == oQuote.LineItemMasters[0].Number)
                {
                    SolvaNor.SolvaNor.ResetLIMExtraFieldsOnQuote(
                        oQuote);
                }
                if (Style.BackColor == Color.White &&
                    !oQuote.QuoteWFInfo.WorkflowCompleted)
                {
                    if (SolvaNor.SolvaNor.IsLineItemMatchSuperServiceWorkflow(
                            oQuote, oAppObject, oSelectedLI)
                        || SolvaNor.SolvaNor.IsLineItemMatchDelayedOrderWorkflow(
                            oSelectedLI))
                    {
                        Style.BackColor = ColorTranslator.FromHtml("#e7bbde");
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Merges client discounts with base discounts by name. For a name in both lists, the
        /// client's discount wins when its value is positive and it has an effective date.
        /// Otherwise the base discount is used when its value is positive and the client has no
        /// effective date covering effectiveDate; failing both, the name is dropped. Names found in
        /// only one list are kept as they are. Example: client X at 0 with no date and base X at 5
        /// with no current client date give base X.
        /// </summary>
        public TormeVex.DiscountInfoList FilterClientCompanyDiscounts(TormeVex.DiscountInfoList clientCompanyDiscounts, TormeVex.DiscountInfoList baseDiscounts, DateTime effectiveDate, Guid clientID, clsApplicationObject appObject)
        {
            TormeVex.DiscountInfoList discountsList = new TormeVex.DiscountInfoList();

            foreach (ClientCompanyDiscountInfo oClientDiscount in clientCompanyDiscounts)
            {
                TormeVex.DiscountInfo oBaseDiscount = null;

                // The first base discount with the same name is used, and names are compared
                // case-sensitively.
                foreach (TormeVex.DiscountInfo oDiscounts in baseDiscounts)
                {
                    if (oClientDiscount.Name == oDiscounts.Name)
                    {
                        oBaseDiscount = oDiscounts;
                        break;
                    }
                }

                //If discount exists in both the client and company list then:
                if (oBaseDiscount != null)
                {
                    //If the client discount has a value and an effective date, use the client discount.
                    if (oClientDiscount.Value > 0 && oClientDiscount.HasEffectiveDate)
                    {
                        discountsList.Add(oClientDiscount);
                    }
                    //Otherwise if the client has no current effective date for this discount then:
                    else if (oBaseDiscount.Value > 0 && !ClientHasCurrentDiscountEffectiveDate(clientID, oBaseDiscount.Name, effectiveDate, appObject))
                    {
                        //Use the final discount values from the product group.
                        discountsList.Add(oBaseDiscount);
                    }
                    
                }
                //Otherwise if the discount only exists on the client level then:
                else
                {
                    //Use the discount value from the client discount list.
                    discountsList.Add(oClientDiscount);
                }
            }

            foreach (TormeVex.DiscountInfo oBaseDiscount in baseDiscounts)
            {
                bool baseExists = false;

                foreach (TormeVex.DiscountInfo oDiscount in clientCompanyDiscounts)
                {
                    if (oDiscount.Name == oBaseDiscount.Name)
                    {
                        baseExists = true;
                        break;
                    }
                }

                if (!baseExists)
                {
                    discountsList.Add(oBaseDiscount);
                }
            }

            return discountsList;
        }

        /// <summary>
        /// A default KeyValuePair from FirstOrDefault means the client has no effective dates for
        /// this discount. Otherwise the discount is current when any range contains effectiveDate,
        /// inclusive at both ends.
        /// </summary>
        private bool ClientHasCurrentDiscountEffectiveDate(Guid clientID, string discountName, DateTime effectiveDate, clsApplicationObject appObject)
        {
            bool result = false;

            var discount = appObject.DataAccess.GetClientDiscountEffectiveDates(clientID).Where(p => p.Key == discountName).FirstOrDefault();


            if (!discount.Equals(default(KeyValuePair<string, List<ClientDiscountEffectiveDate>>)))
            {
                if (discount.Value != null && discount.Value.Count > 0 &&
                    discount.Value.Where(p => p.StartDate <= effectiveDate &&
                                          p.EndDate >= effectiveDate).FirstOrDefault() != null)
                {
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Runs the base validation first and returns a base failure unchanged. IntegrationID2 is
        /// checked only when it was changed, that is when it is non-null. A company name of 51 or
        /// more characters fails with a custom message.
        /// </summary>
        public override ValidateCompanyInfoResults ValidateCompany(ValidateCompanyInfoParams param)
        {
            ValidateCompanyInfoResults result = base.ValidateCompany(param);
            if (!result.Success)
                return result;

            if (param.CompanyFieldChanges.IntegrationID2 != null)
            {
                result = ValidateIntegrationID2AndResult(param);
                if (!result.Success)
                    return result;
            }
            if (param.CompanyFieldChanges.CompanyName != null && param.CompanyFieldChanges.CompanyName.Length > 50)
            {
                result.Success = false;
                result.CustomErrorMessage = "The company name needs to be 50 characters or less.";
            }

            return result;
        }

        /// <summary>
        /// Non-manufacturers may not clear IntegrationID2. A new value fails when another company
        /// already uses the uppercased value or when it contains anything other than letters and
        /// digits; both cases report the already-used reason. Example: "ab-1" fails on the hyphen,
        /// while an unused "ab1" passes and is returned as "AB1".
        /// </summary>
        private ValidateCompanyInfoResults ValidateIntegrationID2AndResult(ValidateCompanyInfoParams param)
        {
            ValidateCompanyInfoResults result = new ValidateCompanyInfoResults();
            result.Success = true; // Assume the checks that all return a boolean to be true

            // Then check IntegrationID2
            if (param.CompanyFieldChanges.IntegrationID2 == String.Empty && !param.AppObject.User.Manufacturer) // if it was removed by the user
            {
                result.Success = false;
                result.InvalidReason |= CompanyInfoInvalidReasons.IntegrationID2CannotBeDeleted;
                return result;
            }

            if (!String.IsNullOrEmpty(param.CompanyFieldChanges.IntegrationID2))
            {
                if (param.TwoStepCompanyDataList.Exists(item => item.CompanyIntegrationID2 == (param.CompanyFieldChanges.IntegrationID2.ToUpper())) || !param.CompanyFieldChanges.IntegrationID2.All(c => Char.IsLetter(c) || Char.IsDigit(c)))
                {
                    result.Success = false;
                    result.InvalidReason |= CompanyInfoInvalidReasons.Integration2IDAlreadyUsedForAnotherCompany;
                }

                result.CompanyChangesResult.IntegrationID2 = param.CompanyFieldChanges.IntegrationID2.ToUpper();
            }
            return result;
        }

        /// <summary>
        /// An empty IntegrationID2 stays editable. A set value is read-only for non-manufacturers
        /// and left at the default for manufacturers. The two-step markup group is always hidden.
        /// </summary>
        public override AfterLoadCompanyFormResult AfterLoadCompanyForm(AfterLoadCompanyFormInfo param)
        {
            AfterLoadCompanyFormResult result = new AfterLoadCompanyFormResult();
            if (param.IntegrationID2.Trim().Length == 0)
            {
                result.IntegrationID2IsReadOnly = false;
            }
            else if (param.IntegrationID2.Trim().Length > 0 && !param.AppObject.User.Manufacturer) // Don't allow non-manufactuerers to edit Integration ID 2 if set
            {
                result.IntegrationID2IsReadOnly = true;
            }
            

            result.HideTwoStepMarkupGroupBox = true;

            return result;
        }

        
        #region Custom Methods
        /// <summary>
        /// Rebuilds the new quote's product groups for its client and keeps a shipping branch
        /// override when the user may override it. It warns about lines outside the new groups and
        /// resets several custom header fields. It returns false when any of those header fields is
        /// missing.
        /// </summary>
        private bool BeforeQuoteCopyAndAlternateCommon(clsQuotation oldQuote, clsQuotation newQuote, clsApplicationObject appObject)
        {
            bool isGood = true;

            newQuote.BaseProductGroups = AlvevioShared.GetProductGroupsForClient(newQuote.ClientID, appObject);
            newQuote.AssociatedProductGroups = new List<string>(newQuote.BaseProductGroups);
            RefreshQuote = AlvevioShared.CalculateAssociatedProductGroups(newQuote, appObject);

            // With the override right, the old quote's branch counts as overridden when it differs
            // from the default branch of the old quote's first group. An override is copied to the
            // new quote; otherwise the new quote's branch follows its own first group.
            if (appObject.User.ValidateSecurity("OverrideShippingBranchBrandLock"))
            {
                string assocProductGroup = null;

                if (oldQuote.AssociatedProductGroups.Count > 0)
                {
                    assocProductGroup = oldQuote.AssociatedProductGroups[0];
                }
                if(assocProductGroup !=null)
                {
                    List<Guid> shippingBranchIDs = appObject.DataAccess.GetShippingBranchIdsForProductGroup(assocProductGroup);
                    Guid shippingBranchID = Guid.Empty;

                    if (shippingBranchIDs.Count > 0)
                    {
                        shippingBranchID = shippingBranchIDs[0];
                    }

                    if (shippingBranchID == oldQuote.ShippingBranchID)
                    {
                        RefreshQuote = AlvevioShared.SetQuoteShippingBranchId(newQuote.AssociatedProductGroups[0], newQuote, true, appObject);
                    }
                    else
                    {
                        newQuote.ShippingBranchID = oldQuote.ShippingBranchID;
                    }
                }
            }

            if (CheckForInvalidLineItemMasterAfterQuoteCopy(newQuote))
            {
                MessageBox.Show("Some or all of the lines you are trying to copy are incompatible with the product groups available in the target quote.", "Product Group Line Item Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }

            // &= does not short-circuit, so every field is reset even after one turns out to be
            // missing.
            isGood &= SetCustomHeaderValue(newQuote, "JobSiteDelivery", "No");
            isGood &= SetCustomHeaderValue(newQuote, "CustomerCare", "");
            isGood &= SetCustomHeaderValue(newQuote, "Packaging", "");
            isGood &= SetCustomHeaderValue(newQuote, "OrderedBy", "");
            isGood &= SetCustomHeaderValue(newQuote, "ERPNumber", "");
            isGood &= SetCustomHeaderValue(newQuote, "TakenBy", "");
                       
                 
            return isGood;
        }

       

        /// <summary>
        /// Sets the text of the named child of the custom header and returns true only when that
        /// node exists. The header XML is written back either way. A missing header or an empty
        /// field name returns false and changes nothing.
        /// </summary>
        private bool SetCustomHeaderValue(clsQuotation quote, string field, string value)
        {
            bool retVal = false;

            if (quote.QuoteHeader != null
                && !String.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML)
                && !String.IsNullOrEmpty(field))
            {
                XmlDocument quoteHeaderXML = new XmlDocument();
                XmlNode pCustomQuoteHeaderNode = null;

                quoteHeaderXML.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
                XmlNode oQuotationHeaderNode = quoteHeaderXML.DocumentElement;

                pCustomQuoteHeaderNode = oQuotationHeaderNode.SelectSingleNode("QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/" + field);
                if (pCustomQuoteHeaderNode != null)
                {
                    pCustomQuoteHeaderNode.InnerText = value;
                    retVal = true;
                }

                quote.QuoteHeader.QuoteHeaderXML = oQuotationHeaderNode.OuterXml;
            }

            return retVal;
        }

        /// <summary>
        /// Any manual change to setup charges stores "1" in quote extra field 9. This turns off the
        /// automatic Job Site Delivery logic for the quote until RemoveSetUpCharge clears the
        /// field.
        /// </summary>
        public override void AfterNewSetupCharge(AfterSetupChargeParams param)
        {
            base.AfterNewSetupCharge(param);
            param.Quote.ExtraFields[9] = "1";
        }

        public override void AfterEditSetupCharge(AfterSetupChargeParams param)
        {
            base.AfterEditSetupCharge(param);
            param.Quote.ExtraFields[9] = "1";
        }

        public override void AfterDeleteSetupCharge(AfterSetupChargeParams param)
        {
            base.AfterDeleteSetupCharge(param);
            param.Quote.ExtraFields[9] = "1";
        }
    
        /// <summary>
        /// Recalculates the setup charge only when the base succeeded and the charges were not
        /// edited by hand.
        /// </summary>
        public override bool AfterUpdateMargin(AfterUpdateMarginParameters Param)
        {
            bool result = base.AfterUpdateMargin(Param);

            if (Param.Quote.ExtraFields[9] == null)
                Param.Quote.ExtraFields[9] = "";


            if (result && Param.Quote.ExtraFields[9].ToString() != "1")
            {

                CalculateSetupCharge(Param.Quote, Param.AppObject);
                result = true;
            }

            return result;
        }
        /// <summary>
        /// RefreshQuote is set before the base runs; the setup charge then follows the same rule as
        /// in AfterUpdateMargin.
        /// </summary>
        public override bool AfterCopyLineItemForReal  (CopyLineItemInfo copyLineItemInfo)
        {
            RefreshQuote = true;
           
            bool result = base.AfterCopyLineItemForReal(copyLineItemInfo);

            if (copyLineItemInfo.Quote.ExtraFields[9] == null)
                copyLineItemInfo.Quote.ExtraFields[9] = "";

            if (result && copyLineItemInfo.Quote.ExtraFields[9].ToString() != "1")
            {
                
                CalculateSetupCharge(copyLineItemInfo.Quote, copyLineItemInfo.AppObject);
                result = true;
            }

            return result;
        }

        /// <summary>
        /// Uses the same rule as AfterCopyLineItemForReal, except that RefreshQuote is set after
        /// the recalculation.
        /// </summary>
        public override bool AfterNewLineItemForReal(NewLineItemInfo newLineItemInfo)
        {
            bool result = base.AfterNewLineItemForReal(newLineItemInfo);

            if (newLineItemInfo.Quote.ExtraFields[9] == null)
                newLineItemInfo.Quote.ExtraFields[9] = "";

            if (result && newLineItemInfo.Quote.ExtraFields[9].ToString() != "1")
            {
                CalculateSetupCharge(newLineItemInfo.Quote, newLineItemInfo.AppObject);
                result = true;
            }
            RefreshQuote = true;

            return result;
        }

      
        /// <summary>
        /// Sets the line master extra fields and copies client extra field 5 into quote extra field
        /// 2. With no associated group it returns true at once, which skips the ship date and
        /// branch steps. Otherwise a valid estimated ship date goes into quote extra field 7. If
        /// the branch differs from the first group's default, the user is asked: Yes keeps it, No
        /// switches to the default and Cancel stops the save.
        /// </summary>
        public override bool BeforeQuoteSave(BeforeQuoteSaveParameter param)
        {
            if (param.Quote != null && param.Quote.LineItemMasters != null)
            {
                foreach (clsLineItemMaster lim in param.Quote.LineItemMasters)
                {
                    SolvaNor.SolvaNor.SetExtraFields(lim);
                }
            }

            param.Quote.ExtraFields[2] = param.AppObject.DataAccess.GetClientExtraField(param.Quote.ClientID, 5);

            string sMainProductGroup = null;

            if (param.Quote.AssociatedProductGroups.Count > 0)
            {
                sMainProductGroup = param.Quote.AssociatedProductGroups[0];
            }
            if (sMainProductGroup == null)
            {
                return true;
            }

            List<Guid> shippingBranchIDs = param.AppObject.DataAccess.GetShippingBranchIdsForProductGroup(sMainProductGroup);

            Guid newShippingBranchID = Guid.Empty;

            if (shippingBranchIDs.Count > 0)
            {
                newShippingBranchID = shippingBranchIDs[0];
            }

            ShippingBranch oNewShippingBranch = param.AppObject.DataAccess.GetShippingBranch(newShippingBranchID);
            ShippingBranch oOldShippingBranch = param.AppObject.DataAccess.GetShippingBranch(param.Quote.ShippingBranchID);

            // A branch that cannot be found appears as UNKNOWN in the prompt.
            string sNewShippingBranchName = (oNewShippingBranch != null ? oNewShippingBranch.Name : "UNKNOWN");
            string sOldShippingBranchName = (oOldShippingBranch != null ? oOldShippingBranch.Name : "UNKNOWN");

            if (param.Quote != null)
            {
                string sEstimatedShipDate = String.Empty;

                if (param.Quote.QuoteHeader != null
                    && !String.IsNullOrEmpty(param.Quote.QuoteHeader.QuoteHeaderXML)
                    && this.IsLeadTimeLogicEnabled(param.Quote, param.AppObject))
                {
                    XmlDocument xd = new XmlDocument();
                    xd.LoadXml(param.Quote.QuoteHeader.QuoteHeaderXML);

                    XmlNode shipDateNode = xd.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/EstimatedShipDate");

                    if (shipDateNode != null)
                    {
                        DateTime dtTemp;
                        // Parsed with the invariant culture. An unparsable value leaves MinValue
                        // and stores an empty string, while a valid date keeps the node's original
                        // text.
                        DateTime.TryParse(shipDateNode.InnerText, CultureInfo.InvariantCulture, DateTimeStyles.None, out dtTemp);

                        if (dtTemp > DateTime.MinValue)
                        {
                            sEstimatedShipDate = shipDateNode.InnerText;
                        }
                    }
                }

                param.Quote.ExtraFields[7] = sEstimatedShipDate;
            }

            // When the group has no default branch there is nothing to compare, so no prompt
            // appears.
            if (newShippingBranchID != Guid.Empty)
            {
                if (newShippingBranchID != param.Quote.ShippingBranchID)
                {
                    DialogResult oDialogResult = MessageBox.Show(String.Format("The shipping branch for the {0} has been changed to {1} from the default value of {2}. Would you like to keep this override?", param.AppObject.AppConfig.SystemNameRetailQuoteSingular, sOldShippingBranchName, sNewShippingBranchName),
                                                                                        "Shipping Branch Changed",
                                                                                        MessageBoxButtons.YesNoCancel);

                    switch (oDialogResult)
                    {
                        case DialogResult.Yes:
                            break;

                        case DialogResult.Cancel:
                            return false;

                        case DialogResult.No:
                            {
                                RefreshQuote = true;
                                param.Quote.ShippingBranchID = newShippingBranchID;
                                break;
                            }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// For quotes not flagged as buyouts that have at least one associated group, the first
        /// group sets the quote's branch, which is reported back with true. Otherwise false lets
        /// the caller keep its own default. The base result is ignored.
        /// </summary>
        public override bool GetDefaultShippingBranchIdForQuote(GetDefaultShippingBranchIdForQuoteParam param)
        {
            base.GetDefaultShippingBranchIdForQuote(param);

            if (param.Quote == null)
            {
                return false;
            }

            if (param.Quote.AssociatedProductGroups.Count > 0 && param.Quote.GetSpecialHeaderData("isBuyout") != "True")
            {
                string assocProductGroup = param.Quote.AssociatedProductGroups[0];
                this.RefreshQuote = AlvevioShared.SetQuoteShippingBranchId(assocProductGroup, param.Quote, true, param.AppObject);
                param.ShippingBranchId = param.Quote.ShippingBranchID;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Captures the quote operations for the Delayed Release form and refuses to open that form
        /// while any quote is open.
        /// </summary>
        public override bool BeforeCustomMenuOptionClickEvent(BeforeCustomMenuOptionClickEventInfo parameters)
        {
            bool retVal = base.BeforeCustomMenuOptionClickEvent(parameters);

            if (parameters.SimpleQuoteOperations != null)
            {
                m_oSimpleQuoteOperations = parameters.SimpleQuoteOperations;
            }

            if (parameters.CustomMenuOption.Name == "Delayed Release" && parameters.CurrentQuotes.Count > 0)
            {
                MessageBox.Show("Please close any open quotes before activating the Delayed Release form.", "Delayed Release");
                retVal = false;
            }
    
            return retVal;
        }

        /// <summary>
        /// Quote IDs created by the Delayed Release form, held from its click handler until
        /// AfterCustomMenuOptionClickEvent; null means there is nothing to report.
        /// </summary>
        List<Guid> m_lIDsOfQuotesCreatedForAfterCustomMenuOptionClickEvent = null;

        public override void AfterCustomMenuOptionClickEvent(AfterCustomMenuOptionClickEventInfo parameters)
        {
            if (m_lIDsOfQuotesCreatedForAfterCustomMenuOptionClickEvent != null)
            {
                parameters.IDsOfQuotesCreated.AddRange(m_lIDsOfQuotesCreatedForAfterCustomMenuOptionClickEvent);
                // Reset after the hand-over so the same IDs are not reported again on the next
                // menu click.
                m_lIDsOfQuotesCreatedForAfterCustomMenuOptionClickEvent = null;
            }
            base.AfterCustomMenuOptionClickEvent(parameters);
        }

        /// <summary>
        /// Launches the Delayed Release form and keeps the IDs of the quotes it created.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LaunchDelayedRelease_Click(object sender, EventArgs e)
        {
            // The form gets the cached application object and the operations captured before the
            // click, so those hooks must already have run.
            MainForm form = new MainForm(new CommonParameters { AppObject = m_oAppObject, SimpleQuoteOperations=m_oSimpleQuoteOperations, ProgrammingPoints = this});

            form.ShowDialog();

            m_lIDsOfQuotesCreatedForAfterCustomMenuOptionClickEvent = form.IDsOfQuotesCreated;
        }

        /// <summary>
        /// Utility method to set the Delayed Release part/door flag on the Quote.  Called when line items are added or copied.
        /// </summary>
        /// <param name="oQuote"></param>
        /// <param name="LIM"></param>
        private void UpdateQuoteDelayedReleaseFlag(clsQuotation oQuote, clsLineItemMaster LIM)
        {
            // Quote extra field 5 holds the completion flags as an integer string; an empty value
            // starts from None.
            DelayedReleaseQuoteCompletedFlag ee = DelayedReleaseQuoteCompletedFlag.None;
            bool doorPresent = false;
            bool buidlingProductPresent = false;

            if (!String.IsNullOrEmpty(oQuote.ExtraFields[5].ToString()))
            {
                ee = (DelayedReleaseQuoteCompletedFlag)Convert.ToInt32(oQuote.ExtraFields[5].ToString());
            }

            if (LIM != null && LIM.LineItems != null && LIM.LineItems.Count > 0)
            {
                foreach (clsLineItem li in LIM.LineItems)
                {
                    if (li.ExtraFields[10] != null && li.ExtraFields[10].ToString() == "FI")
                    {
                        buidlingProductPresent = true;
                    }
                    if (li.ExtraFields[10] != null && li.ExtraFields[10].ToString() == "DS")
                    {
                        doorPresent = true;
                    }
                }
            }

            // XOR runs only when the bit is set, so it works as a clear. A new master with a DS
            // line drops DRDoorsCompleted, one with an FI line drops DRFinishedGoodsCompleted, and
            // all other bits stay.
            if (doorPresent && ((ee & DelayedReleaseQuoteCompletedFlag.DRDoorsCompleted) == DelayedReleaseQuoteCompletedFlag.DRDoorsCompleted))
            {
                ee ^= DelayedReleaseQuoteCompletedFlag.DRDoorsCompleted;
            }
            if (buidlingProductPresent && ((ee & DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted) == DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted))
            {
                ee ^= DelayedReleaseQuoteCompletedFlag.DRFinishedGoodsCompleted;
            }

            oQuote.ExtraFields[5] = ((int)ee).ToString();
        }


        /// <summary>
        /// Decides whether the Job Site Delivery charge applies by comparing the quote's shipping
        /// address with the company's first address. When the remembered shipping change belongs to
        /// this quote, its address is used, and either override flag leads to adding the charge.
        /// Otherwise the quote's own address and override are used. Nothing happens when the quote
        /// has no shipping info.
        /// </summary>
        private void CalculateSetupCharge(clsQuotation oQuote, clsApplicationObject oAppObject)
        {

            DataSet oShippingInfoRes = oAppObject.DataAccess.GetClientShipping(oQuote.ClientID);

            
            string sCompanyShippingAddressID = "";

            if (oQuote.quoteShippingInfo != null)
            {
                string CSAID;
                
                // get the quote shipping address ID
                if ( m_oShippingChangeInfo != null && m_oShippingChangeInfo.Quote.QuotationID == oQuote.QuotationID)
                {
                  CSAID  = m_oShippingChangeInfo.ShippingInfo.ClientShippingRecordID.ToString();
                }
                else
                {
                    CSAID = oQuote.quoteShippingInfo.ClientShippingRecordID.ToString();
                }
                
                // get the company shipping addres ID
                if (oShippingInfoRes.Tables[0] != null)
                {
                    // The first row with a non-null ID is the company's first address; if there is
                    // no such row, the ID stays empty.
                    foreach (DataRow cRow in oShippingInfoRes.Tables[0].Rows)
                    {
                        if (cRow.IsNull("ID") == false)
                        {
                            sCompanyShippingAddressID = cRow["ID"].ToString();
                            break;
                        }
                    }
                }

                // if is a a before shipping address change, use the shipping address in the changed event as  the current shipping address ID
                
                if (m_oShippingChangeInfo != null && m_oShippingChangeInfo.Quote.QuotationID == oQuote.QuotationID)
                {
                    // if the shipping address is the first shipping address in the company remove the setup charge if present
                    if ((!string.IsNullOrEmpty(CSAID)
                                && sCompanyShippingAddressID == CSAID
                                && m_oShippingChangeInfo.ShippingInfo.AddressOverride == false
                                && ((oQuote.SetupCharges != null && oQuote.SetupCharges.Count > 0))
                                || (oQuote.LineItemMasters.Count == 0 && oQuote.SetupCharges.Count > 0)))
                    {

                        // As in AfterShippingAddressChange, && binds tighter than ||, so a quote
                        // with no masters but with charges also loses the charge.
                        RemoveSetUpCharge(oQuote, oAppObject);
                       
                    }

                    // If the shipping address is not the first shipping address in the the company;
                    // or there is a override on the address 
                    // add the setup charge
                    else if (!string.IsNullOrEmpty(CSAID))
                    {
                        if ((sCompanyShippingAddressID != CSAID || oQuote.quoteShippingInfo.AddressOverride || m_oShippingChangeInfo.ShippingInfo.AddressOverride == true))
                        {
                            AddSetUpCharge(oQuote, oAppObject);
                           
                        }
                    }
                }
                else
                {
                    // if the shipping address is the first shipping address in the company remove the setup charge if present
                    if ((!string.IsNullOrEmpty(CSAID)
                                && sCompanyShippingAddressID == CSAID
                                && oQuote.quoteShippingInfo.AddressOverride == false
                                && ((oQuote.SetupCharges != null && oQuote.SetupCharges.Count > 0))
                                || (oQuote.LineItemMasters.Count == 0 && oQuote.SetupCharges.Count > 0)))
                    {

                        RemoveSetUpCharge(oQuote, oAppObject);

                    }

                    // If the shipping address is not the first shipping address in the the company;
                    // or there is a override on the address 
                    // add the setup charge
                    else if (!string.IsNullOrEmpty(CSAID))
                    {
                        if ((sCompanyShippingAddressID != CSAID || oQuote.quoteShippingInfo.AddressOverride))
                        {
                            AddSetUpCharge(oQuote, oAppObject);

                        }
                    }
                }
            }         
            
        }

        /// <summary>
        /// Utility method to test if a line item, or line item master, is a buyout
        /// </summary>
        /// <param name="LI"></param>
        /// <returns></returns>
        private bool LineIsBuyout(clsLineItem LI)
        {
            return (!String.IsNullOrEmpty(LI.ExtraFields[11].ToString()));
        }

        /// <summary>
        /// This method will search the child quotes for a line with the given buyout location.
        /// </summary>
        /// <param name="sBuyoutLocation"></param>
        /// <param name="childQuotes"></param>
        /// <returns></returns>
        private clsQuotation FindBuyoutQuote(string sBuyoutLocation, List<clsQuotation> childQuotes)
        {
            bool matchFound = false;
            clsQuotation buyoutQuote = null;
            // Returns the first child quote holding a line whose extra field 11 equals the
            // location, ignoring case. An empty location or no match returns null.
            if (childQuotes.Count > 0)
            {
                foreach (clsQuotation oQuote in childQuotes)
                {
                    foreach (clsLineItemMaster oLIM in oQuote.LineItemMasters)
                    {
                        foreach (clsLineItem oLI in oLIM.LineItems)
                        {
                            if (!string.IsNullOrEmpty(sBuyoutLocation) && string.Equals(oLI.ExtraFields[11].ToString(), sBuyoutLocation, StringComparison.OrdinalIgnoreCase))
                            {
                                buyoutQuote = oQuote;
                                break;
                            }
                        }
                        if (matchFound)
                        {
                            break;
                        }
                    }
                    if (buyoutQuote != null)
                    {
                        break;
                    }
                }
            }

            return buyoutQuote;
        }

        /// <summary>
        /// Succeeds only for quotes recorded in the static map whose type has a configured template
        /// that loads. For any other quote, the result comes back with Success left unset.
        /// </summary>
        public override FindWorkflowResults FindWorkflow(FindWorkflowParams parameters)
        {
            FindWorkflowResults result = new FindWorkflowResults();

            if (m_oQuoteWFQType != null && m_oQuoteWFQType.ContainsKey(parameters.Quote.QuotationID))
            {
                WFQType eType = m_oQuoteWFQType[parameters.Quote.QuotationID];

                result.WorkflowTemplate = GetWorkflowTemplate(eType, parameters.AppObject);

                WorkflowAssociationMapping mapping = m_oAlvevioConfig.WorkflowAssociations.
                    FirstOrDefault(w => w.WorkflowType == (int)eType);

                if (result.WorkflowTemplate != null)
                {
                    result.Success = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Looks up the mapping whose WorkflowType equals the combined flag value, so Prepay
        /// together with SuperService needs its own entry. A missing mapping, a null workflow or a
        /// workflow ID of 0 returns null.
        /// </summary>
        public Workflow GetWorkflowTemplate(WFQType type, clsApplicationObject appObject)
        {
            Workflow result = null;
            WorkflowAssociationMapping oMapping = m_oAlvevioConfig.WorkflowAssociations.
                FirstOrDefault(w => w.WorkflowType == (int)type);

            if (oMapping != null)
            {
                int templateID = oMapping.WorkflowID;

                Workflow defined = this.GetWorkflow(appObject, templateID);

                if (defined != null && defined.WorkflowID != 0)
                {
                    result = defined;
                }
            }

            return result;
        }

        /// <summary>
        /// Reads the rule from client extra field 17, written as "benchmark" or "benchmark|amount",
        /// and sums the dealer extended prices of WindowAndDoor and Part lines. With no charges,
        /// the rule is applied directly. With charges present, the Job Site Delivery charge is
        /// removed first and then applied again, so it follows the current total. An empty rule
        /// does nothing.
        /// </summary>
        private void AddSetUpCharge(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            //First see if we even have a job site zone rule defined.
            string sBenchmarkValue;

            string sRuleDefn = oAppObject.DataAccess.GetClientExtraField(oQuote.ClientID, 17);


            if (sRuleDefn != null && sRuleDefn != string.Empty)
            {

                if (sRuleDefn.Contains('|'))
                {
                    string[] arrDefns = sRuleDefn.Split('|');
                    sBenchmarkValue = arrDefns[0];

                }
                else
                {
                    sBenchmarkValue = sRuleDefn;

                }

                double dTempTotalPrice = 0.0;

                
                foreach (clsLineItemMaster limTemp in oQuote.LineItemMasters)
                {
                    foreach (clsLineItem oLI in limTemp)
                    {

                        ConfiguratorTypes eConType = oLI.ConfiguratorType;

                        // Configurator types are compared by their enum names.
                        if (eConType.ToString() == "WindowAndDoor" || eConType.ToString() == "Part")
                        {
                            dTempTotalPrice += oLI.DealerExtendedPrice;
                        }

                    }
                }

                if (sBenchmarkValue != null && sBenchmarkValue != string.Empty &&
                    ((oQuote.SetupCharges == null) || ((oQuote.SetupCharges != null && oQuote.SetupCharges.Count <= 0))))
                {

                    AddAssociatedSetupCharge(oQuote, oAppObject, sRuleDefn, dTempTotalPrice);

                }

                else if (oQuote.SetupCharges != null && oQuote.SetupCharges.Count > 0)
                {
                    RemoveSetUpCharge(oQuote, oAppObject);
                    AddAssociatedSetupCharge(oQuote, oAppObject, sRuleDefn, dTempTotalPrice);

                }
            }
        }

        private void AddAssociatedSetupCharge(clsQuotation oQuote, clsApplicationObject oAppObject, string sClientExtraField17, double dNetDealerPrice)
        {
            SetupCharge oTempSetupCharge = new SetupCharge();
            oTempSetupCharge.Custom = true;

            string sAmount = "";
            string sBenchmarkValue;

            if (sClientExtraField17.Contains('|'))
            {
                string[] arrRuleEntries = sClientExtraField17.Split('|');

                sBenchmarkValue = arrRuleEntries[0];
                sAmount = arrRuleEntries[1];

            }
            else
            {
                sBenchmarkValue = sClientExtraField17;

            }


            double dBenchmarkPrice = Convert.ToDouble(sBenchmarkValue);

            if (dNetDealerPrice < dBenchmarkPrice || dNetDealerPrice == dBenchmarkPrice)
            {
                
                if (sAmount != string.Empty && sAmount != null)
                {
                    double dDeliveryChargeAmount = Convert.ToDouble(sAmount);
                    oTempSetupCharge.ListPrice = dDeliveryChargeAmount;
                    oTempSetupCharge.DealerPrice = dDeliveryChargeAmount;
                    oTempSetupCharge.CustomerPrice = dDeliveryChargeAmount;
                    oTempSetupCharge.Name = "Job Site Delivery";
                    oQuote.SetupCharges.Add(oTempSetupCharge);
                }
                else
                {
                    foreach (CustomSetupCharge cTemp in oAppObject.DataAccess.GetCustomSetupCharges(false))
                    {
                        if (cTemp.Name == "Job Site Delivery")
                        {
                            oTempSetupCharge.ListPrice = cTemp.ListPrice;
                            oTempSetupCharge.DealerPrice = cTemp.DealerPrice;
                            oTempSetupCharge.CustomerPrice = cTemp.ListPrice;
                            oTempSetupCharge.Name = cTemp.Name;
                            oQuote.SetupCharges.Add(oTempSetupCharge);
                        }
                    }
                }

            }
            
            else if (dBenchmarkPrice < dNetDealerPrice && oQuote.SetupCharges.Count > 0)
            {
                RemoveSetUpCharge(oQuote, oAppObject);
            }
        }

        private void RemoveSetUpCharge(clsQuotation oQuote, clsApplicationObject oAppObject)
        {
            
                // Only the first Job Site Delivery charge is removed. The break also leaves the
                // foreach right after Remove, since continuing over a changed collection would
                // fail.
                foreach (SetupCharge oTemp in oQuote.SetupCharges)
                {
                    if (oTemp.Name == "Job Site Delivery")
                    {
                        oQuote.SetupCharges.Remove(oTemp);
                        break;
                    }
                }
            
            //To make the Method refreshLines refreshLines in Edit Mode.
            oQuote.ExtraFields[9] = null;
        }

        /// <summary>
        /// For each base group, counts the line masters that list it among their associated groups,
        /// and keeps the groups with the highest count. A single winner becomes the only associated
        /// group, and several winners covering exactly the same masters are all kept. Otherwise the
        /// best fit decides among the winners. If no master lists any base group, every group ties
        /// at zero with empty sets, so all base groups are kept. With no base groups the associated
        /// groups are left untouched.
        /// </summary>
        private void CalculateAssociatedProductGroupsAfterPKUpdate(clsQuotation quote)
        {
            if (quote.BaseProductGroups.Count < 1)
            {
                return;
            }

            Dictionary<string, HashSet<Guid>> ProductGroupsToLIMs
                = new Dictionary<string, HashSet<Guid>>();

            foreach (string baseProductGroup in quote.BaseProductGroups)
            {
                ProductGroupsToLIMs.Add(baseProductGroup, new HashSet<Guid>());
            }

            foreach (clsLineItemMaster lim in quote.LineItemMasters)
            {
                foreach (string assocProductGroup in lim.AssociatedProductGroups)
                {
                    HashSet<Guid> groupList = null;

                    // Groups that are not in the base list are ignored.
                    if (ProductGroupsToLIMs.TryGetValue(assocProductGroup, out groupList))
                    {
                        groupList.Add(lim.LineItemMasterID);
                    }
                }
            }

            List<string> groupsWithMostLIMs = new List<string>();
            int maxLIMs = 0;
            foreach (var x in ProductGroupsToLIMs)
            {                
                if (x.Value.Count > maxLIMs)
                {
                    groupsWithMostLIMs.Clear();
                    groupsWithMostLIMs.Add(x.Key);
                    maxLIMs = x.Value.Count;
                }
                else if (x.Value.Count == maxLIMs)
                {
                    groupsWithMostLIMs.Add(x.Key);
                }
            }

            if (groupsWithMostLIMs.Count == 1)
            {
                quote.AssociatedProductGroups.Clear();
                quote.AssociatedProductGroups.Add(groupsWithMostLIMs[0]);
                return;
            }

            bool canBeMultiple = true;
            HashSet<Guid> baseHashset = ProductGroupsToLIMs[groupsWithMostLIMs[0]];

            for (int i = 1; i < groupsWithMostLIMs.Count; i++)
            {
                canBeMultiple = baseHashset.SetEquals(ProductGroupsToLIMs[groupsWithMostLIMs[i]]);
                if (!canBeMultiple) break;
            }

            // Example: base A, B, C; master 1 lists A, B, master 2 lists A, C and master 3 lists
            // B. A covers masters 1 and 2, and B covers 1 and 3; they tie at two with different
            // sets, so A and B go to the best fit, which returns A because it comes first in base.
            if (canBeMultiple)
            {
                quote.AssociatedProductGroups = new List<string>(groupsWithMostLIMs);
            }
            else
            {
                List<string> keys = ProductGroupsToLIMs.Keys.ToList();
                for (int i = 0; i < keys.Count; i++)
                {
                    if (!groupsWithMostLIMs.Contains(keys[i]))
                    {
                        ProductGroupsToLIMs.Remove(keys[i]);
                    }
                }

                quote.AssociatedProductGroups = CalculateBestFitProductGroups(ProductGroupsToLIMs, quote.BaseProductGroups);
            }
        }

        /// <summary>
        /// Among groups with equal line sets, the largest peer set wins. Ties go to whichever
        /// appears first in baseProductGroups, and the result keeps that order. Each group counts
        /// as its own peer.
        /// </summary>
        private List<string> CalculateBestFitProductGroups(Dictionary<string, HashSet<Guid>> productGroupsToLIMs, List<string> baseProductGroups)
        {
            List<string> keys = productGroupsToLIMs.Keys.ToList();

            // Maps product group to list of peers in its LIM group.
            Dictionary<string, List<string>> baseProductGroupToPeersDict
                = new Dictionary<string, List<string>>();

            // Every group starts as its own peer, so a group with no equal partner has a peer
            // count of one.
            foreach (string key in keys)
            {
                baseProductGroupToPeersDict.Add(key, new List<string> { key });
            }

            // Groups whose master sets are equal become peers of each other, and each peer list
            // holds every group sharing that set.
            for (int i = 0; i < keys.Count; ++i)
            {
                for (int j = i + 1; j < keys.Count; ++j)
                {
                    if (productGroupsToLIMs[keys[i]].SetEquals(productGroupsToLIMs[keys[j]]))
                    {
                        List<string> values;

                        if (!baseProductGroupToPeersDict.TryGetValue(keys[i], out values))
                        {
                            values = new List<string>();
                            baseProductGroupToPeersDict.Add(keys[i], values);
                        }

                        if (values == null)
                        {
                            values = new List<string>();
                        }

                        if (!values.Contains(keys[i]))
                        {
                            values.Add(keys[i]);
                        }

                        if (!values.Contains(keys[j]))
                        {
                            values.Add(keys[j]);
                        }

                        if (!baseProductGroupToPeersDict.TryGetValue(keys[j], out values))
                        {
                            values = new List<string>();
                            baseProductGroupToPeersDict.Add(keys[j], values);
                        }

                        if (!values.Contains(keys[i]))
                        {
                            values.Add(keys[i]);
                        }

                        if (!values.Contains(keys[j]))
                        {
                            values.Add(keys[j]);
                        }
                    }
                }
            }

            int tieStrength = 0;
            string bestFitProductGroup = string.Empty;

            // Picks the group with the most peers. On a tie, base order is walked, and the winner
            // changes only when a base group from the newcomer's peers comes before any from the
            // current winner's peers.
            foreach (var kvp in baseProductGroupToPeersDict)
            {
                if (kvp.Value.Count > tieStrength)
                {
                    bestFitProductGroup = kvp.Key;
                    tieStrength = kvp.Value.Count;
                }
                else if (kvp.Value.Count == tieStrength)
                {
                    // The the keep the old algorithmn consitency in case of ties
                    // we going through the baseProductGroups list (which keeps the alphabetical
                    // order) and return the first element.

                    List<string> previousPeers = baseProductGroupToPeersDict[bestFitProductGroup];

                    if (!previousPeers.Contains(kvp.Key))
                    {
                        foreach (var baseProduct in baseProductGroups)
                        {
                            if (previousPeers.Contains(baseProduct))
                            {
                                break;
                            }
                            else if (kvp.Value.Contains(baseProduct))
                            {
                                bestFitProductGroup = kvp.Key;
                                break;
                            }
                        }
                    }
                }
            }

            // The result lists the winner's peers in base order.
            List<string> result = new List<string>();
            List<string> peers = baseProductGroupToPeersDict[bestFitProductGroup];
            foreach (var baseProduct in baseProductGroups)
            {
                if (peers.Contains(baseProduct))
                {
                    result.Add(baseProduct);
                }
            }
            return result;
        }

        /// <summary>
        /// True when any live, uncanceled master is stopped because its product group is no longer
        /// available. Used to warn after copies and client changes.
        /// </summary>
        private bool CheckForInvalidLineItemMasterAfterQuoteCopy(clsQuotation Quote)
        {
            bool result = false;

            if (Quote.LineItemMasters.Count > 0)
            {
                foreach (clsLineItemMaster limTemp in Quote.LineItemMasters)
                {
                    if (limTemp.Deleted == false &&
                        limTemp.AllLinesCanceled == false && 
                        limTemp.StopType == StopTypeEnum.NoLongerAvailableAssociatedProductGroup)
                    {
                        result = true;
                        break;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Builds a bid sheet with the cached application object.
        /// </summary>
        private void LaunchBidSheet_Click(object sender, EventArgs e)
        {
            BidSheetGenerator.CreateBidSheet(this.m_oAppObject, this);
        }

        /// <summary>
        /// A master gets new lead times when they are stale compared with the last configurator
        /// sync, or when a window or door lead time is still missing. Its matching configurator
        /// then produces the lead times as XML, and the master reads them back. With no
        /// configurators nothing runs, and a master with no matching configurator is skipped.
        /// </summary>
        private void GenerateLeadTimes(clsQuotation quote, clsApplicationObject appObject)
        {
            ConfiguratorStructList configList = appObject.LocalDataAccess.GetAllConfigurators(true, false);
            DateTime lastSetLeadTime = appObject.LocalDataAccess.GetSynchronizationTableLastModified(LocalSynchronizationTableType.Configurators);
            
            if (configList.Count > 0)
            {
                foreach (clsLineItemMaster lim in quote.LineItemMasters)
                {
                    if (CheckIfLeadTimesOutOfDateForLine(lim, lastSetLeadTime, quote,appObject) || !LeadTimesComplete(lim))
                    {
                        foreach (ConfiguratorStruct c in configList)
                        {
                            if (c.ConfiguratorID == lim.ConfiguratorID)
                            {
                                string sXml = new CallConfigurator(c, appObject, quote, null).GenerateLeadTimes(lim);
                                lim.UpdateLeadTimesFromXml(sXml, quote.HashCodeTypeVersion); 
                                break;
                            }
                        }
                    }                 
                }
            }
        }

        /// <summary>
        /// A live, uncanceled, non-PK-generated WindowAndDoor line with a LeadTime of -1 means the
        /// master's lead times are incomplete.
        /// </summary>
        private bool LeadTimesComplete(clsLineItemMaster lim)
        {
            foreach (clsLineItem li in lim.LineItems)
            {
                if (li.ConfiguratorType == ConfiguratorTypes.WindowAndDoor && !li.IsPKGenerated && li.LeadTime == -1 && !li.Deleted && li.Canceled != CanceledStatus.Canceled)
                {
                    return false;
                }
            }

            return true;
        }
        
        /// <summary>
        /// Enabled by the CALRILIN_LeadTime right, or when any line's brand is in the configured
        /// lead-time brands.
        /// </summary>
        private bool IsLeadTimeLogicEnabled(clsQuotation quote, clsApplicationObject appObject)
        {
            // The configuration is loaded lazily because this can run before launch has parsed it.
            // With a null quote, only the right decides.
            bool retVal = appObject.User.ValidateSecurity("CALRILIN_LeadTime");

            if (m_oAlvevioConfig == null)
            {
                m_oAlvevioConfig = new LorriTro.LorriTro(appObject.AppConfig.CustomXML);
            }

            if (!retVal && quote != null)
            {
                foreach (clsLineItemMaster lim in quote.LineItemMasters)
                {
                    if (m_oAlvevioConfig.BrandsForLeadTime.Contains(lim.BrandID.ToString()))
                    {
                        retVal = true;
                        break;
                    }
                }
            }

            return retVal;
        }

        private void CopyLIMPrices(clsLineItemMaster sourceLIM, clsLineItemMaster destinationLIM)
        {
            for (int i = 0; i < destinationLIM.LineItems.Count; ++i)
            {
                clsLineItem sourceLine = (clsLineItem)sourceLIM.LineItems[i];
                clsLineItem destinationLine = (clsLineItem)destinationLIM.LineItems[i];

                destinationLine.DealerExtendedPrice = sourceLine.DealerExtendedPrice;
                destinationLine.DealerPrice = sourceLine.DealerPrice;
                destinationLine.CustomerPrice = sourceLine.CustomerPrice;
                destinationLine.CustomerExtendedPrice = sourceLine.CustomerExtendedPrice;
                destinationLine.ManufacturerPrice = sourceLine.ManufacturerPrice;
                destinationLine.ManufacturerExtendedPrice = sourceLine.ManufacturerExtendedPrice;

                destinationLine.ManufacturerPricingLocked = false;
                destinationLine.CustomerPriceLocked = false;
                destinationLine.DealerPriceLocked = false;
            }
        }

        /// <summary>
        /// Writes the buyout location into every line's extra field 11, which marks those lines as
        /// buyout lines.
        /// </summary>
        private void SetBuyoutExtraField(clsLineItemMaster LIM, string sBuyoutLocation)
        {
            foreach (clsLineItem oLI in LIM.LineItems)
            {
                oLI.ExtraFields[11] = sBuyoutLocation;
            }
        }

        /// <summary>
        /// Clears the dealer, customer and manufacturer price locks so the buyout line can be
        /// repriced while it is edited.
        /// </summary>
        private void UnlockLineItemPricing(clsLineItemMaster LIM)
        {
            foreach (clsLineItem oLI in LIM.LineItems)
            {
                oLI.DealerPriceLocked = false;
                oLI.CustomerPriceLocked = false;
                oLI.ManufacturerPricingLocked = false;
            }
        }

        /// <summary>
        /// Zeroes all six prices and locks them, so the copy in the buyout quote keeps a zero
        /// price.
        /// </summary>
        private void ZeroOutLineItemMaster(clsLineItemMaster LIM)
        {
            foreach (clsLineItem oLI in LIM.LineItems)
            {
                oLI.DealerExtendedPrice = 0.0;
                oLI.DealerPrice = 0.0;
                oLI.CustomerPrice = 0.0;
                oLI.CustomerExtendedPrice = 0.0;
                oLI.ManufacturerPrice = 0.0;
                oLI.ManufacturerExtendedPrice = 0.0;

                oLI.ManufacturerPricingLocked = true;
                oLI.CustomerPriceLocked = true;
                oLI.DealerPriceLocked = true;
            }
        }

        /// <summary>
        /// Asks the custom service for the zones of the client and ship-to address. ServerTimeZone
        /// is rebuilt from the reply's UTC offset before the return code is checked. On success, a
        /// null zone list leaves the empty list in place and the integration ID takes the service's
        /// value. A failure code or any exception sets a generic message and returns an empty list.
        /// </summary>
        private List<ClientDeliveryZone> LoadDeliveryZonesFromWebService(Guid shipID, 
            ref string clientIntegrationId, clsApplicationObject appObject, out string sErrorMessage)
        {
            sErrorMessage = String.Empty;
            List<ClientDeliveryZone> deliveryZones = new List<ClientDeliveryZone>();

            try
            {
                IAlveVioWebService oAlveVioService = CreateAlveVioCustomCPServicesWCF(appObject);

                if (oAlveVioService != null)
                {
                    GetDeliveryZoneInputParam oParam = new GetDeliveryZoneInputParam()
                    {
                        ClientShipAddressID = shipID,
                        ClientIntegrationID = clientIntegrationId,
                        UserId = appObject.User.UserID
                    };

                    GetDeliveryZoneResponse oResponse = oAlveVioService.GetDeliveryZones(oParam);

                    string serverTimeZoneName = "AlveVio Server Time";
                    ServerTimeZone = TimeZoneInfo.CreateCustomTimeZone(serverTimeZoneName, oResponse.ServerTimeZoneUtcOffset, serverTimeZoneName, serverTimeZoneName);

                    if (oResponse.ServiceReturnCode == ReturnCodes.Success)
                    {
                        if (oResponse.ClientDeliveryZones != null)
                        {
                            deliveryZones = oResponse.ClientDeliveryZones;
                        }
                        clientIntegrationId = oResponse.ClientIntegrationID;
                    }
                    else
                    {
                        sErrorMessage = "An error occurred. See the Teldano error log for more details.";
                    }
                }
            }
            catch
            {
                sErrorMessage = "An exception occurred. See the Teldano error log for more details.";
            }

            return deliveryZones;
        }

        /// <summary>
        /// Builds a WCF channel to the custom service that sits beside the quote service: the quote
        /// service URL is cut after its last slash and AlveVioWebService.svc is appended. HTTPS
        /// URLs get transport security and all others get none. Reader and message quotas come from
        /// the custom configuration, and a non-empty session ID is injected as a header.
        /// </summary>
        public IAlveVioWebService CreateAlveVioCustomCPServicesWCF(clsApplicationObject appObject)
        {
            if (m_oAlvevioConfig == null)
            {
                m_oAlvevioConfig = new LorriTro.LorriTro(appObject.AppConfig.CustomXML);
            }

            WSHttpBinding binding;
            EndpointAddress endPoint;

            binding = new WSHttpBinding();
            string serviceUrl = appObject.AppConfig.RemoteServer1 + appObject.AppConfig.QuoteService;
            serviceUrl = serviceUrl.Substring(0, serviceUrl.LastIndexOf('/') + 1) + "AlveVioWebService.svc";
            if (serviceUrl.ToUpper().StartsWith("HTTPS"))
            {
                binding.Security.Mode = SecurityMode.Transport;
            }
            else
            {
                binding.Security.Mode = SecurityMode.None;
            }
            binding.MessageEncoding = WSMessageEncoding.Text;
            binding.ReaderQuotas.MaxStringContentLength = m_oAlvevioConfig.CustomWebServiceMaxStringContentLength;
            binding.ReaderQuotas.MaxArrayLength = m_oAlvevioConfig.CustomWebServiceMaxArrayLength;
            binding.MaxReceivedMessageSize = m_oAlvevioConfig.CustomWebServiceMaxReceivedMessageSize;
            endPoint = new EndpointAddress(serviceUrl);
            WcfClient<IAlveVioWebService> _client =
                new WcfClient<IAlveVioWebService>(binding, endPoint);

            if (!String.IsNullOrEmpty(appObject.User.SessionCookie.SessionID))
            {
                ZALDETIAHeaderInjectionBehavior behavior = new ZALDETIAHeaderInjectionBehavior(
                    appObject.User.SessionCookie.SessionID, String.Empty);

                _client.Endpoint.Behaviors.Add(behavior);
            }

            return _client.Channel;
        }
        #endregion

        #region Framework Related
        /// <summary>
        /// Creates and initializes the bootstrapper on the first call and returns the same instance
        /// on every later call.
        /// </summary>
        public override ABootstrapper GetCustomUIFrameworkInstance()
        {
            if (m_oUIBootstrapperInstance == null)
            {
                m_oUIBootstrapperInstance = new CustomBootstrapper();
                m_oUIBootstrapperInstance.Initialize();
            }

            return m_oUIBootstrapperInstance;
        }
        #endregion
    }
}
