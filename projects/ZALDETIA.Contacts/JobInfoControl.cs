/*
 * Edits the job site as seven boxes bound to the contact's Job-prefixed members. Every field edit
 * marks the quote dirty, and address edits also ask for the setup charges to be priced again. The
 * three buttons raise events only; copying the shipping address is done by a handler that calls
 * LoadDataForShipping. After that copy the quote is marked dirty and the setup charges are
 * recalculated. After an ordinary LoadData they are only refreshed.
 */
namespace ZALDETIA.Contacts
{
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.Quotation;
    using WeltaRia.ProgrammingPoints;

    /// <summary>Re-prices the quote's setup charges after the job site changed.</summary>
    public delegate void OnCalculateSetupCharges();

    /// <summary>Shows the quote's setup charges again after job info was loaded.</summary>
    public delegate void OnRefreshSetupCharges();

    /// <summary>The job (install at) site: name, address and phone.</summary>
    public class JobInfoControl : ContactFieldsControl
    {
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;
        public delegate void OnJobInfoSameAsShipping();
        public event OnJobInfoSameAsShipping JobInfoSameAsShipping;
        public delegate void OnJobInfoAddChange();
        public event OnJobInfoAddChange JobInfoAddChange;
        public delegate void OnJobInfoEdit();
        public event OnJobInfoEdit JobInfoEdit;

        private readonly Button butSameAsShipping = new Button { Name = "butSameAsShipping", AutoSize = true, Text = "Same as Shipping" };
        private readonly Button butAddChange = new Button { Name = "butAddChange", AutoSize = true, Text = "Add/Change" };
        private readonly Button butEdit = new Button { Name = "butEdit", AutoSize = true, Text = "Edit" };

        public JobInfoControl()
        {
            AddField("Name", "Job Name", "JobName");
            AddField("Address", "Address", "JobAddress");
            // The second address line has an empty label, so it reads as a continuation of
            // Address.
            AddField("Address2", "", "JobAddress2");
            AddField("City", "City", "JobCity");
            AddField("State", "State", "JobState");
            AddField("Zip", "Zip", "JobZip");
            AddField("Phone", "Phone", "JobPhone");
            FlowLayoutPanel oButtons = new FlowLayoutPanel { AutoSize = true };
            oButtons.Controls.AddRange(new Control[] { butSameAsShipping, butAddChange, butEdit });
            AddRow(oButtons);
            butSameAsShipping.Click += (s, e) => { if (JobInfoSameAsShipping != null) JobInfoSameAsShipping(); };
            butAddChange.Click += (s, e) => { if (JobInfoAddChange != null) JobInfoAddChange(); };
            butEdit.Click += (s, e) => { if (JobInfoEdit != null) JobInfoEdit(); };
        }

        /// <summary>
        /// Name and Phone edits only mark the quote dirty. Address, Address2, City, State and Zip
        /// edits also recalculate the setup charges, e.g. a Zip change does both and a Phone change
        /// only the first.
        /// </summary>
        protected override void FieldEdited(string key, string value)
        {
            if (QuoteSetDirty != null)
                QuoteSetDirty();
            if (key != "Name" && key != "Phone" && CalculateSetupCharges != null)
                CalculateSetupCharges();
        }

        /// <summary>Enables the whole tab; a job site copied from shipping needs the shipping tab.</summary>
        public void EnableJobInfo(bool Enable)
        {
            Enabled = Enable;
        }

        public void LoadData(ClientsStruct Contact)
        {
            LoadFields(Contact);
            // A load shows the charges again but neither recalculates them nor marks the quote
            // dirty.
            if (RefreshSetupCharges != null)
                RefreshSetupCharges();
        }

        public void SaveData(ref ClientsStruct Contact)
        {
            SaveFields(Contact);
        }

        public bool HasData()
        {
            return FieldsHaveData();
        }

        /// <summary>The shipping address (Ship* fields) becomes the job site; the shipping name becomes the job name.</summary>
        public void LoadDataForShipping(ClientsStruct ShippingInfo)
        {
            // The seven box writes are bracketed by m_bLoading; the dirty mark and the
            // recalculation are then made once, after all of them.
            m_bLoading = true;
            m_oBoxes["Name"].Text = ShippingInfo.ShipName;
            m_oBoxes["Address"].Text = ShippingInfo.ShipAddr1;
            m_oBoxes["Address2"].Text = ShippingInfo.ShipAddr2;
            m_oBoxes["City"].Text = ShippingInfo.ShipCity;
            m_oBoxes["State"].Text = ShippingInfo.ShipState;
            m_oBoxes["Zip"].Text = ShippingInfo.ShipZip;
            m_oBoxes["Phone"].Text = ShippingInfo.ShipPhone;
            m_bLoading = false;
            if (QuoteSetDirty != null)
                QuoteSetDirty();
            // The job site has changed here, so the charges are priced again, unlike in LoadData.
            if (CalculateSetupCharges != null)
                CalculateSetupCharges();
        }

        /// <summary>
        /// Only changes the button's caption, e.g. "Sold To" gives "Same as Sold To".
        /// </summary>
        public string ShippingName { set { butSameAsShipping.Text = "Same as " + value; } }
        public ZALDETIA.ApplicationObject.clsApplicationObject AppObject { get; set; }
        public clsQuotation Quote { get; set; }
        public AProgrammingPoints ProgrammingPoints { get; set; }
        /// <summary>
        /// A single assignable callback rather than an event; null means no setup charge handling.
        /// </summary>
        public OnCalculateSetupCharges CalculateSetupCharges { get; set; }
        public OnRefreshSetupCharges RefreshSetupCharges { get; set; }
    }
}
