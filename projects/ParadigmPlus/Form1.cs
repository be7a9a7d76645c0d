using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BraberenResources;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CustomUIFramework;
using WeltaRia.ClientApplication.CustomUI;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// The quoting client's main window (the other Form1 files hold its quote callbacks and menu handlers):
    /// the signed-in application object, the programming points, and the vendor's remoting host,
    /// started when the configuration allows the client to be driven by a vendor's system.
    /// </summary>
    public partial class Form1 : Form
    {
        private readonly clsApplicationObject AppObject;
        private readonly AProgrammingPoints m_oProgrammingPoints;
        private VendorRemoteHost m_oVendorHost;
        private readonly SimpleQuoteOperations oSQO;
        /// <summary>The quotes open in the window, by quote ID.</summary>
        private readonly Dictionary<Guid, CurrentQuote> m_oCQ = new Dictionary<Guid, CurrentQuote>();
        private QuoteControl m_oQuoteControl;
        private ProjectControl projectControl1;
        private MainMenu mainMenu1;
        private MenuItem menuItemFile;
        private MenuItem menuItemCloseQuote;
        private MenuItem menuItemTools;
        private MenuItem menuItemSetBraberenPassword;
        private MenuItem menuItemBraberenViews;
        private MenuItem menuItemFaxQueue;

        public Form1(clsApplicationObject AppObject, AProgrammingPoints ProgrammingPoints)
        {
            this.AppObject = AppObject;
            m_oProgrammingPoints = ProgrammingPoints;
            oSQO = new SimpleQuoteOperations(AppObject);
            InitializeComponent();
            InitializeCopyQuote();
            AddCustomMenuOptions();
            // The customer's custom regions ask the client to act through the custom UI's global events.
            ABootstrapper oCustomUI = m_oProgrammingPoints.GetCustomUIFrameworkInstance();
            if (oCustomUI != null)
            {
                oCustomUI.GlobalEventAggregator.GetEvent<SuggestionTriggeredActionFromCustomRegionEvent>().Subscribe(OnSuggestionTriggeredActionEventFromCustomUI);
                oCustomUI.GlobalEventAggregator.GetEvent<RefreshQuoteDisplayFromCustomRegionEvent>().Subscribe(OnRefreshQuoteDisplayFromCustomUI);
                SubscribeCopyAndSendFromCustomUI(oCustomUI);
            }
            if (AppObject.AppConfig.AllowUsageAsVendorSystem)
            {
                m_oVendorHost = new VendorRemoteHost(AppObject, LoginState.Authenticated, m_oProgrammingPoints);
                m_oVendorHost.Initalize();
                VendorRemoteHost.QuoteAction += VendorHost_QuoteAction;
                VendorRemoteHost.ShutdownApplication += VendorHost_ShutdownApplication;
                VendorRemoteHost.CreateNewQuote += VendorHost_CreateNewQuote;
                VendorRemoteHost.EditQuote += VendorHost_EditQuote;
            }
        }

        private void InitializeComponent()
        {
            this.m_oQuoteControl = new QuoteControl();
            this.projectControl1 = new ProjectControl(AppObject);
            this.mainMenu1 = new MainMenu();
            this.menuItemFile = new MenuItem();
            this.menuItemCloseQuote = new MenuItem();
            this.menuItemTools = new MenuItem();
            this.menuItemSetBraberenPassword = new MenuItem();
            this.menuItemBraberenViews = new MenuItem();
            this.menuItemFaxQueue = new MenuItem();
            this.SuspendLayout();
            this.m_oQuoteControl.Dock = DockStyle.Fill;
            this.m_oQuoteControl.Name = "m_oQuoteControl";
            this.projectControl1.Dock = DockStyle.Left;
            this.projectControl1.Width = 250;
            this.projectControl1.Name = "projectControl1";
            this.mainMenu1.MenuItems.AddRange(new MenuItem[] { this.menuItemFile, this.menuItemTools });
            this.menuItemFile.Text = "&File";
            this.menuItemFile.MenuItems.Add(this.menuItemCloseQuote);
            this.menuItemCloseQuote.Text = "&Close Quote";
            this.menuItemCloseQuote.Click += new EventHandler(this.menuItemCloseQuote_Click);
            this.menuItemTools.Text = "&Tools";
            this.menuItemTools.MenuItems.AddRange(new MenuItem[] { this.menuItemSetBraberenPassword, this.menuItemBraberenViews, this.menuItemFaxQueue });
            this.menuItemSetBraberenPassword.Text = "Set Local Database &Password...";
            this.menuItemSetBraberenPassword.Click += new EventHandler(this.menuItemSetBraberenPassword_Click);
            this.menuItemBraberenViews.Text = "Braberen &Views...";
            this.menuItemBraberenViews.Click += new EventHandler(this.menuItemBraberenViews_Click);
            this.menuItemFaxQueue.Text = "&Fax Queue...";
            this.menuItemFaxQueue.Click += new EventHandler(this.menuItemFaxQueue_Click);
            this.Controls.Add(this.m_oQuoteControl);
            this.Controls.Add(this.projectControl1);
            this.Menu = this.mainMenu1;
            this.ClientSize = new System.Drawing.Size(1024, 700);
            this.Name = "Form1";
            this.Text = string.IsNullOrEmpty(AppObject.AppConfig.ApplicationName) ? "ParadigmPlus" : AppObject.AppConfig.ApplicationName;
            this.Load += new EventHandler(this.Form1_Load);
            this.FormClosed += new FormClosedEventHandler(this.Form1_FormClosed);
            this.ResumeLayout(false);
        }

        /// <summary>The project tree lists the local database's quotes, each with its child quotes.</summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            projectControl1.AddRecentQuotes(new System.Collections.ArrayList(AppObject.LocalDataAccess.GetQuoteIDs().ConvertAll(q => q.QuoteID)));
        }

        /// <summary>File > Close Quote closes the quote on screen.</summary>
        private void menuItemCloseQuote_Click(object sender, EventArgs e)
        {
            if (m_oQuoteControl.CurrentQuote != null)
                CloseQuote(m_oQuoteControl.CurrentQuote.QuotationID);
        }

        /// <summary>Shows the quote's changed names and marks it changed.</summary>
        private void Form_UpdateTheWorld(clsQuotation oQuote)
        {
            if (m_oQuoteControl.MasterControls.ContainsKey(oQuote.QuotationID))
                m_oQuoteControl.UpdateQuoteTabName(oQuote.QuotationID);
            oQuote.OnSetQuoteDirty(true, oQuote);
        }

        /// <summary>
        /// Deletes the quote and its child quotes (alternates, templates) from the local database,
        /// after the user agrees unless SkipConfirmation; an open quote is refused.
        /// </summary>
        public void OnDeleteQuote(Guid gQuoteID, bool SkipConfirmation)
        {
            if (m_oCQ.ContainsKey(gQuoteID))
            {
                ZALDETIABox.Show(Strings.ThisQuoteIsCurrentlyOpen, Strings.DeleteQuote, MessageBoxButtons.OK);
                return;
            }
            if (!SkipConfirmation && ZALDETIABox.Show(Strings.DoYouWantToDeleteThisQuote, Strings.DeleteQuote, MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;
            ZALDETIA.IDataAccess.QuoteLimitedInfo oInfo = AppObject.LocalDataAccess.GetQuoteLimitedInfo(gQuoteID, false);
            if (oInfo != null && oInfo.HasChildQuotes)
            {
                clsQuotation oQuote = new clsQuotation { QuotationID = gQuoteID };
                AppObject.LocalDataAccess.LoadQuote(ref oQuote, false);
                foreach (QuoteRelationShip oChild in oQuote.ChildQuotes)
                    OnDeleteQuote(oChild.ChildID, true);
            }
            AppObject.LocalDataAccess.DeleteQuote(gQuoteID);
        }

        /// <summary>
        /// A vendor's system asks for a quote action through the remoting host: a quote it gets by
        /// ID is loaded without the UI and handed back closed; a copy runs Form1's copy on the window's
        /// thread, which hands the copy back (the host's QuoteClosed) and ends the vendor's function.
        /// The other actions' handlers (reopen, proposal, won/lost...) are not written.
        /// </summary>
        private bool VendorHost_QuoteAction(QuoteInputData qid, QuoteActions action, bool SuppressUI)
        {
            if (action == QuoteActions.NormalGetByID)
                return LoadQuoteNoUI(qid.QuoteID);
            if (action == QuoteActions.Copy)
            {
                AppObject.RunningRemoteVendorFunction = true;
                return (bool)Invoke(new Func<bool>(() => OnCopyQuote(qid.QuoteID, null, true, string.Empty) != Guid.Empty));
            }
            return false;
        }

        /// <summary>The vendor's system closes the client (the host's ShutDown); the window closes on its own thread.</summary>
        private void VendorHost_ShutdownApplication()
        {
            BeginInvoke(new MethodInvoker(Close));
        }

        /// <summary>The quotes still open are closed with the window.</summary>
        private void Form1_FormClosed(object sender, FormClosedEventArgs e)
        {
            foreach (Guid gQuoteID in new List<Guid>(m_oCQ.Keys))
                CloseQuote(gQuoteID);
            if (m_oVendorHost != null)
            {
                VendorRemoteHost.QuoteAction -= VendorHost_QuoteAction;
                VendorRemoteHost.ShutdownApplication -= VendorHost_ShutdownApplication;
                VendorRemoteHost.CreateNewQuote -= VendorHost_CreateNewQuote;
                VendorRemoteHost.EditQuote -= VendorHost_EditQuote;
                m_oVendorHost.Dispose();
            }
        }
    }
}
