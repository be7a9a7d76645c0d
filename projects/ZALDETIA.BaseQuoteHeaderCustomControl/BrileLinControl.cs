/*
 * Shows the quote header's custom fields and keeps them in step with the quote as an XML fragment
 * rooted at CustomQuoteHeader: GenerateQuoteHeaderXML writes that fragment from the controls, and
 * LoadXML reads it back into them. UpdateQuoteHeader is the load path: it resets every control,
 * refreshes the ship date restrictions, then applies the saved XML, with m_bLoading set so field
 * events do not mark the quote dirty. The line item handlers decide whether the job site delivery
 * row is shown, and when lead time applies they recompute ship date restrictions, then the
 * estimated ship date, then the delivery date range. The ship date picker holds DateTime.MinValue
 * to mean that no ship date is chosen. Choosing a new lockout value rewrites the header XML and,
 * when it differs from the stored deferred release value, reruns UpdatePK over every line item
 * master.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Globalization;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IASIQuoteHeader;
using ZALDETIA.UpdatePK;
using ZALDETIA.User;
using PrineDex;
using SolvaNor;
using WeltaRia.ProgrammingPoints;
using WeltaRia.Log;
using GarvaFen;

namespace ZALDETIA.BaseQuoteHeaderCustomControl
{
    /// <summary>
    /// Summary description for BrileLinControl.
    /// </summary>
    public partial class BrileLinControl : ABaseQuoteHeaderCustomControl
    {
        /// <summary>
        /// Set during UpdateQuoteHeader so that SetQuoteDirty ignores the change events raised
        /// while controls are filled in code.
        /// </summary>
        bool m_bLoading;
        /// <summary>
        /// Makes OnQuoteSetDirty fire once per load; UpdateQuoteHeader clears it once loading ends.
        /// </summary>
        bool m_bQuoteDirty;
        /// <summary>
        /// Guards the one-time adding of the No/Yes job site delivery entries, so repeated setups
        /// do not add them twice.
        /// </summary>
        bool m_bAlreadySetup = false;
        /// <summary>
        /// UpdateCustomXMLNode does nothing unless this is true.
        /// </summary>
        bool m_bUserChangeField = false;
        QuoteHeaderErrorList m_alErrors;
        bool m_bLockoutValueIsEnabled = true;
        bool m_bFirstTimeLoadLockout = true;
        string m_sLockoutValue = string.Empty;
        /// <summary>
        /// Built once, by the first appObject assignment, and read by SetupControls and LoadXML, so
        /// appObject has to be set before UpdateQuoteHeader runs.
        /// </summary>
        AlveVioCustomParadigmConfig m_oCustomHeaderConfiguration;

        public BrileLinControl()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            m_bAlreadySetup = false;
            m_bLoading = true;
            m_oCustomHeaderConfiguration = null;
            m_bLoading = false;
            m_alErrors = new QuoteHeaderErrorList();
            // Overrides the date given in the designer, so the control starts out with no ship
            // date.
            dtSmtShipDate.Value = DateTime.MinValue;
        }

        public override clsApplicationObject appObject
        {
            set
            {
                base.appObject = value;
                // Later assignments keep the configuration already built, even when a different
                // application object is passed.
                if (m_oCustomHeaderConfiguration == null)
                {
                    XmlElement oElement = null;
                    if ((value != null)
                        && (value.AppConfig != null))
                    {
                        // With no application object or no AppConfig, the configuration is built
                        // from a null element.
                        oElement = value.AppConfig.CustomXML;
                    }
                    m_oCustomHeaderConfiguration = new AlveVioCustomParadigmConfig(oElement);
                }
            }
        }

        public override clsQuotation Quote
        {
            set
            {
                // Runs only when a quote was already held, the job site row is hidden and a brand
                // list is configured; it rescans m_oQuote before that field is replaced by the new
                // value.
                if (m_oQuote != null && !this.pnlJobSiteDelivery.Visible && m_oAppObject.AppConfig.DisplayJobSiteDeliveryByBrandWhenExistLineItems.Count > 0)
                {
                    CheckJobSiteDeliveryVisibility(Guid.Empty);
                }

                this.m_oQuote = value;
                base.Quote = value;
            }
        }

        public override string QuoteHeaderXML
        {
            get
            {
                return GenerateQuoteHeaderXML();
            }
        }

        public override void UpdateQuoteHeader(IBaseQuoteHeaderCustomControlParams param)
        {
            // Order matters: defaults first, then the restrictions, so that LoadXML can test the
            // saved ship date against the current excluded days before it applies that date.
            m_bLoading = true;

            SetupControls();

            if (IsLeadTimeEnabled())
            {
                UpdateShipDateRestrictions();
            }

            LoadXML(param.CustomXML);

            m_bLoading = false;

            m_bQuoteDirty = false;
        }

        /// <summary>
        /// Writes one child element per field under CustomQuoteHeader, with no XML declaration, so
        /// the result can be set as the InnerXml of the header's customcontrol node.
        /// </summary>
        string GenerateQuoteHeaderXML()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.OmitXmlDeclaration = true;
            settings.ConformanceLevel = ConformanceLevel.Auto;
            XmlWriter writer = XmlWriter.Create(sb, settings);

            writer.WriteStartElement("CustomQuoteHeader");

            CultureInfo ci = System.Globalization.CultureInfo.InvariantCulture;

            writer.WriteStartElement("JobSiteDelivery");
            // The job site value is the Yes or No string that SetupControls added to this combo.
            writer.WriteString((string)cboJobSiteDelivery.SelectedItem);
            writer.WriteEndElement();

            writer.WriteStartElement("CustomerCare");
            writer.WriteString((cboCustomerCare.SelectedItem == null ? "" : cboCustomerCare.SelectedItem.ToString()));
            writer.WriteEndElement();

            writer.WriteStartElement("Packaging");
            writer.WriteString((cboPackaging.SelectedItem == null ? "" : cboPackaging.SelectedItem.ToString()));
            writer.WriteEndElement();

            writer.WriteStartElement("TakenBy");
            writer.WriteString((cboTakenBy.SelectedItem == null ? "" : cboTakenBy.SelectedItem.ToString()));
            writer.WriteEndElement();

            writer.WriteStartElement("OrderedBy");
            writer.WriteString(txtOrderedBy.Text);
            writer.WriteEndElement();

            writer.WriteStartElement("ERPNumber");
            writer.WriteString(txtERPNumber.Text);
            writer.WriteEndElement();

            writer.WriteStartElement("EstimatedShipDate");
            // Uses the invariant culture, which LoadXML also parses with, so the date survives
            // across locales; 11 July 2002 is written as "07/11/2002 00:00:00", and a missing date
            // is written as DateTime.MinValue.
            writer.WriteString(dtSmtShipDate.Value.ToString(ci));
            writer.WriteEndElement();

            writer.WriteStartElement("EstimatedDeliveryDateRange");
            writer.WriteString(tbEstimatedDeliveryDateRange.Text);
            writer.WriteEndElement();

            writer.WriteStartElement("ConfirmedDeliveryDate");
            writer.WriteString(tbConfirmedDeliveryDate.Text);
            writer.WriteEndElement();

            // LoadXML does not read this element back; the service team is looked up again from
            // the client each time the header is loaded.
            writer.WriteStartElement("ServiceTeam");
            writer.WriteString(tbServiceTeam.Text);
            writer.WriteEndElement();

            writer.WriteStartElement("DeliveryZone");
            writer.WriteString(txtDeliveryZone.Text);
            writer.WriteEndElement();

            writer.WriteStartElement("LockoutStatus");
            writer.WriteString((cbxLockOut.SelectedItem == null ? "" : cbxLockOut.SelectedItem.ToString()));
            writer.WriteEndElement();

            writer.WriteStartElement("SuperServiceFlag");
            bool sschecked = this.chkHiddenSuperService.Checked;
            // Written as "True" or "False", which bool.TryParse in LoadXML accepts.
            writer.WriteString(sschecked.ToString());
            writer.WriteEndElement();

            writer.WriteEndElement();
            writer.Flush();
            writer.Close();

            return sb.ToString();
        }

        /// <summary>
        /// An empty or null string skips all parsing and leaves the defaults from SetupControls in
        /// place; the service team lookup and the range reset at the end still run either way.
        /// </summary>
        void LoadXML(string XML)
        {
            if ((XML != null)
                && (XML.Length > 0))
            {
                XmlNode oNode;
                XmlDocument oDoc = new XmlDocument();
                oDoc.LoadXml(XML);

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/JobSiteDelivery");
                if (oNode != null)
                {
                    try
                    {
                        cboJobSiteDelivery.SelectedItem = oNode.InnerText;
                    }
                    catch
                    {
                        // If the saved value cannot be selected, the first entry ("No") is used
                        // instead, the same as when the element is missing.
                        cboJobSiteDelivery.SelectedIndex = 0;
                    }
                }
                else
                {
                    cboJobSiteDelivery.SelectedIndex = 0;
                }

                string text = "";
                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/CustomerCare");
                if (oNode != null)
                {
                    text = oNode.InnerText;
                }
                // Missing elements pass an empty string, and the option list decides what that
                // selects.
                m_oCustomHeaderConfiguration.CustomerCareOptions.SetComboBoxOption(cboCustomerCare, text);

                text = "";
                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/Packaging");
                if (oNode != null)
                {
                    text = oNode.InnerText;
                }
                m_oCustomHeaderConfiguration.PackagingOptions.SetComboBoxOption(cboPackaging, text);

                text = "";
                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/TakenBy");
                if (oNode != null)
                {
                    text = oNode.InnerText;
                }
                m_oCustomHeaderConfiguration.TakenByOptions.SetComboBoxOption(cboTakenBy, text);

                string OrderedByValue = "";
                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/OrderedBy");
                if (oNode != null)
                {
                    OrderedByValue = oNode.InnerText;
                }
                txtOrderedBy.Text = OrderedByValue;

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/ERPNumber");
                if (oNode != null)
                {
                    txtERPNumber.Text = oNode.InnerText;
                }
                else
                {
                    txtERPNumber.Text = "";
                }

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/EstimatedShipDate");
                if (oNode != null)
                {
                    DateTime shDate;
                    // If parsing fails, shDate stays at DateTime.MinValue, which this control
                    // treats as no ship date.
                    DateTime.TryParse(oNode.InnerText, CultureInfo.InvariantCulture, DateTimeStyles.None, out shDate);
                 
                    // Ordered or submitted quotes keep their saved date whatever the restrictions
                    // are; any other quote keeps the date only if it lies inside the picker's
                    // excluded day window and is not itself excluded, and otherwise the date is
                    // cleared.
                    if (m_oQuote.Status == QuoteStatus.Ordered || m_oQuote.Status == QuoteStatus.Submitted 
                        || (shDate <= dtSmtShipDate.ExcludedDays.MaxDate && shDate >= dtSmtShipDate.ExcludedDays.MinDate && !dtSmtShipDate.ExcludedDays.Contains(shDate)))
                     {
                         dtSmtShipDate.Value = shDate;
                     }
                     else
                     {
                         dtSmtShipDate.Value = DateTime.MinValue;
                     }
                }

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/EstimatedDeliveryDateRange");
                if (oNode != null)
                {
                    tbEstimatedDeliveryDateRange.Text = oNode.InnerText;
                }

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/ConfirmedDeliveryDate");
                if (oNode != null)
                {
                    tbConfirmedDeliveryDate.Text = oNode.InnerText;
                }

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/DeliveryZone");
                if (oNode != null)
                {
                    this.txtDeliveryZone.Text = oNode.InnerText;
                }

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/LockoutStatus");
                if (oNode != null)
                {
                    // FindString does a case-insensitive prefix search and returns -1 when nothing
                    // matches; a match at index 0 and no match both fall to the else branch, which
                    // selects the first entry.
                    if (cbxLockOut.FindString(oNode.InnerText) > 0)
                    {
                        m_oCustomHeaderConfiguration.LockoutOptions.SetComboBoxOption(cbxLockOut, oNode.InnerText);
                    }
                    else
                    {
                        cbxLockOut.SelectedIndex = 0;
                    }
                }

                oNode = oDoc.SelectSingleNode("CustomQuoteHeader/SuperServiceFlag");
                if (oNode != null)
                {
                    bool sschecked = false;
                    bool.TryParse(oNode.InnerText, out sschecked);
                    this.chkHiddenSuperService.Checked = sschecked;
                }
            }

            // The service team is not taken from the XML; it comes from client extra field 6 and
            // replaces the text only when that field is not empty.
            string sServiceTeam = m_oAppObject.DataAccess.GetClientExtraField(m_oQuote.ClientID, 6);
            if (!string.IsNullOrEmpty(sServiceTeam))
            {
                tbServiceTeam.Text = sServiceTeam;
            }

            // With no ship date there cannot be a delivery range, so any range read from the XML
            // is dropped.
            if (dtSmtShipDate.Value == DateTime.MinValue)
            {
                tbEstimatedDeliveryDateRange.Text = string.Empty;
            }
        }

        /// <summary>
        /// Puts every control back to its default and applies the configured visibility, enabled
        /// state and labels; it runs on every header load, before LoadXML.
        /// </summary>
        void SetupControls()
        {
            if (!m_bAlreadySetup)
            {
                cboJobSiteDelivery.Items.Add("No");
                cboJobSiteDelivery.Items.Add("Yes");

                m_bAlreadySetup = true;
            }

            clsUser oUser = m_oAppObject == null ? null : m_oAppObject.User;
            bool bManufacturer = oUser != null && oUser.Manufacturer;

            // These three combos are filled again on every call, whereas the job site combo gets
            // its entries only once.
            m_oCustomHeaderConfiguration.CustomerCareOptions.PopulateComboBox(cboCustomerCare, oUser, true);
            m_oCustomHeaderConfiguration.PackagingOptions.PopulateComboBox(cboPackaging, oUser, true);
            m_oCustomHeaderConfiguration.LockoutOptions.PopulateComboBox(cbxLockOut, oUser, true);

            txtOrderedBy.Text = "";

            m_oCustomHeaderConfiguration.TakenByOptions.PopulateComboBox(cboTakenBy, oUser, true);
            
            // Choosing index 0 needs each of these combos to hold at least one entry, or the
            // assignment throws; the lockout combo is not reset here.
            cboJobSiteDelivery.SelectedIndex = 0;

            cboCustomerCare.SelectedIndex = 0;
            cboPackaging.SelectedIndex = 0;
            cboTakenBy.SelectedIndex    = 0;

            txtERPNumber.Text = "";
            
            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.ERPNumberField, pnlERPNumber, lblERPNumber, txtERPNumber, bManufacturer, oUser);
            
            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.OrderedByField, pnlOrderedBy, lblOrderedBy, txtOrderedBy, bManufacturer, oUser);
            
            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.TakenByField, pnlTakenBy, lblTakenBy, cboTakenBy, bManufacturer, oUser);
            
            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.PackagingField, pnlPackaging, lblPackaging, cboPackaging, bManufacturer, oUser);
            
            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.CustomerCareField, pnlCustomerCare, lblCustomerCare, cboCustomerCare, bManufacturer, oUser);
            
            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.JobSiteDeliveryField, pnlJobSiteDelivery, lblJobSiteDelivery, cboJobSiteDelivery, bManufacturer, oUser);

            SetFieldBaseQuoteHeaderConfiguration(m_oCustomHeaderConfiguration.LockoutField, this.pnlLockout, this.lblLockOut, this.cbxLockOut, bManufacturer, oUser);
           
            // Runs after the job site field's configured visibility has been applied, so when
            // brands are configured a matching line can still turn the row on.
            CheckJobSiteDeliveryVisibility(Guid.Empty);

            dtSmtShipDate.Value = DateTime.MinValue;
            tbEstimatedDeliveryDateRange.Text = string.Empty;
            tbConfirmedDeliveryDate.Text = string.Empty;
            tbServiceTeam.Text = string.Empty;
            txtDeliveryZone.Text = string.Empty;
           
        }

        /// <summary>
        /// Restrictions come first because the picker's first available date depends on them, and
        /// the range is then derived from the ship date just chosen; the delete and edit handlers
        /// follow the same order.
        /// </summary>
        public override void LineItemAdded(Guid LineItemMasterID)
        {
            CheckJobSiteDeliveryVisibility(LineItemMasterID);
            if (m_oAppObject.AppConfig.GenerateLeadTimesLocally && m_oAppObject.NetworkIsAvailable && IsLeadTimeEnabled())
            {
                UpdateShipDateRestrictions();
               
                SetQuoteEstimatedShipDate();
            

                SetQuoteEstimatedDeliveryDateRange();
            }
        }

        public override void LineItemEdited(Guid LineItemMasterID)
        {
            CheckJobSiteDeliveryVisibility(LineItemMasterID);
            if (m_oAppObject.AppConfig.GenerateLeadTimesLocally && m_oAppObject.NetworkIsAvailable && IsLeadTimeEnabled())
            {
                UpdateShipDateRestrictions();
                
                SetQuoteEstimatedShipDate();
                
                SetQuoteEstimatedDeliveryDateRange();
            }
        }

        public override void LineItemDeleted(Guid LineItemMasterID)
        {
            // Passes Guid.Empty, so visibility is worked out from the lines left on the quote.
            CheckJobSiteDeliveryVisibility(Guid.Empty);
            if (m_oAppObject.AppConfig.GenerateLeadTimesLocally && m_oAppObject.NetworkIsAvailable && IsLeadTimeEnabled())
            {
                UpdateShipDateRestrictions();
               
                SetQuoteEstimatedShipDate();
               
                SetQuoteEstimatedDeliveryDateRange();
            }
        }

        public override bool AfterQuoteHeaderFieldValueChange(AfterQuoteHeaderFieldValueChangeParam oParam)
        {
            if (!oParam.IsLoading)
            {
                // A change to the rush field can shift which ship dates are allowed, so the
                // restrictions are rebuilt before the current date is checked against them.
                if (oParam.FieldChanged.Name == "comboRush" && IsLeadTimeEnabled())
                {
                    UpdateShipDateRestrictions();

                    // Reset the ship date to default if it is no longer valid under the updated restrictions, forcing the user to re-select a valid ship date
                    if (this.dtSmtShipDate.ExcludedDays.Contains(this.dtSmtShipDate.Value))
                    {
                        this.dtSmtShipDate.Value = DateTime.MinValue;
                    }
                }
            }

            // This branch is not limited by IsLoading, unlike the rush branch.
            if (oParam.FieldChanged.Name == "cbxLockOut")
            {
                // The stored deferred release value is the last lockout value for which UpdatePK
                // was run.
                string defaultValue = oParam.Quote.GetSpecialHeaderData("DeferredReleaseValue");
                
                AlvevioShared.UpdateCustomQuoteHeaderFieldValue(oParam.Quote, "LockoutStatus", oParam.FieldChanged.Text);
                // Compared ignoring case; a null stored value never matches, so the first change
                // always triggers the rerun.
                if (!oParam.FieldChanged.Text.Equals(defaultValue, StringComparison.InvariantCultureIgnoreCase))
                {
                    List<Guid> lineItemMasters = new List<Guid>();
                    Form oContainerForm = null;

                    // A new centered Form is passed to RunUpdatePK as its container form.
                    oContainerForm = new Form();
                    oContainerForm.StartPosition = FormStartPosition.CenterScreen;
                    foreach (clsLineItemMaster item in oParam.Quote.LineItemMasters)
                    {
                        lineItemMasters.Add(item.LineItemMasterID);
                    }

                    UpdatePKStatic.RunUpdatePK(oParam.Quote, lineItemMasters, oParam.AppObject, m_programmingPoints, true, true, false, false, oContainerForm);
                    // Storing the new value means that choosing the same value again does not
                    // rerun UpdatePK.
                    oParam.Quote.SetSpecialHeaderData("DeferredReleaseValue", oParam.FieldChanged.Text);
                }
            }

            return base.AfterQuoteHeaderFieldValueChange(oParam);
        }

        /// <summary>
        /// Does nothing with no quote or an empty brand list, and leaves the row as
        /// SetFieldBaseQuoteHeaderConfiguration set it. With Guid.Empty every branded line is
        /// checked, and the row is hidden only when none matches; with a line ID that one line is
        /// checked first, and a match shows the row at once.
        /// </summary>
        public void CheckJobSiteDeliveryVisibility(Guid lineItemMasterID)
        {
            if (m_oQuote != null)
            {
                if (m_oAppObject.AppConfig.DisplayJobSiteDeliveryByBrandWhenExistLineItems.Count > 0)
                {
                    if (lineItemMasterID == Guid.Empty)
                    {
                        // Logic to determine if visible or not looking for any brand defined in the quote.
                        foreach (clsLineItemMaster lineItemMaster in m_oQuote.LineItemMasters)
                        {
                            if (lineItemMaster.Branded)
                            {
                                foreach (string brand in m_oAppObject.AppConfig.DisplayJobSiteDeliveryByBrandWhenExistLineItems)
                                {
                                    // Each configured brand is trimmed and compared,
                                    // case-sensitively, with the brand name looked up from the
                                    // line's configurator type, the PKVersion of its configurator
                                    // version, and its BrandID.
                                    if (brand.Trim() == m_oAppObject.DataAccess.GetBrandName(Convert.ToInt32(this.m_oAppObject.DataAccess.GetConfiguratorType(lineItemMaster.ConfiguratorID)), this.m_oAppObject.DataAccess.GetVersionInfo(lineItemMaster.ConfiguratorVersion).PKVersion, lineItemMaster.BrandID))
                                    {
                                        this.pnlJobSiteDelivery.Visible = true;
                                        return;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Logic to determine if visible or not when a line item master was added.
                        clsLineItemMaster oLineItemMaster = m_oQuote.GetLineItemMaster(lineItemMasterID);

                        if (oLineItemMaster.Branded)
                        {
                            foreach (string brand in m_oAppObject.AppConfig.DisplayJobSiteDeliveryByBrandWhenExistLineItems)
                            {
                                if (brand.Trim() == m_oAppObject.DataAccess.GetBrandName(Convert.ToInt32(this.m_oAppObject.DataAccess.GetConfiguratorType(oLineItemMaster.ConfiguratorID)), this.m_oAppObject.DataAccess.GetVersionInfo(oLineItemMaster.ConfiguratorVersion).PKVersion, oLineItemMaster.BrandID))
                                {
                                    this.pnlJobSiteDelivery.Visible = true;
                                    return;
                                }
                            }
                        }

                        // A line that does not match does not decide alone, so every line is rescanned.
                        CheckJobSiteDeliveryVisibility(Guid.Empty);
                        return;
                    }

                    this.pnlJobSiteDelivery.Visible = false;
                }
            }
        }

        /// <summary>
        /// The restrictions are computed from the quote's first submission time, converted to the
        /// server time zone, and from the client's delivery zones, and are applied straight onto
        /// the ship date picker.
        /// </summary>
        private void UpdateShipDateRestrictions()
        {
            if (this.m_programmingPoints != null)
            {
                GarvaFen.ProgrammingPoints pp = this.m_programmingPoints as GarvaFen.ProgrammingPoints;

                string delZone = string.Empty;
                List<ClientDeliveryZone> deliveryZones = pp.GetDeliveryZones(m_oQuote, m_oAppObject, out delZone);

                DateTime submittedDate = TimeZoneInfo.ConvertTime(SolvaNor.SolvaNor.GetQuoteOriginalSubmissionTime(m_oQuote), GarvaFen.ProgrammingPoints.ServerTimeZone);
                SolvaNor.SolvaNor.SetShipDateRestrictions(submittedDate, deliveryZones, dtSmtShipDate, m_oQuote, m_oAppObject);
            }
        }

        /// <summary>
        /// Sets the estimated ship date for the quote based on the valid ship dates for delivery zones.
        /// </summary>
        private void SetQuoteEstimatedShipDate()
        {
            // A quote with no lines has no lead time to ship from, so the date is cleared.
            if (m_oQuote.LineItemMasters.Count == 0)
            {
                this.dtSmtShipDate.Value = DateTime.MinValue;
                return;
            }

            if (m_programmingPoints != null)
            {
                GarvaFen.ProgrammingPoints pp = this.m_programmingPoints as GarvaFen.ProgrammingPoints;

                string delZone = string.Empty;
                List<ClientDeliveryZone> deliveryZones = pp.GetDeliveryZones(m_oQuote, m_oAppObject, out delZone);

                ExcludedDatesList excludedDates = this.m_oAppObject.DataAccess.GetAllExcludedDates();
                int longestLeadTime = SolvaNor.SolvaNor.GetLongestLeadTime(m_oQuote);

                DateTime startDate = TimeZoneInfo.ConvertTime(DateTime.Now, GarvaFen.ProgrammingPoints.ServerTimeZone); // Convert to the server time
                // The search window runs from now, in server time, forward by the configured
                // number of days; with 30 days set, a start of 1 March gives an end of 31 March.
                DateTime endDate = startDate.AddDays(m_oAppObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                ClientDeliveryZone validDeliveryZone;
                List<ValidShipDateInfo> validShipDates = SolvaNor.SolvaNor.GetValidShipDates(startDate, deliveryZones, excludedDates, longestLeadTime, endDate, null, out validDeliveryZone);

                // The delivery zone text is updated before the empty check below, so it is still
                // set even when no ship date is offered.
                if (validDeliveryZone != null)
                {
                    this.txtDeliveryZone.Text = validDeliveryZone.Name;
                }
                    
                else
                {
                    this.txtDeliveryZone.Text = string.Empty;
                }

                if (validShipDates.Count == 0)
                {
                    // Leaves the current ship date unchanged.
                    MessageBox.Show("Estimated ship date is not available because there are no valid delivery zones. Please contact AlveVio.");
                    return;
                }

                // Takes the earliest date the picker allows under the restrictions set by
                // UpdateShipDateRestrictions.
                this.dtSmtShipDate.Value = this.dtSmtShipDate.FirstAvailDate();
            }
        }
        /// <summary>
        /// Sets the estimated delivery date range for the quote based on delivery zone and ship date.
        /// </summary>
        private void SetQuoteEstimatedDeliveryDateRange()
        {
            string prevDate = this.tbEstimatedDeliveryDateRange.Text;
            // The valid ship date list is read from the picker's Tag; when the Tag is not such a
            // list, or no entry falls on the chosen day, the range becomes empty.
            List<ValidShipDateInfo> validShipDates = this.dtSmtShipDate.Tag as List<ValidShipDateInfo>;
            string dateRange = string.Empty;
            if (validShipDates != null)
            {
                // Matches on the date part only, so the time of day of either value does not
                // matter.
                ValidShipDateInfo selectedShipDate = validShipDates.FirstOrDefault(x => x.ShipDate.Date == this.dtSmtShipDate.Value.Date);
                if (selectedShipDate != null)
                {
                    dateRange = ClientDeliveryZone.GetDeliveryDateRangeString(selectedShipDate.DeliveryDateRange);
                }
            }
            this.tbEstimatedDeliveryDateRange.Text = dateRange;

            // A confirmed date belongs to the old range, so it is cleared whenever the range text
            // changes; for example, clearing the ship date to DateTime.MinValue empties the range
            // and therefore also clears the confirmed date.
            if (this.tbEstimatedDeliveryDateRange.Text != prevDate)
            {
                this.tbConfirmedDeliveryDate.Clear();
            }
        }

        void SetFieldBaseQuoteHeaderConfiguration(BaseQuoteHeaderField Field, Panel Panel, Label Label, Control Control, bool Manufacturer, clsUser User)
        {
            // Visibility is decided with the quote's child type, or None (a standard quote) when
            // there is no quote.
            Panel.Visible = QuoteHeaderStatic.GetControlVisibility(Field, DealerClientType.NotSpecified, StandardQuoteHeaderFieldVisibilityOptions.Alphawin, User, m_oQuote != null ? m_oQuote.ChildType : ChildQuoteTypes.None);
            // Enables or disables the input from the field settings, the manufacturer flag and the
            // user, then applies the field's display settings to the label and the input.
            QuoteHeaderStatic.SetFieldEnabled(Field, null, null, false, Manufacturer, null, null, Control, null, User);
            QuoteHeaderStatic.SetFieldDisplay(Field, Label, Control, null);
        }

        private void SetQuoteDirty(object sender, EventArgs e)
        {
            // Only the first change after a load raises OnQuoteSetDirty; later ones are ignored
            // until UpdateQuoteHeader clears the flag.
            if (!m_bLoading && !m_bQuoteDirty)
            {
                OnQuoteSetDirty();
                m_bQuoteDirty = true;
            }
        }

        /// <summary>
        /// Calling IsLeadTimeEnabled here also shows or hides the lead-time rows before the control
        /// is displayed.
        /// </summary>
        private void BrileLinControl_Load(object sender, EventArgs e)
        {
            if (this.IsLeadTimeEnabled())
            {
                this.SetDeliveryZone();
            }
        }

        /// <summary>
        /// Uses the same zone search as SetQuoteEstimatedShipDate but changes only the delivery
        /// zone text and leaves the ship date alone.
        /// </summary>
        private void SetDeliveryZone()
        {
            if (this.m_programmingPoints != null)
            {
                GarvaFen.ProgrammingPoints pp = this.m_programmingPoints as GarvaFen.ProgrammingPoints;

                string delZone = string.Empty;
                List<ClientDeliveryZone> deliveryZones = pp.GetDeliveryZones(m_oQuote, m_oAppObject, out delZone);

                ExcludedDatesList excludedDates = this.m_oAppObject.DataAccess.GetAllExcludedDates();
                int longestLeadTime = SolvaNor.SolvaNor.GetLongestLeadTime(m_oQuote);

                DateTime startDate = TimeZoneInfo.ConvertTime(DateTime.Now, GarvaFen.ProgrammingPoints.ServerTimeZone); // Convert to the server time
                DateTime endDate = startDate.AddDays(m_oAppObject.AppConfig.ShipDateRestrictionMaxShipDateFromTodayDays);

                ClientDeliveryZone validDeliveryZone;
                List<ValidShipDateInfo> validShipDates = SolvaNor.SolvaNor.GetValidShipDates(startDate, deliveryZones, excludedDates, longestLeadTime, endDate, null, out validDeliveryZone);

                if (validDeliveryZone != null)
                {
                    this.txtDeliveryZone.Text = validDeliveryZone.Name;
                    return;
                }

                this.txtDeliveryZone.Text = string.Empty;
            }
        }

        private void dtSmtShipDate_DateChanged(object sender, EventArgs e)
        {
            this.SetQuoteEstimatedDeliveryDateRange();
        }

        private void dtSmtShipDate_Click(object sender, EventArgs e)
        {
            // Rush quotes skip these checks and the restriction refresh.
            if (this.m_oQuote != null && !this.m_oQuote.Rush)
            {
                // Display a message if the ship date is disabled due to lead time not having been run (BT #51481) and ship date restrictions can't be determined
                if (this.m_oQuote.LineItemMasters.Count == 0)
                {
                    MessageBox.Show(this, "You must add line items and run lead time before setting the ship date.", "Ship Date Locked", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }

                if (!this.m_oQuote.LeadTimesComplete())
                {
                    MessageBox.Show(this, "Lead time needs to be run on this quote before the ship date can be selected.", "Ship Date Locked", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }

                // Rebuilds the allowed dates right before the user picks, so that they reflect the
                // quote's current state.
                this.UpdateShipDateRestrictions();
            }
        }

        private bool IsLeadTimeEnabled()
        {
            // Users with the CALRILIN_LeadTime permission always get lead time. Otherwise any line
            // whose BrandID appears in BrandsForLeadTime turns it on.
            bool isComplex = this.m_oAppObject.User.ValidateSecurity("CALRILIN_LeadTime");
            if (isComplex == false && this.m_oQuote != null )
            {
                foreach (clsLineItemMaster lineItem in this.m_oQuote.LineItemMasters)
                {
                    // Brand IDs are compared as strings, so a line with BrandID 12 matches an
                    // entry "12".
                    if (this.m_oCustomHeaderConfiguration.BrandsForLeadTime.Contains(lineItem.BrandID.ToString()))
                    {
                        isComplex = true;
                        break;
                    }
                }
            }

            // Every call also shows or hides the five lead-time rows, so each caller refreshes
            // their visibility as a side effect.
            this.pnlServiceTeam.Visible = this.pnlConfirmedDeliveryDate.Visible = this.pnlEstimatedShipDate.Visible = this.pnlEstimatedDeliveryDate.Visible  = this.pnlDeliveryZone.Visible = isComplex;
            return isComplex;
        }

        /// <summary>
        /// Method to jump the quote header lockout status xml node
        /// If it doesn't exist in the configurato file and if it was changed
        /// </summary>
        /// <returns></returns>
        private bool IsLockoutStatusValidOrChanged()
        {
            bool bolChanged = false;
            if (!m_oQuote.IsNewQuote)
            {
                //This is new functionality being added after the quote has been named and header
                //Lockout type node does not exist in an an existing quote and header.
                //Adding the lockout node to an existing quote and or header just causes the values
                //To be unreadable.  In this functionality the actiual lockout node is removed
                //If it is generated by default or has an issue with it
                if ((m_oQuote.QuoteHeader != null)
                    && (!string.IsNullOrEmpty(m_oQuote.QuoteHeader.QuoteHeaderXML)))
                {
                    //Get the quote header xml from the quote header
                    try
                    {
                        //Load the xml doc so you can check for the items you are looking for in the xml node
                        XmlDocument oDoc = new XmlDocument();
                        oDoc.LoadXml(m_oQuote.QuoteHeader.QuoteHeaderXML);
                        //Declair the xml node you are going to search on
                        XmlNode oNode = oDoc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/LockoutStatus");
                        //If the node is found, then you need to get the value for that xml node
                        //In the configuration file and compare it
                        if ((oNode != null)
                            && (!string.IsNullOrEmpty(oNode.InnerText)))
                        {
                            //Note this chage to the xml doc will be used on load
                            //If this value is different than it should be, It then
                            //erases the value / node, but always returns true
                            //Since a change needs to happen =)
                            //Also if the value is not found in the configuration file which could
                            //Be coming from the previous version of the configurator
                            if (cbxLockOut.Items != null)
                            {
                                foreach (var item in cbxLockOut.Items)
                                {
                                    // Exact, case-sensitive comparison with the text of each
                                    // entry.
                                    if (item.ToString() == oNode.InnerText)
                                    {
                                        return false;
                                    }
                                }
                            }
                            
                            oNode.InnerText = string.Empty;
                            this.m_oQuote.QuoteHeader.QuoteHeaderXML = oDoc.InnerXml;
                            bolChanged = true;
                        }
                    }
                    catch
                    {
                        //Do Nothing
                    }
                }
            }
            return bolChanged;
        }

        /// <summary>
        /// Replaces the whole customcontrol node with freshly generated XML, so every field is
        /// written again and not only the one that changed; nothing is written when the header XML
        /// is empty or has no such node.
        /// </summary>
        private void UpdateCustomXMLNode()
        {
            if (!m_bUserChangeField)
            {
                return;
            }

            if (!string.IsNullOrEmpty(this.m_oQuote.QuoteHeader.QuoteHeaderXML))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(this.m_oQuote.QuoteHeader.QuoteHeaderXML);
                XmlNode xmlNode = xmlDoc.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/customcontrol");
                if (xmlNode != null)
                {
                    string customControlValue = this.GenerateQuoteHeaderXML();
                    xmlNode.InnerXml = customControlValue;
                    this.m_oQuote.QuoteHeader.QuoteHeaderXML = xmlDoc.OuterXml;
                }

            }
        }

        /// <summary>
        /// Non-manufacturer users read the client field from local data, and manufacturers read it
        /// from the remote SQL source.
        /// </summary>
        private string GetClientExtraField(int ExtraField)
        {
            string value = string.Empty;
            if (!m_oAppObject.User.Manufacturer)
            {
                value = this.m_oAppObject.LocalDataAccess.GetClientExtraField(m_oQuote.ClientID, ExtraField);
            }
            else
            {
                value = this.m_oAppObject.RemoteDataAccessSQL.GetClientExtraField(m_oQuote.ClientID, ExtraField);
            }
            return value;
        }
        
        /// <summary>
        /// SelectionChangeCommitted fires only for user selections, not for selections set in code,
        /// so the selections LoadXML makes do not reach this handler; the header XML is refreshed
        /// before the change is reported.
        /// </summary>
        private void cbxLockOut_SelectionChangeComitted(object sender, EventArgs e)
        {
            UpdateCustomXMLNode();
            OnFieldValueChanged((Control)sender);
        }
    }
}
