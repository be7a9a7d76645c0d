/*
 * Edits the preference or global-change definitions stored as XML in one Configurators row, shown
 * as groups of headers with one tab per group. Initialize reads the XML, builds the group list and
 * the tabs, and points m_alHeaders at the first group's header list. The header buttons then edit,
 * in place, whichever list the selected tab points to. Tabs and m_oGroups are kept in the same
 * order, so a tab's index doubles as its group's index. Save serializes the groups through GetXml
 * to the data-access layer. After the raw XML editor returns OK, everything is reloaded from the
 * database through Initialize.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Text;
using TormeVex;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ProductToolsBusinessLogic;
using System.Data.SqlClient;
using WeltaRiaEditor.ProductGroups;
using ZALDETIA.ZalnoTix;

namespace WeltaRiaEditor
{
    public partial class frmPreferences : Form
    {
        /// <summary>
        /// Key of the single Configurators row whose XML this form loads; both modes read from this
        /// same row.
        /// </summary>
        System.Guid ConfiguratorID = new Guid("201891C3-47B7-4B32-926F-68FA57E4834F");

        /// <summary>
        /// Header list of the currently selected group. It is the same object as that group's
        /// Headers, so adding or removing items here changes the group that GetXml writes. If no
        /// groups load, it stays a fresh list that belongs to no group.
        /// </summary>
        clsPrefHeaderList m_alHeaders;
        /// <summary>
        /// One entry per tab, in tab order; tcGroups.SelectedIndex is used directly as an index
        /// into this list.
        /// </summary>
        PreferenceGroupList m_oGroups;

        string m_sCurrentGroupName = "";
        /// <summary>
        /// True for preferences, false for global changes; chooses the database column, the XML
        /// root element, the title suffix and the save method.
        /// </summary>
        bool m_bPreferences;
        bool m_bFilterVisible;

        private bool m_UseProductGroupDates;
        private bool m_UseGroups;
        private bool m_AllBrandsAllowed = true;

        private EditorAppObject m_oAO;

        public frmPreferences(bool UsingPreferences, EditorAppObject AppObject, bool allBrandsAllowed)
        {
            InitializeComponent();
            m_oAO = AppObject;
            m_AllBrandsAllowed = allBrandsAllowed;
            m_UseProductGroupDates = m_oAO.Config.UseProductGroupDates;

            m_bPreferences = UsingPreferences;
            m_UseGroups = m_oAO.Config.UsePreferenceGroups;

            // With groups off, the tab strip is collapsed to zero height, but groups are still
            // loaded and GetXml writes only the first group's headers.
            if (!m_UseGroups)
            {
                tcGroups.Height = 0;
            }

            m_bFilterVisible = m_oAO.Config.PreferencesFilterVisible;

            Initialize();

            if (m_bPreferences)
            {
                // Appends to the caption that InitializeComponent applied from resources.
                this.Text = this.Text + "Preferences";
            }
            else
            {
                this.Text = this.Text + "Global Changes";
            }

            butFilter.Visible = m_bFilterVisible;
        }

        private void Initialize()
        {
            m_alHeaders = new clsPrefHeaderList();
            m_oGroups = new PreferenceGroupList();

            string sXML = string.Empty;
            using (SqlConnection oCon = m_oAO.GetOpenCPConnection())
            {
                // Because of select *, the ordinals 7 and 8 used below depend on the table's
                // column order.
                string sSql = "select * from Configurators where ConfiguratorID = @ConfiguratorID";
                using (SqlCommand oCmd = new SqlCommand(sSql, oCon))
                {
                    oCmd.CommandType = System.Data.CommandType.Text;
                    oCmd.Parameters.AddWithValue("@ConfiguratorID", ConfiguratorID);
                    using (SqlDataReader oReader = oCmd.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            // Column 7 holds the preferences XML and column 8 the global-change
                            // XML. A NULL in the column for the current mode, or a missing row,
                            // leaves sXML empty.
                            if ((!(oReader.IsDBNull(7)) && m_bPreferences) || (!(oReader.IsDBNull(8)) && (!m_bPreferences)))
                            {
                                if (m_bPreferences)
                                {
                                    sXML = oReader.GetString(7);
                                }
                                else
                                {
                                    sXML = oReader.GetString(8);
                                }
                            }
                        }

                        oReader.Close();
                    }
                }
            }

            // Parses whatever was read into groups, including the empty string when nothing was
            // found.
            m_oGroups = PreferenceGroupHelper.LoadAllDataFromXml(sXML, System.Guid.Empty, null, null, null, System.Guid.Empty, m_oAO.Config.UseProductGroupDates);
            // When no groups come back, m_alHeaders stays the new empty list created above.
            if (m_oGroups.Count > 0)
            {
                m_alHeaders = m_oGroups[0].Headers;
                m_sCurrentGroupName = m_oGroups[0].GroupName;
            }

            RefreshHeaders();

            // Any exception while clearing the tabs is ignored; the loop below rebuilds one tab
            // per group in list order.
            try
            {
                tcGroups.TabPages.Clear();
            }
            catch
            {
            }
            for (int cnt = 0; cnt < m_oGroups.Count; cnt++)
            {
                string name = m_oGroups[cnt].GroupName;
                // A group with an empty name gets the caption Default, so a tab's text can differ
                // from its GroupName.
                if (name.Length == 0)
                {
                    name = "Default";
                }
                tcGroups.TabPages.Add(name);
            }
        }

        private void RefreshHeaders()
        {
            // Rebuilds the list from scratch, which drops the selection; callers that need the
            // selection restore SelectedIndex afterwards.
            lstHeaders.Items.Clear();
            foreach (clsPrefHeader pre in m_alHeaders)
            {
                lstHeaders.Items.Add(pre);
            }

            // Delete and Questions act on a selected header, so they are disabled while the list
            // is empty.
            if (m_alHeaders.Count == 0)
            {
                butDelete.Enabled = false;
                butQuestions.Enabled = false;
            }
            else
            {
                butDelete.Enabled = true;
                butQuestions.Enabled = true;
            }
        }

        private string GetXml()
        {
            MemoryStream oStream = new MemoryStream();
            // UTF8Encoding(false) writes no byte-order mark, so the decoded string below starts
            // directly with the root element.
            XmlTextWriter oWriter = new XmlTextWriter(oStream, new UTF8Encoding(false));

            if (m_bPreferences)
            {
                oWriter.WriteStartElement("Preferences");
            }
            else
            {
                oWriter.WriteStartElement("GlobalChange");
            }

            // Without groups, only the first group's headers are written under the root, with no
            // group wrapper.
            if (!m_UseGroups)
            {
                m_oGroups[0].Headers.WriteXML(oWriter);
            }
            else
            {
                m_oGroups.WriteXML(oWriter);
            }

            oWriter.WriteEndElement();
            oWriter.Flush();

            // The writer was only flushed, so the stream is rewound and its whole content read
            // back as UTF-8 text.
            oStream.Seek(0, SeekOrigin.Begin);
            byte[] arBytes = new byte[oStream.Length];
            oStream.Read(arBytes, 0, (int)oStream.Length);
            string sResult = System.Text.Encoding.UTF8.GetString(arBytes);
            oStream.Close();

            return (sResult);

        }

        private void butSave_Click(object sender, EventArgs e)
        {
            string xml = GetXml();
            bool success;

            // The form stays open after saving; a false result only shows an error.
            if (m_bPreferences)
            {
                success = m_oAO.DataAccess.UpdatePreferences(xml, -1);
            }
            else
            {
                success = m_oAO.DataAccess.UpdateGlobalChanges(xml, -1);
            }

            if (!success)
            {
                System.Windows.Forms.MessageBox.Show("Unable to update XML.", "Update error");
            }
        }

        private void butCancel_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on a modally shown form closes it; nothing is written back.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        private void lstHeaders_DoubleClick(object sender, EventArgs e)
        {
            if (lstHeaders.SelectedItem != null)
            {
                // Kept because RefreshHeaders below clears the list and its selection.
                int sel = lstHeaders.SelectedIndex;

                clsPrefHeader header = (clsPrefHeader)lstHeaders.SelectedItem;

                frmPrefHeader form = new frmPrefHeader(header, this.m_bPreferences);
                if (form.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // The header object is edited in place; only the name is copied back here,
                    // then the list is redrawn so its text updates.
                    header.Name = form.TxtName;
                    RefreshHeaders();
                    lstHeaders.SelectedIndex = sel;
                }
            }
        }

        private void butQuestions_Click(object sender, EventArgs e)
        {
            if (lstHeaders.SelectedItem != null)
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                clsPrefHeader header = (clsPrefHeader)lstHeaders.SelectedItem;
                // Brand 0 means no brand. The first tab (index 0) never supplies a brand, even if
                // its group has one.
                int brandID = 0;
                if (m_oGroups.Count > 0 && tcGroups.SelectedIndex > 0)
                {
                    brandID = m_oGroups[tcGroups.SelectedIndex].BrandID;
                }

                // The brand check applies only when brands are enabled and the group names a brand
                // that m_oAO.Brands cannot find.
                if (m_oAO.Config.EnableBrands && brandID > 0 && m_oAO.Brands.Find(brandID) == null)
                {
                    // The wait cursor is reset before either the message box or the questions
                    // dialog is shown.
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                    System.Windows.Forms.MessageBox.Show("The questions can not be loaded because the brand associated with this group is not currently available.", "Invalid Brand");
                }
                else
                {
                    frmPrefQuestions frm = new frmPrefQuestions(m_bPreferences, m_oAO, header, brandID);
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                    if (frm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        // Questions are replaced only when the dialog returns OK.
                        header.Questions = frm.Questions;
                    }
                }
            }
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            clsPrefHeader header = new clsPrefHeader();

            frmPrefHeader form = new frmPrefHeader(header, this.m_bPreferences);
            if (form.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                header.Name = form.TxtName;
                // Adds to the selected group's header list, since m_alHeaders is that group's
                // Headers.
                m_alHeaders.Add(header);
                RefreshHeaders();
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            if (lstHeaders.SelectedItem == null)
                return;

            clsPrefHeader header = (clsPrefHeader)lstHeaders.SelectedItem;

            if (System.Windows.Forms.MessageBox.Show("Are you sure you want to remove " + header.Name + "?",
                                                        "Confirm delete", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
            {
                m_alHeaders.Remove(header);
                RefreshHeaders();
            }
        }

        private void buttonEdit_Click(object sender, EventArgs e)
        {
            string xml = GetXml();

            // The editor starts from the current in-memory state, including unsaved edits.
            frmXmlEditor oEditor = new frmXmlEditor(m_oAO, xml, m_bPreferences, m_AllBrandsAllowed);
            oEditor.ShowDialog(this);

            if (oEditor.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                xml = oEditor.XML;
                // Initialize reloads from the database, not from the returned text, so unsaved
                // edits in this form are discarded and the first group's headers are shown again.
                Initialize();
            }
        }
        
        private void butFilter_Click(object sender, EventArgs e)
        {
            if (m_alHeaders != null)
            {
                // The filter dialog works only on the current group's header list.
                FormPrefFilter oFilterSettings = new FormPrefFilter(m_alHeaders);
                oFilterSettings.ShowDialog(this);
            }
        }

        private void tcGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            SelectTab(tcGroups.SelectedIndex);
        }

        private void SelectTab(int index)
        {
            // Relies on tabs and m_oGroups sharing positions, so the tab index picks the matching
            // group.
            m_alHeaders = m_oGroups[index].Headers;
            m_sCurrentGroupName = m_oGroups[index].GroupName;
            RefreshHeaders();
        }

        private void tcGroups_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                // The first tab cannot be deleted or renamed. The check uses the selected tab, not
                // the tab under the pointer.
                deleteTabToolStripMenuItem.Enabled = (tcGroups.SelectedTab != tcGroups.TabPages[0]);
                changeNameToolStripMenuItem.Enabled = deleteTabToolStripMenuItem.Enabled;
                contextStripTabs.Show(tcGroups, e.Location);
            }
        }

        private void addTabToolStripMenuItem_Click(object sender, EventArgs e)
        {
            PreferenceGroup group = new PreferenceGroup();
            // For example, with three tabs the proposed name is Group3.
            group.GroupName = "Group" + tcGroups.TabCount;
            frmPrefNameChange frm = new frmPrefNameChange(group, m_oAO);
            frm.ShowDialog(this);
            // Read from the dialog's group after it closes, since the dialog may change the name.
            string sName = frm.PrefGroup.GroupName;
            if (frm.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                // TabIndex cannot be negative, so -1 excludes no tab and every existing caption is
                // compared.
                if (FindDuplicateName(sName, -1))
                {
                    MessageBox.Show(sName + " is already used", "Duplicate found");
                    return;
                }

                // Tab and group are appended together so that their positions stay aligned.
                tcGroups.TabPages.Add(sName);
                m_oGroups.Add(group);
            }
        }

        private void deleteTabToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (tcGroups.SelectedTab != tcGroups.TabPages[0])
            {
                if (MessageBox.Show("Are you sure you want to delete tab " + tcGroups.SelectedTab.Text + "?", "Verify Deletion",
                                    MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                {
                    // Group and tab are removed at the same index, then the view falls back to the
                    // first group.
                    m_oGroups.Remove(m_oGroups[tcGroups.SelectedIndex]);
                    tcGroups.TabPages.Remove(tcGroups.SelectedTab);
                    SelectTab(0);
                }
            }
        }

        private void changeNameToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (tcGroups.SelectedTab != tcGroups.TabPages[0])
            {
                frmPrefNameChange frmName = new frmPrefNameChange(m_oGroups[tcGroups.SelectedIndex], m_oAO);
                frmName.ShowDialog(this);
                if (frmName.DialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    // Leaves out of the duplicate check the page whose TabIndex equals the
                    // selected tab's TabIndex.
                    if (FindDuplicateName(frmName.PrefGroup.GroupName, tcGroups.SelectedTab.TabIndex))
                    {
                        MessageBox.Show(frmName.PrefGroup.GroupName + " is already used", "Duplicate found");
                        return;
                    }
                    else
                    {
                        tcGroups.SelectedTab.Text = frmName.PrefGroup.GroupName;
                        // Replaces the list entry with the dialog's group, so the tab at this
                        // index keeps mapping to it.
                        m_oGroups[tcGroups.SelectedIndex] = frmName.PrefGroup;
                    }
                }
            }
        }

        private bool FindDuplicateName(string Name, int iCurrentIndex)
        {
            // Compares against tab captions, not GroupName, with case-sensitive ordinal equality.
            // For example, Group1 and group1 count as different, and a new group named Default
            // clashes with an unnamed group's caption.
            foreach (TabPage page in tcGroups.TabPages)
            {
                if (page.TabIndex != iCurrentIndex && page.Text == Name)
                {
                    return true;
                }
            }

            return false;
        }
    }
}
