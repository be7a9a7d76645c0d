/*
 * Hosts the forecasting control in a window and keeps the window's size, position and maximized
 * state between sessions. The constructor loads the saved FORECASTING preferences and applies the
 * form geometry from them. The same list is later handed to the control in PopulateControlData,
 * which the caller must call after construction to fill the control. On closing, the control's
 * current preferences are fetched, the form geometry is appended to them, and the whole list is
 * saved through the data access object.
 */
using System;
using System.Collections.Generic;

using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    public partial class FormForecasting : Form
	{
        HelpProvider hpHelpProvider;

		const string HELP_FILE_NAME = "CalnoVio.chm";
		const string HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Inventory_Forecasting_Form.htm";

        #region Class Level Variables

        /// <summary>
        /// When this is null, preferences are neither loaded nor saved, and PopulateControlData
        /// leaves the control uninitialized.
        /// </summary>
        private BaseDataAccess m_oDA;

        // Preferences
        private ScanPreferencesList _preferences;

        /// <summary>
        /// Preference names shared by SavePreferences and LoadPreferences; renaming one leaves any
        /// value saved under the old name unread.
        /// </summary>
        private const string PREF_FORM_WIDTH     = "FormWidth";
        private const string PREF_FORM_HEIGHT    = "FormHeight";
        private const string PREF_FORM_MAXIMIZED = "FormMaximized";
        private const string PREF_FORM_LEFT      = "FormLeftLocation";
        private const string PREF_FORM_TOP       = "FormTopLocation";

        #endregion

        List<int> m_alBranchIDs = new List<int>();

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="bda"></param>
        /// <param name="branchIDs"></param>
        public FormForecasting(BaseDataAccess bda, List<int> branchIDs)
		{
			InitializeComponent();
			hpHelpProvider					 = new HelpProvider();
			this.HelpButton 					 = true;
			hpHelpProvider.HelpNamespace		 = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this	,HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this,HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this		,true);
			
            m_oDA = bda;

            m_alBranchIDs = branchIDs;

            // Runs after InitializeComponent, so the designer's ClientSize does not overwrite the
            // size loaded here.
            LoadPreferences();

		}
        #endregion    

        private void SavePreferences()
        {
            if (this.ctrlForecasting1 != null)
            {
                // Starts from the control's own preferences, so a single saved list holds both the
                // control's settings and the form geometry.
                _preferences = ctrlForecasting1.GetCurrentPreferences();
                if (_preferences == null)
                {
                    _preferences = new ScanPreferencesList();
                    _preferences.ScanPreferencesEnum = ScanPreferencesEnum.FORECASTING;
                }

                // A maximized or minimized form saves its normal bounds.
                System.Drawing.Rectangle oBounds = this.WindowState == FormWindowState.Normal ? this.Bounds : this.RestoreBounds;

                // Example: a maximized form whose normal bounds are 800 by 600 at (100, 50) saves
                // Height 600, Width 800, Maximized True, Left 100 and Top 50.
                ScanPreferences oFormHeightPref = new ScanPreferences();
                oFormHeightPref.Name = PREF_FORM_HEIGHT;
                oFormHeightPref.Value = oBounds.Height.ToString();
                _preferences.Add(oFormHeightPref);

                ScanPreferences oFormWidthPref = new ScanPreferences();
                oFormWidthPref.Name = PREF_FORM_WIDTH;
                oFormWidthPref.Value = oBounds.Width.ToString();
                _preferences.Add(oFormWidthPref);

                ScanPreferences oFormMaximizedPref = new ScanPreferences();
                oFormMaximizedPref.Name = PREF_FORM_MAXIMIZED;
                // Stored as the text True or False, which Convert.ToBoolean reads back when
                // loading.
                oFormMaximizedPref.Value = (this.WindowState == FormWindowState.Maximized).ToString();
                _preferences.Add(oFormMaximizedPref);

                ScanPreferences oFormLeftPref = new ScanPreferences();
                oFormLeftPref.Name = PREF_FORM_LEFT;
                oFormLeftPref.Value = oBounds.Left.ToString();
                _preferences.Add(oFormLeftPref);

                ScanPreferences oFormTopPref = new ScanPreferences();
                oFormTopPref.Name  = PREF_FORM_TOP;
                oFormTopPref.Value = oBounds.Top.ToString();
                _preferences.Add(oFormTopPref);

                if (m_oDA != null)
                {
                    m_oDA.SavePreferencesScanning(_preferences);
                }
            }
        }

        protected void LoadPreferences()
        {
            if (m_oDA != null)
            {
                _preferences = m_oDA.LoadPreferencesScanning(ScanPreferencesEnum.FORECASTING);
            }

            // The ScanPreferencesEnum check ignores a list saved for another screen; an empty or
            // missing list leaves the designer's size and the default start position.
            if (_preferences != null && 
                _preferences.Count > 0 && 
                _preferences.ScanPreferencesEnum == ScanPreferencesEnum.FORECASTING)
            {
                foreach (ScanPreferences pref in _preferences)
                {
                    switch (pref.Name)
                    {
                        case PREF_FORM_HEIGHT:
                            this.Height = Convert.ToInt32(pref.Value);
                            break;
                        case PREF_FORM_WIDTH:
                            this.Width = Convert.ToInt32(pref.Value);
                            break;
                        case PREF_FORM_MAXIMIZED:
                            // Only True changes the window state; False leaves it as the designer
                            // set it.
                            if (Convert.ToBoolean(pref.Value))
                            {
                                this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
                            }
                            break;
                        case PREF_FORM_LEFT:
                            // Without a Manual start position, the form would place itself by its
                            // default rule when shown and ignore the Left and Top set here.
                            this.StartPosition = FormStartPosition.Manual;
                            this.Left = Convert.ToInt32(pref.Value);
                            break;
                        case PREF_FORM_TOP:
                            this.StartPosition = FormStartPosition.Manual;
                            this.Top = Convert.ToInt32(pref.Value);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Initialize the forecasting control with the given parts and end date.
        /// </summary>
        public void PopulateControlData(List<InventoryItem> PartCodeList, DateTime ToDate)
        {
            try
            {
                if (m_oDA != null)
                {
                    // _preferences is passed as loaded and may be null if nothing was found.
                    ctrlForecasting1.Initialize(PartCodeList, m_oDA, m_alBranchIDs, _preferences, ToDate);
                }
            }
            catch(Exception ex)
            {
                // Any exception from the control's initialization is shown in an error dialog
                // instead of propagating, so the form stays open.
                Errorhandler.ErrorHandler log = new Errorhandler.ErrorHandler(ex);
                log.ShowDialog();
                log.Dispose();
            }
        }

        private void FormForecasting_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Runs on FormClosing, while the control and the form bounds can still be read.
            SavePreferences();
        }
    }
}
