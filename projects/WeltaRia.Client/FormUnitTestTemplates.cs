/*
 * Lists unit test templates from a remote data store in a read-only grid and lets the user add,
 * edit, deactivate, import them from XML and export them to XML. Add, edit and import all end in
 * AddEditTemplate, which shows the edit dialog, saves the options object it was given and reloads
 * the grid through RefreshTemplates. GetSelectedOption rebuilds a UnitTestOptions from the
 * selected bound row, first from a compressed serialized copy when the schema allows it, then from
 * the row's own columns. When the tools config locks users down and not all brands are allowed,
 * the list is filtered and new, edited or imported templates are tied to the current user.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.IO.Compression;
using System.Xml;

using ZALDETIA.ApplicationObject;
using WeltaRia.ProgrammingPoints;
using System.Drawing;
using TormeVex.NameValue;
using WeltaRia.Properties;

namespace WeltaRia
{
    public partial class FormUnitTestTemplates : Form
    {
        /// <summary>
        /// Table bound as the grid's DataSource; replaced with a fresh table on each refresh.
        /// </summary>
        private DataTable m_oTemplates;
        private IUnitTestDataAccess m_oDA;
        private PKToolsConfig m_oToolsConfig;
        private clsApplicationObject m_oAppObject;
        private AProgrammingPoints m_programmingPoints;
        /// <summary>
        /// The lockdown rules apply only when the config lockdown flag is true and this is false.
        /// </summary>
        private bool m_bAllBrandsAllowed = true;

        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/The_Tools_Menu/PK_Testing.htm";


        /// <summary>
        /// The data access object is initialized before RefreshTemplates because the refresh
        /// queries it at once.
        /// </summary>
        public FormUnitTestTemplates(clsApplicationObject appObject, bool allBrandsAllowed, AProgrammingPoints programmingPoints,PKToolsConfig toolsConfig)
        {
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            m_oToolsConfig = toolsConfig;
            m_oAppObject = appObject;
            m_programmingPoints = programmingPoints;
            m_bAllBrandsAllowed = allBrandsAllowed;

            m_oDA = new UnitTestRemoteDataAccess();
            m_oDA.Initialize(m_oToolsConfig.ParadigmPlusConnectionString);

            // Must be off before binding so the grid shows only the designer columns, matched by
            // DataPropertyName.
            dgvTemplates.AutoGenerateColumns = false;
            RefreshTemplates();

            using (Graphics g = CreateGraphics())
            {
                // Scales the 96-DPI design sizes to the screen, for example at 144 DPI the header
                // becomes 23 * 144 / 96 = 34.5, which Convert.ToInt32 rounds to the even 34, and
                // widths 100 and 250 become 150 and 375.
                dgvTemplates.ColumnHeadersHeight = Convert.ToInt32((23f * g.DpiY / 96f));

                colUnitTestTemplateID.Width = Convert.ToInt32((100f * g.DpiX / 96f));
                colName.Width = Convert.ToInt32((250f * g.DpiX / 96f));
                colActive.Width = Convert.ToInt32((100f * g.DpiX / 96f));
            }
        }


        private void RefreshTemplates()
        {
            bool bLimitToLockedInBrand = false;

            dgvTemplates.SuspendLayout();
            if (m_oToolsConfig.LockDownUserInTestHarness && !m_bAllBrandsAllowed)
            {
                bLimitToLockedInBrand = true;
            }
            // The Show inactive toggle decides whether deactivated templates are returned.
            m_oTemplates = m_oDA.GetAllUnitTestTemplates(tsbtnShowInactive.Checked, bLimitToLockedInBrand,
                m_oAppObject.DataAccess.UserID);
            dgvTemplates.DataSource = m_oTemplates;
            dgvTemplates.ResumeLayout();
        }

        /// <summary>
        /// The dialog works on the same instance that is then saved, so edits must be made on
        /// oOption itself; on Cancel nothing is saved and the grid is not reloaded.
        /// </summary>
        private void AddEditTemplate(UnitTestOptions oOption)
        {
            using (FormAddEditUnitTestTemplate oDlg = new FormAddEditUnitTestTemplate(oOption, m_oAppObject, (int)m_oDA.DBSchemaVersion >= 46, m_bAllBrandsAllowed, m_oToolsConfig))
            {
                oDlg.Icon = this.Icon;
                if (oDlg.ShowDialog() == DialogResult.OK)
                {
                    m_oDA.SaveUnitTestTemplate(oOption);
                    RefreshTemplates();
                }
            }
        }

        /// <summary>
        /// Returns null unless exactly one row is selected.
        /// </summary>
        private UnitTestOptions GetSelectedOption()
        {
            if ((dgvTemplates.SelectedRows != null) && (dgvTemplates.SelectedRows.Count == 1))
            {
                DataRowView oRowView = (DataRowView)(dgvTemplates.SelectedRows[0].DataBoundItem);

                UnitTestOptions oOption = new UnitTestOptions();

                //If applicable, load all the options from a serialized version.
                if ((int)m_oDA.DBSchemaVersion >= 46)
                {
                    // Any failure here, such as a DBNull blob or bad compressed data, is swallowed
                    // and leaves the options at their defaults before the column values below are
                    // applied.
                    try
                    {
                        StreamReader oReader = new StreamReader(new GZipStream(new MemoryStream((byte[])oRowView.Row["SerializedOptions"]),
                            CompressionMode.Decompress));
                        string sSerializedOptions = oReader.ReadToEnd();
                        oReader.Close();

                        oOption.LoadSerialization(sSerializedOptions);
                    }
                    catch { } //Ignore exceptions here.
                }
                //The UnitTestOptions class should handle this already, but if for some reason we didn't have this data in the 
                //serialized options (which should never happen, but may for records we have already in the system), override 
                //the value with anything we got from the database.
                oOption.BomGeneration = (bool)oRowView.Row["BomGeneration"];
                oOption.CallSizeVsLimitationRange = (bool)oRowView.Row["CallSizeVsLimitationRange"];
                oOption.CheckStandards = (bool)oRowView.Row["CheckStandards"];
                // A DBNull ClientID leaves whatever the serialized copy set; UserID below works
                // the same way.
                if (oRowView.Row["ClientID"] != System.DBNull.Value)
                {
                    oOption.ClientID = (Guid)oRowView.Row["ClientID"];
                }
                oOption.LeadtimeCalculations = (bool)oRowView.Row["LeadtimeCalculations"];
                oOption.Name = oRowView.Row["Name"].ToString();
                oOption.NumberOfConfigurations = Convert.ToInt32(oRowView.Row["NumberOfConfigurations"].ToString());
                oOption.ShowHardLimitations = (bool)oRowView.Row["ShowHardLimitations"];
                oOption.ShowSoftLimitations = (bool)oRowView.Row["ShowSoftLimitations"];
                oOption.UnitTestTemplateID = Convert.ToInt32(oRowView.Row["UnitTestTemplateID"].ToString());
                oOption.UnitVisibleOnTreeOnly = (bool)oRowView.Row["UnitVisibleOnTreeOnly"];
                if (oRowView.Row["UserID"] != System.DBNull.Value)
                {
                    oOption.UserID = (Guid)oRowView.Row["UserID"];
                }
                oOption.Active = (bool)oRowView.Row["Active"];

                // Unlike ClientID, a DBNull here clears the value to null even if the serialized
                // copy held one; the three email fields below behave the same.
                if (oRowView.Row["AutomatedTestingReportID"] != System.DBNull.Value)
                {
                    oOption.AutomatedTestingReportID = (int)oRowView.Row["AutomatedTestingReportID"];
                }
                else
                {
                    oOption.AutomatedTestingReportID = null;
                }

                if (oRowView.Row["AutomatedTestingReportEmailRecipients"] != System.DBNull.Value)
                {
                    oOption.AutomatedTestingReportEmailRecipients = (string)oRowView.Row["AutomatedTestingReportEmailRecipients"];
                }
                else
                {
                    oOption.AutomatedTestingReportEmailRecipients = null;
                }

                if (oRowView.Row["AutomatedTestingReportFromEmailAddress"] != System.DBNull.Value)
                {
                    oOption.AutomatedTestingReportFromEmailAddress = (string)oRowView.Row["AutomatedTestingReportFromEmailAddress"];
                }
                else
                {
                    oOption.AutomatedTestingReportFromEmailAddress = null;
                }

                if (oRowView.Row["AutomatedTestingReportEmailSubject"] != System.DBNull.Value)
                {
                    oOption.AutomatedTestingReportEmailSubject = (string)oRowView.Row["AutomatedTestingReportEmailSubject"];
                }
                else
                {
                    oOption.AutomatedTestingReportEmailSubject = null;
                }

                // Conformance rules are not in the row, so each call makes a separate data access
                // request by template ID.
                oOption.ConformanceRules = m_oDA.GetPKConformanceRulesForUnitTestTemplate(oOption.UnitTestTemplateID);

                return oOption;
            }
            return null;
        }

        /// <summary>
        /// Does nothing when GetSelectedOption returns null; under lockdown the template is
        /// reassigned to the current user before the dialog opens.
        /// </summary>
        private void EditSelectedRow()
        {
            UnitTestOptions oOption = GetSelectedOption();
            if (oOption != null)
            {
                if (m_oToolsConfig.LockDownUserInTestHarness && !m_bAllBrandsAllowed)
                {
                    oOption.UserID = m_oAppObject.DataAccess.UserID;
                }
                AddEditTemplate(oOption);
            }
        }

        private void tsbtnRefresh_Click(object sender, EventArgs e)
        {
            RefreshTemplates();
        }

        private void tsbtnAdd_Click(object sender, EventArgs e)
        {
            UnitTestOptions oOption = new UnitTestOptions();

            if (m_oToolsConfig.LockDownUserInTestHarness && !m_bAllBrandsAllowed)
            {
                oOption.UserID = m_oAppObject.DataAccess.UserID;
            }

            AddEditTemplate(oOption);
        }

        private void tsbtnEdit_Click(object sender, EventArgs e)
        {
            EditSelectedRow();
        }

        /// <summary>
        /// Only deactivates the template, so after the refresh it stays listed if Show inactive is
        /// checked.
        /// </summary>
        private void tsbtnDelete_Click(object sender, EventArgs e)
        {
            if ((dgvTemplates.SelectedRows != null) && (dgvTemplates.SelectedRows.Count == 1))
            {
                DataRowView oRowView = (DataRowView)(dgvTemplates.SelectedRows[0].DataBoundItem);
                int iTemplateID = Convert.ToInt32(oRowView.Row["UnitTestTemplateID"].ToString());
                m_oDA.DeactivateUnitTestTemplate(iTemplateID);
                RefreshTemplates();
            }
        }

        private void tsbtnImport_Click(object sender, EventArgs e)
        {
            string sFileName = "";
            OpenFileDialog oDlg = new OpenFileDialog();
            oDlg.Filter = "XML Files (*.xml)|*.xml";
            oDlg.Title = "Select Template to Import";
            oDlg.Multiselect = false;
            if (oDlg.ShowDialog() == DialogResult.OK)
            {
                sFileName = oDlg.FileName;
                XmlDocument oDoc = new XmlDocument();
                // With no resolver the document cannot fetch external DTDs or entities while
                // loading.
                oDoc.XmlResolver = null;
                oDoc.Load(sFileName);
                // The loaded document is written back out to a string because LoadSerialization
                // takes XML text.
                StringWriter oWriter = new StringWriter();
                XmlTextWriter oXTW = new XmlTextWriter(oWriter);
                oDoc.WriteTo(oXTW);
                UnitTestOptions oOption = new UnitTestOptions();
                oOption.LoadSerialization(oWriter.ToString());
                // Under lockdown the imported template is taken over by the current user, and a
                // quote is preloaded for that user.
                if (m_oToolsConfig.LockDownUserInTestHarness && !m_bAllBrandsAllowed)
                {
                    oOption.UserID = m_oAppObject.User.UserID;

                    NameGUID oClient = new NameGUID();
                    oClient.ID = Guid.Empty;

                    // The imported ClientID is used for the quote only if it is among the user's
                    // clients; otherwise Guid.Empty is passed, for example a file from another
                    // user's client gives an empty client while oOption.ClientID itself is left as
                    // imported.
                    foreach (object objClient in m_oAppObject.DataAccess.GetClientsForUser(oOption.UserID, m_oAppObject.User.Manufacturer, false))
                    {
                        if (oOption.ClientID == ((NameGUID)objClient).ID)
                        {
                            oClient.ID = oOption.ClientID;
                        }
                    }

                    if (oOption.UserClientQuote == null)
                    {
                        oOption.UserClientQuote = new PreloadedUserClientQuote();
                    }
                    // The quote is loaded with today's date.
                    oOption.UserClientQuote.Load(
                        m_oToolsConfig,
                        m_oAppObject,
                        null,
                        m_oAppObject.User,
                        oClient.ID,
                        null,
                        DateTime.Today,
                        null,
                        m_programmingPoints);

                    oOption.UserName = m_oAppObject.User.UserName;

                }

                // The imported template is not saved unless the user confirms the edit dialog.
                AddEditTemplate(oOption);
            }
            oDlg.Dispose();
            oDlg = null;
        }

        /// <summary>
        /// Nothing happens unless exactly one row is selected; the file gets the plain serialized
        /// XML, not the compressed form stored in the database.
        /// </summary>
        private void tsbtnExport_Click(object sender, EventArgs e)
        {
            UnitTestOptions oOption = GetSelectedOption();
            if (oOption != null)
            {
                SaveFileDialog oDlg = new SaveFileDialog();
                oDlg.Filter = "XML Files (*.xml)|*.xml";
                oDlg.Title = "Save Template";
                if (oDlg.ShowDialog() == DialogResult.OK)
                {
                    string sXML = oOption.GetSerialization();
                    using (StreamWriter oSW = new StreamWriter(oDlg.FileName))
                    {
                        oSW.Write(sXML);
                    }
                }
                oDlg.Dispose();
                oDlg = null;
            }
        }

        /// <summary>
        /// CheckOnClick toggles Checked before Click is raised, so the refresh already sees the new
        /// state.
        /// </summary>
        private void tsbtnShowInactive_Click(object sender, EventArgs e)
        {
            RefreshTemplates();
        }

        /// <summary>
        /// Edits the current selection, whichever cell was double-clicked.
        /// </summary>
        private void dgvTemplates_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            EditSelectedRow();
        }
    }
}
