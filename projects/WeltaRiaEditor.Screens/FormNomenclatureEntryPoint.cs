/*
 * Drives a Windows Forms screen for browsing nomenclature versions and opening the dialogs that
 * create, map, export, import, back up and restore them. The version combo box is the hub:
 * LoadVersionList fills it from the data layer, and each selection parses the leading ID out of
 * the item text into m_nCurrentVersionID and calls LoadVersionInfo to show that version's details
 * and question-and-answer tree. Export writes the current version to an XML file, and import reads
 * the same layout back element by element. After checking for a clashing version backend name,
 * SaveNomenclatureVersion writes the nomenclature, the version and the answer rules in that order
 * and makes the saved version current. Which buttons are enabled depends on whether the current
 * brand defines nomenclature and whether any versions exist.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.EDMLCore;

namespace WeltaRiaEditor
{
    public partial class FormNomenclatureEntryPoint : Form
    {
        /// <summary>
        /// Application object that supplies data access, change control, brands and the icon; every
        /// handler reads it, and only the icon assignment in the constructor checks it for null.
        /// </summary>
        private EditorAppObject m_oAO;
        /// <summary>
        /// ID of the version shown in the details panel, where 0 means none has been chosen yet. It
        /// is set from the combo selection and by a successful save, and LoadVersionList uses it to
        /// reselect the same version after refilling the list.
        /// </summary>
        private int m_nCurrentVersionID;
        /// <summary>
        /// Used both when writing EffectiveFrom on export and when parsing it back on import, so
        /// the two stay in step; changing it also changes which existing export files will parse.
        /// </summary>
        private const string VERSION_EFFECTIVE_DATE_FORMAT = "yyyy-MM-dd hh:mm:ss";
        /// <summary>
        /// Questions with this backend name are left out of exported XML, so importing that file
        /// never recreates them.
        /// </summary>
        private const string FEATURE_SEARCH_BACKEND_NAME = "FeatureSearch_StdPK";

        public FormNomenclatureEntryPoint(EditorAppObject ao)
        {
            InitializeComponent();
            m_oAO = ao;
            // The icon is replaced only when the application object supplies one; otherwise the
            // designer's icon stays.
            if (m_oAO != null && m_oAO.AppIcon != null)
                this.Icon = m_oAO.AppIcon;
        }
        private void FormNomenclatureEntryPoint_Load(object sender, EventArgs e)
        {
            // The value labels are cleared first so nothing stale shows if the version list turns
            // out empty and no selection event fills them.
            lblNomenclatureNameValue.Text = string.Empty;
            lblVersionIDValue.Text = string.Empty;
            lblBackendNameValue.Text = string.Empty;
            lblDisplayNameValue.Text = string.Empty;
            lblEffectiveDateValue.Text = string.Empty;
            lblRoleValue.Text = string.Empty;

            // Resetting to 0 makes LoadVersionList select the first item rather than search for a
            // specific ID.
            m_nCurrentVersionID = 0;
            // The list is filled before the brand checks below, so the enable and disable calls
            // there override what LoadVersionList set.
            this.LoadVersionList();

            // With a brand that defines nomenclature, mapping and import are locked, and creating
            // versions or nomenclatures also requires at least one role from
            // FormNomenclatureCreate.GetAllowedRoles.
            if (this.m_oAO.CurrentBrand != null && this.m_oAO.CurrentBrand.DefinesNomenclature)
            {
                this.grpMapping.Enabled = false;
                this.btnImport.Enabled = false;

                var isAnyRoleAllowed = FormNomenclatureCreate.GetAllowedRoles(m_oAO).Any();
                if (!isAnyRoleAllowed)
                {
                    this.btnCreateVersion.Enabled = false;
                    this.btnCreateNomenclature.Enabled = false;
                }
            }
            else
            {
                // With no brand, or one that does not define nomenclature, export, creation and
                // product tree mapping are all disabled.
                this.btnExport.Enabled = false;
                this.btnCreateVersion.Enabled = false;
                this.btnCreateNomenclature.Enabled = false;
                this.btnMapProductTree.Enabled = false;
            }
        }
        private void LoadVersionList()
        {
            // Clearing and then re-adding makes the list reflect the data layer after creates,
            // imports and restores.
            cboVersion.Items.Clear();
            // Each entry is expected to start with the numeric version ID followed by a hyphen,
            // which the selection code parses.
            List<string> lstVersions = m_oAO.DataAccess.LoadAllNomenclatureVersions();
            cboVersion.Items.AddRange(lstVersions.ToArray());

            // With no remembered ID the first entry is picked; setting SelectedIndex raises
            // SelectedIndexChanged, which loads that version's details.
            if (m_nCurrentVersionID == 0)
            {
                if (cboVersion.Items.Count > 0)
                    cboVersion.SelectedIndex = 0;
            }
            else
            {
                // Otherwise the code selects the entry whose prefix before the first hyphen parses
                // to the remembered ID; for the item text '12-Name', Substring(0, 2) gives '12',
                // which matches an m_nCurrentVersionID of 12.
                foreach (string strTemp in cboVersion.Items)
                {
                    if (int.Parse(strTemp.Substring(0, strTemp.IndexOf("-"))) == m_nCurrentVersionID)
                    {
                        cboVersion.SelectedItem = strTemp;
                        break;
                    }
                }
            }

            // An empty list disables every action that needs a selected version.
            if (cboVersion.Items.Count == 0)
            {
                btnExport.Enabled = false;
                btnMappingRules.Enabled = false;
                btnWindowSets.Enabled = false;
                this.btnMapProductTree.Enabled = false;
            }
            else
            {
                //If no brand selected, allow multiple actions.
                if (this.m_oAO.CurrentBrand != null && m_oAO.CurrentBrand.DefinesNomenclature)
                {
                    // Only export is switched back on for a brand that defines nomenclature; the
                    // mapping buttons stay untouched here, and Load disables their whole group.
                    btnExport.Enabled = true;
                }
                else
                {
                    // For no brand, or one that does not define nomenclature, the mapping and
                    // window-set buttons are re-enabled, undoing an earlier empty-list disable.
                    btnMappingRules.Enabled = true;
                    btnWindowSets.Enabled = true;
                }
            }
        }
        private void btnWindowSets_Click(object sender, EventArgs e)
        {
            // The dialog receives the full item text of the selection, not the parsed ID.
            using (FormNomenclatureToWindowSets frmNTWS = new FormNomenclatureToWindowSets(m_oAO, cboVersion.SelectedItem as string))
            {
                frmNTWS.ShowDialog(this);
            }
        }
        private void btnMappingRules_Click(object sender, EventArgs e)
        {
            // The wait cursor covers only the construction of the rules form. It is reset before
            // the modal dialog opens, so the cursor is normal while the user works in it.
            this.Cursor = Cursors.WaitCursor;
            using (FormNomenclatureRules frmNomRules = new FormNomenclatureRules(m_oAO, cboVersion.SelectedItem as string))
            {
                this.Cursor = Cursors.Default;
                frmNomRules.ShowDialog(this);
            }
        }
        private void cboVersion_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The text before the first hyphen is the version ID. This handler is where a user's
            // choice updates m_nCurrentVersionID and refreshes the details.
            string strTemp = cboVersion.SelectedItem.ToString();
            m_nCurrentVersionID = int.Parse(strTemp.Substring(0, strTemp.IndexOf("-")));
            LoadVersionInfo();
        }
        private void LoadVersionInfo()
        {
            // Both the questions and the version record are loaded for m_nCurrentVersionID, so it
            // must be set before this runs.
            FullQuestionList lstQuestions = m_oAO.DataAccess.LoadAllNomenclatureQuestions(m_nCurrentVersionID);
            TreeNode oNode = null;

            // Old nodes are removed first because the tree is rebuilt from scratch for each
            // selection.
            tvVersionQA.Nodes.Clear();

            NomenclatureVersion oVersion = m_oAO.DataAccess.LoadNomenclatureVersion(m_nCurrentVersionID);
            lblNomenclatureNameValue.Text = oVersion.NomenclatureDetails.DisplayName;
            lblVersionIDValue.Text = oVersion.ID.ToString();
            lblBackendNameValue.Text = oVersion.BackendName;
            lblDisplayNameValue.Text = oVersion.DisplayName;
            // Only the date part is shown, while export writes the full timestamp.
            lblEffectiveDateValue.Text = oVersion.EffectiveDate.ToShortDateString();
            // The role enum is shown by its localized name from the Strings resources.
            lblRoleValue.Text = EnumUIStaticLibrary.GetLocalizedName(oVersion.NomenclatureDetails.Role, Strings.ResourceManager);

            // Product tree mapping is offered only for brand-defined nomenclatures whose role is
            // CommonAttributes. Outside such a brand this method leaves the button as Load and
            // LoadVersionList set it.
            if (this.m_oAO.CurrentBrand != null && this.m_oAO.CurrentBrand.DefinesNomenclature)
            {
                if (oVersion.NomenclatureDetails.Role == NomenclatureRoles.CommonAttributes)
                {
                    btnMapProductTree.Enabled = true;
                }
                else
                {
                    btnMapProductTree.Enabled = false;
                }
            }

            // Each question becomes a top-level node, with its answers as children.
            if (lstQuestions.Count > 0)
            {
                foreach (FullQuestion oQuestion in lstQuestions)
                {
                    oNode = tvVersionQA.Nodes.Add(oQuestion.DisplayName);
                    foreach (FullAnswer oAnswer in oQuestion.Answers)
                    {
                        // Answers with blank or whitespace-only display names are skipped, the
                        // same filter that export applies.
                        if (oAnswer.DisplayName.Trim() != string.Empty)
                        {
                            oNode.Nodes.Add(oAnswer.DisplayName);
                        }
                    }
                }
                // After expanding, scrolling to the first node keeps the view at the top of the
                // tree.
                tvVersionQA.ExpandAll();
                tvVersionQA.Nodes[0].EnsureVisible();
            }
            else
            {
                // A placeholder node stands in for an empty question list so the tree never
                // appears blank.
                tvVersionQA.Nodes.Add("No Questions and Answers are defined for this version.");
            }
        }
        private void btnCreateNewVersion_Click(object sender, EventArgs e)
        {
            using (FormNomenclatureVersionCreate frmCreateVersion = new FormNomenclatureVersionCreate(m_oAO))
            {
                frmCreateVersion.ShowDialog(this);
                // A non-zero NewVersionID means the dialog produced a version; with 0 nothing is
                // reloaded.
                if (frmCreateVersion.NewVersionID != 0)
                {   //The user created a version.
                    // LoadVersionList first reselects the previously current version. The loop
                    // below then moves the selection to the new one, which raises
                    // SelectedIndexChanged and shows its details.
                    LoadVersionList();

                    //Look for the item in the list and set the current index
                    foreach (string strTemp in cboVersion.Items)
                    {
                        if (Convert.ToInt32(strTemp.Substring(0, strTemp.IndexOf("-"))) == frmCreateVersion.NewVersionID)
                        {
                            cboVersion.SelectedItem = strTemp;
                            break;
                        }
                    }
                }
            }
        }
        private void btnImport_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog oDialog = new OpenFileDialog())
            {
                oDialog.Title = "Import Nomenclature Version";
                oDialog.Filter = "xml files (*.xml)|*.xml";
                // Only a confirmed dialog starts the import; cancelling does nothing.
                if (oDialog.ShowDialog(this) == DialogResult.OK)
                {
                    ImportNomenclatureVersion(oDialog.FileName);
                }
            }
        }
        private void btnExport_Click(object sender, EventArgs e)
        {
            using (SaveFileDialog oDialog = new SaveFileDialog())
            {
                oDialog.Title = "Export Nomenclature Version";
                oDialog.Filter = "xml files (*.xml)|*.xml";
                // The export always uses m_nCurrentVersionID, the version currently selected in
                // the combo box.
                if (oDialog.ShowDialog(this) == DialogResult.OK)
                {
                    ExportNomenclatureVersion(oDialog.FileName);
                }
            }
        }
        private void ExportNomenclatureVersion(string strFilename)
        {
            // The XML written here has the layout that ImportNomenclatureVersion reads: one
            // Nomenclatures root, one NomenclatureVersion inside it, then NomenclatureQuestion
            // elements that each hold their NomenclatureAnswer children.
            XmlWriter oXMLWriter = XmlWriter.Create(strFilename);
            NomenclatureVersion oVersion;
            FullQuestionList lstQuestions = m_oAO.DataAccess.LoadAllNomenclatureQuestions(m_nCurrentVersionID);
            oVersion = m_oAO.DataAccess.LoadNomenclatureVersion(m_nCurrentVersionID);

            oXMLWriter.WriteStartDocument();
            oXMLWriter.WriteStartElement("Nomenclatures");
            oXMLWriter.WriteAttributeString("BackendName", oVersion.NomenclatureDetails.BackendName);
            oXMLWriter.WriteAttributeString("DisplayName", oVersion.NomenclatureDetails.DisplayName);
            // The role is written as its integer value, which import casts back to
            // NomenclatureRoles.
            oXMLWriter.WriteAttributeString("Role", ((int)oVersion.NomenclatureDetails.Role).ToString());
            oXMLWriter.WriteStartElement("NomenclatureVersion");
            oXMLWriter.WriteAttributeString("BackendName", oVersion.BackendName);
            oXMLWriter.WriteAttributeString("DisplayName", oVersion.DisplayName);
            // Written with VERSION_EFFECTIVE_DATE_FORMAT so the import parser accepts it on its
            // first attempt.
            oXMLWriter.WriteAttributeString("EffectiveFrom", oVersion.EffectiveDate.ToString(VERSION_EFFECTIVE_DATE_FORMAT));
            foreach (FullQuestion oQuestion in lstQuestions)
            {
                // Don't export feature search questions via Q&A UI
                if (oQuestion.BackendName == FEATURE_SEARCH_BACKEND_NAME)
                {
                    continue;
                }
                oXMLWriter.WriteStartElement("NomenclatureQuestion");
                // QuestionID is written through ToString and read back on import as a Guid, so the
                // ID has to round-trip through text.
                oXMLWriter.WriteAttributeString("QuestionID", oQuestion.QuestionID.ToString());
                oXMLWriter.WriteAttributeString("BackendName", oQuestion.BackendName);
                oXMLWriter.WriteAttributeString("DisplayName", oQuestion.DisplayName);
                oXMLWriter.WriteAttributeString("QuestionOrder", oQuestion.QuestionOrder.ToString());
                foreach (FullAnswer oAnswer in oQuestion.Answers)
                {
                    // Blank-named answers are not written, which matches the tree display.
                    if (oAnswer.DisplayName.Trim() != string.Empty)
                    {
                        oXMLWriter.WriteStartElement("NomenclatureAnswer");
                        oXMLWriter.WriteAttributeString("AnswerID", oAnswer.AnswerID.ToString());
                        oXMLWriter.WriteAttributeString("AnswerOrder", oAnswer.AnswerOrder.ToString());
                        oXMLWriter.WriteAttributeString("BackendName", oAnswer.BackendName);
                        oXMLWriter.WriteAttributeString("DisplayName", oAnswer.DisplayName);
                        oXMLWriter.WriteEndElement();
                    }
                }
                oXMLWriter.WriteEndElement();
            }
            // These two calls close NomenclatureVersion and then Nomenclatures; each question
            // element was already closed inside the loop.
            oXMLWriter.WriteEndElement();
            oXMLWriter.WriteEndElement();
            // Closing the writer flushes the buffered output to the file.
            oXMLWriter.Close();
        }
        private void ImportNomenclatureVersion(string strFilename)
        {
            // The reader walks elements in document order, so the question values held in the
            // locals below apply to every answer that follows until the next question.
            XmlReader oXMLReader = XmlReader.Create(strFilename);
            NomenclatureVersion oNewVersion = new NomenclatureVersion();
            // Each answer becomes one rule carrying copies of its question's ID, order and names;
            // SaveNomenclatureVersion later writes both questions and answers from these rules.
            NomenclatureRuleList lstNewRules = new NomenclatureRuleList();
            NomenclatureRule oNewRule;
            Guid gNomenclatureQuestionID = Guid.Empty;
            int nNomenclatureQuestionOrder = 0;
            string strNomenclatureQuestionBackendName = string.Empty;
            string strNomenclatureQuestionDisplayName = string.Empty;
            string strMessage = string.Empty;

            try
            {
                // The loop stops after the first element that sets strMessage, so no later
                // elements are read once a problem is found.
                while (oXMLReader.Read() && strMessage == string.Empty)
                {
                    if (oXMLReader.IsStartElement())
                    {
                        switch (oXMLReader.Name)
                        {
                            case "Nomenclatures":
                                // Attribute values are written straight into the version's fields
                                // through ref.
                                if (!GetXMLAttributeValue(oXMLReader, "BackendName", ref oNewVersion.NomenclatureDetails.BackendName))
                                {
                                    strMessage = "No BackendName property found for the Nomenclature";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "DisplayName", ref oNewVersion.NomenclatureDetails.DisplayName))
                                {
                                    strMessage = "No DisplayName property found for the Nomenclature";
                                }

                                // Role is optional: if it is absent or not numeric, the new
                                // details object keeps its default role.
                                int nRoleIntValue = 0;
                                if (GetXMLAttributeValue(oXMLReader, "Role", ref nRoleIntValue))
                                    oNewVersion.NomenclatureDetails.Role = (NomenclatureRoles) nRoleIntValue;

                                break;

                            case "NomenclatureVersion":
                                if (!GetXMLAttributeValue(oXMLReader, "BackendName", ref oNewVersion.BackendName))
                                {
                                    strMessage = "No BackendName property found for the NomenclatureVersion";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "DisplayName", ref oNewVersion.DisplayName))
                                {
                                    strMessage = "No DisplayName property found for the NomenclatureVersion";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "EffectiveFrom", ref oNewVersion.EffectiveDate))
                                {
                                    strMessage = "No EffectiveFrom property found for the NomenclatureVersion";
                                }
                                break;

                            case "NomenclatureQuestion":
                                // These values persist across iterations and feed the rules built
                                // for the answers beneath this question.
                                if (!GetXMLAttributeValue(oXMLReader, "QuestionID", ref gNomenclatureQuestionID))
                                {
                                    strMessage = "No QuestionID property found for the NomenclatureQuestion";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "BackendName", ref strNomenclatureQuestionBackendName))
                                {
                                    strMessage = "No BackendName property found for the NomenclatureQuestion";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "DisplayName", ref strNomenclatureQuestionDisplayName))
                                {
                                    strMessage = "No DisplayName property found for the NomenclatureQuestion";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "QuestionOrder", ref nNomenclatureQuestionOrder))
                                {
                                    strMessage = "No QuestionOrder property found for the NomenclatureQuestion";
                                }
                                // The question's parsed values are appended so the user can find
                                // the bad element; a value that failed to read shows as its
                                // default, such as an empty Guid or 0.
                                if (strMessage != string.Empty)
                                {
                                    strMessage += Environment.NewLine + Environment.NewLine;
                                    strMessage += "ID: " + gNomenclatureQuestionID.ToString() + Environment.NewLine;
                                    strMessage += "Backend Name: " + strNomenclatureQuestionBackendName + Environment.NewLine;
                                    strMessage += "Display Name: " + strNomenclatureQuestionDisplayName + Environment.NewLine;
                                    strMessage += "Question Order: " + nNomenclatureQuestionOrder.ToString() + Environment.NewLine;
                                }
                                break;

                            case "NomenclatureAnswer":
                                oNewRule = new NomenclatureRule();
                                oNewRule.NomenclatureQuestionID = gNomenclatureQuestionID;
                                oNewRule.NomenclatureQuestionOrder = nNomenclatureQuestionOrder;
                                oNewRule.NomenclatureQuestionBackendName = strNomenclatureQuestionBackendName;
                                oNewRule.NomenclatureQuestionDisplayName = strNomenclatureQuestionDisplayName;
                                if (!GetXMLAttributeValue(oXMLReader, "AnswerID", ref oNewRule.NomenclatureAnswerID))
                                {
                                    strMessage = "No AnswerID property found for the NomenclatureAnswer";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "BackendName", ref oNewRule.NomenclatureAnswerBackendName))
                                {
                                    strMessage = "No BackendName property found for the NomenclatureAnswer";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "DisplayName", ref oNewRule.NomenclatureAnswerDisplayName))
                                {
                                    strMessage = "No DisplayName property found for the NomenclatureAnswer";
                                }
                                if (!GetXMLAttributeValue(oXMLReader, "AnswerOrder", ref oNewRule.NomenclatureAnswerOrder))
                                {
                                    strMessage = "No AnswerOrder property found for the NomenclatureAnswer";
                                }
                                if (strMessage != string.Empty)
                                {
                                    strMessage += Environment.NewLine + Environment.NewLine;
                                    strMessage += "Question Name: " + strNomenclatureQuestionDisplayName + Environment.NewLine;
                                    strMessage += "ID: " + oNewRule.NomenclatureAnswerID.ToString() + Environment.NewLine;
                                    strMessage += "Backend Name: " + oNewRule.NomenclatureAnswerBackendName + Environment.NewLine;
                                    strMessage += "Display Name: " + oNewRule.NomenclatureAnswerDisplayName + Environment.NewLine;
                                    strMessage += "Answer Order: " + oNewRule.NomenclatureAnswerOrder.ToString() + Environment.NewLine;
                                }
                                // The rule is added even when an attribute was missing, but the
                                // method then shows the message and returns before anything is
                                // saved.
                                lstNewRules.Add(oNewRule);
                                break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception while reading, such as malformed XML or a file that cannot be
                // opened for reading, is reported the same way as a missing attribute.
                strMessage = "There was an error importing the XML file.  The XML is not valid.";
                strMessage += Environment.NewLine + "Error Details: " + e.Message;
            }
            finally
            {
                // The reader is closed on every path, including after an exception.
                oXMLReader.Close();
            }

            // Any message ends the import with nothing saved.
            if (strMessage.Length > 0)
            {
                MessageBox.Show(strMessage, "Import Nomenclature");
                return;
            }

            // An ID other than 0 means a version with this backend name already exists.
            NomenclatureVersion oCheck = m_oAO.DataAccess.LoadNomenclatureVersion(oNewVersion.BackendName);
            if (oCheck.ID != 0)
            {
                // If the version name exists, ensure that it's valid for such backend version:
                // 1. Nomenclature version name HAS to be unique, ensure this version doesn't exist for other nomenclatures
                // 2. Ensure the version name isn't already used
                Nomenclature nomenclature = this.m_oAO.DataAccess.LoadNomenclature(oNewVersion.NomenclatureDetails.BackendName);

                // If the file's nomenclature is not found, the existing version must belong to
                // some other nomenclature, so the import is refused.
                if(nomenclature.ID == 0)
                {
                    string message = $"The file defines version '{oNewVersion.BackendName}' for nomenclature '{oNewVersion.NomenclatureDetails.BackendName}'. " +
                        $"A version of that name already exists for a different nomenclature. " +
                        $"The import cannot continue since version backend names must be unique.";
                    string messageBoxTitle = "Import Nomenclature";

                    MessageBox.Show(message, messageBoxTitle);
                    return;
                }
                else if(oCheck.NomenclatureDetails.BackendName != oNewVersion.NomenclatureDetails.BackendName)
                {
                    // Reached when the nomenclature exists but the existing version is attached to
                    // a different one; the import is refused in the same way.
                    string message = $"The file defines version '{oNewVersion.BackendName}' for nomenclature '{oNewVersion.NomenclatureDetails.BackendName}'. " +
                        $"A version of that name already exists for a different nomenclature. " +
                        $"The import cannot continue since version backend names must be unique.";
                    string messageBoxTitle = "Import Nomenclature";

                    MessageBox.Show(message, messageBoxTitle);
                    return;
                }
                else if (MessageBox.Show("The nomenclature version '" + oNewVersion.BackendName + "' already exists.  Would you like to overwrite this version?", "Import Nomenclature", MessageBoxButtons.YesNo) == DialogResult.No)
                {   //User does not want to overwrite, cancel the import
                    return;
                }
                else
                {   //User wants to overwrite, set the version ID to the existing one.
                    // Reusing the existing ID makes the save update that version instead of
                    // creating one, and it also skips copying data from a previous version.
                    oNewVersion.ID = oCheck.ID;
                }
            }

            // On failure the save has already shown its own message, so the method just returns.
            if (!SaveNomenclatureVersion(oNewVersion, lstNewRules))
                return;
            // The change is recorded only after a successful save, using the ID that the save
            // assigned.
            this.m_oAO.ChangeControl.SaveNomenclatureVersionImport(oNewVersion.ID, oNewVersion.DisplayName);

            // SaveNomenclatureVersion set m_nCurrentVersionID, so the reload selects the imported
            // version.
            LoadVersionList();
        }
        private bool SaveNomenclatureVersion(NomenclatureVersion oNewVersion, NomenclatureRuleList lstNewRules)
        {
            // Holds the question ID of the previous rule, so that each question is saved once for
            // each consecutive run of its answers.
            Guid gQuestionID = Guid.Empty;
            bool bCopyPrevVersionData = false;  //Copies the MapBB, MapWindow, and Conditions if true.

            //Save the nomenclature.  This has to be saved here to add the new NomenclatureID to all of the rules
            m_oAO.DataAccess.SaveNomenclature(oNewVersion.NomenclatureDetails);
            // SaveNomenclature is expected to fill in the details' ID; a value of 0 afterwards
            // counts as failure.
            if (oNewVersion.NomenclatureDetails.ID == 0)
            {   //There was an error
                MessageBox.Show("Error importing the Nomenclature.  The import failed.", "Import Nomenclature");
                return false;
            }

            if (oNewVersion.ID == 0)
            {   //This is a new version so the MapBB, Answers, and Conditions should be copied afterwards.
                bCopyPrevVersionData = true;
            }
            // The returned ID replaces the version's ID, so a new version gets its generated ID
            // here, and 0 signals failure.
            oNewVersion.ID = m_oAO.DataAccess.SaveNomenclatureVersion(oNewVersion, true);

            if (oNewVersion.ID == 0)
            {   //There was an error
                MessageBox.Show("Error importing the Nomenclature Version.  The import failed.", "Import Nomenclature");
                return false;
            }

            //Since an import is replacing the set, delete the existing entries first
            m_oAO.DataAccess.DeleteNomenclatureVersionQuestionToAnswer(oNewVersion.ID);

            //Process all of the rules
            foreach (NomenclatureRule oRule in lstNewRules)
            {
                // Each rule is stamped with the saved version ID before its question-to-answer
                // link is written.
                oRule.NomenclatureVersionID = oNewVersion.ID;
                m_oAO.DataAccess.SaveNomenclatureVersionQuestionToAnswer(oNewVersion.ID, oRule.NomenclatureQuestionID, oRule.NomenclatureAnswerID);
                // Worked example: rules for Q1/A1, Q1/A2 and Q2/A1, in that order, save Q1 on the
                // first rule and Q2 on the third, while all three answers are saved. This relies
                // on a question's answers being consecutive, which the import's document-order
                // reading provides.
                if (oRule.NomenclatureQuestionID != gQuestionID)
                {   //New question
                    m_oAO.DataAccess.SaveNomenclatureQuestion(oRule);
                }
                m_oAO.DataAccess.SaveNomenclatureAnswer(oRule);
                gQuestionID = oRule.NomenclatureQuestionID;
            }

            // Cleanup is called once, after every link, question and answer for this version has
            // been saved.
            m_oAO.DataAccess.CleanupNomenclatureQandA(oNewVersion.ID);

            if (bCopyPrevVersionData)
            {   //Copy MapBB, MapWindow, and Conditions from previous version.
                m_oAO.DataAccess.CopyNomenclatureVersionDataFromPreviousVersion(oNewVersion.NomenclatureDetails.ID, oNewVersion.ID);
            }

            //Set the current version to the newly saved version so when it reloads it's on the correct version.
            m_nCurrentVersionID = oNewVersion.ID;
            // Returning true lets the caller record the import and reload the list.
            return true;
        }
        private bool GetXMLAttributeValue(XmlReader oXMLReader, string strAttributeName, ref string strAttributeValue)
        {
            bool bReturn = true;

            // The output is reset to empty first, so a missing attribute leaves an empty string;
            // an attribute that is present but empty still counts as found.
            strAttributeValue = string.Empty;
            if (oXMLReader[strAttributeName] != null)
            {
                strAttributeValue = oXMLReader[strAttributeName];
            }
            else
            {
                bReturn = false;
            }
            return bReturn;
        }
        private bool GetXMLAttributeValue(XmlReader oXMLReader, string strAttributeName, ref DateTime datAttributeValue)
        {
            bool bReturn = true;

            // The output starts at DateTime.MinValue and keeps that value when the attribute is
            // missing or neither format parses.
            datAttributeValue = DateTime.MinValue;
            if (oXMLReader[strAttributeName] != null)
            {
                // The full format is tried first with the invariant culture. A value carrying only
                // the date part gets ' 00:00:00' appended and is tried again against the same
                // format.
                if (!DateTime.TryParseExact(oXMLReader[strAttributeName], VERSION_EFFECTIVE_DATE_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, out datAttributeValue))
                {   //Try a short date format
                    if (!DateTime.TryParseExact(oXMLReader[strAttributeName] + " 00:00:00", VERSION_EFFECTIVE_DATE_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, out datAttributeValue))
                        bReturn = false;
                }
            }
            else
            {
                bReturn = false;
            }
            return bReturn;
        }
        private bool GetXMLAttributeValue(XmlReader oXMLReader, string strAttributeName, ref int nAttributeValue)
        {
            bool bReturn = true;

            nAttributeValue = 0;
            if (oXMLReader[strAttributeName] != null)
            {
                // int.TryParse sets the output to 0 on failure, so a non-numeric value yields
                // false and 0.
                if (!int.TryParse(oXMLReader[strAttributeName], out nAttributeValue))
                {
                    bReturn = false;
                }
            }
            else
            {
                bReturn = false;
            }
            return bReturn;
        }
        private bool GetXMLAttributeValue(XmlReader oXMLReader, string strAttributeName, ref Guid gAttributeValue)
        {
            bool bReturn = true;

            gAttributeValue = Guid.Empty;
            if (oXMLReader[strAttributeName] != null)
            {
                // The Guid constructor throws FormatException for text it cannot read, and that is
                // turned into a false return. Other exceptions propagate to the import's catch
                // block.
                try
                {
                    gAttributeValue = new Guid(oXMLReader[strAttributeName]);
                }
                catch (FormatException)
                {
                    bReturn = false;
                }
            }
            else
            {
                bReturn = false;
            }
            return bReturn;
        }

        private void btnCreateNomenclature_Click(object sender, EventArgs e)
        {
            using (FormNomenclatureCreate frmNomCreate = new FormNomenclatureCreate(m_oAO))
            {
                // The dialog's outcome is not used here, so the version list is not reloaded after
                // a nomenclature is created.
                frmNomCreate.ShowDialog(this);
            }
        }
        private void btnMapProductTree_Click(object sender, EventArgs e)
        {
            // The version record is reloaded from the data layer for the current ID, not taken
            // from the labels.
            var oVersion = this.m_oAO.DataAccess.LoadNomenclatureVersion(this.m_nCurrentVersionID);

            using (FormNomenclatureProductTreeMapping frmNomCreate = new FormNomenclatureProductTreeMapping(m_oAO, oVersion))
            {
                frmNomCreate.ShowDialog(this);
            }
        }

        private void btnBackupNomenclatureData_Click(object sender, EventArgs e)
        {
            // The dialog comes preset with a suggested file name and the Desktop as its start
            // folder.
            using (SaveFileDialog fileDialog = ConfigureSaveFileDialog())
            {
                DialogResult result = fileDialog.ShowDialog();
                // Only Cancel aborts; any other result goes on to the backup with the chosen path.
                if (result.Equals(DialogResult.Cancel))
                    return;

                string backupPath = fileDialog.FileName;

                // The same progress form serves both backup and restore; the third argument is
                // true here and false in the restore handler.
                using (FormNomenclatureDataBackupRestoreProgressReporter progressReporter = new FormNomenclatureDataBackupRestoreProgressReporter(m_oAO, backupPath, true))
                {
                    progressReporter.ShowDialog();
                }
            }
        }

        private SaveFileDialog ConfigureSaveFileDialog()
        {
            SaveFileDialog fileDialog = new SaveFileDialog();

            // The application version becomes part of the suggested file name.
            string applicationVersion = CoreRoutines.GetAppVersion();

            fileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            fileDialog.FileName = GetSuggestedZipFileName(m_oAO, applicationVersion);
            fileDialog.Filter = "zip files | *.zip";

            return fileDialog;
        }

        private string GetSuggestedZipFileName(EditorAppObject appObject, string applicationVersion)
        {
            // Get brand name if data is being exported for brand-specific nomenclature.
            string brandName = appObject.CurrentBrand == null ? appObject.Brands[0].DisplayName : appObject.CurrentBrand.DisplayName;
            // With no current brand, the first entry of Brands supplies the name, so Brands must
            // not be empty in that case. The timestamp uses 24-hour time and a month without a
            // leading zero, and it is separated by hyphens only.
            string currentDateTime = DateTime.Now.ToString("yyyy-M-dd--HH-mm-ss");

            // No extension is added here; the dialog's zip filter goes with it.
            return $"Nomenclature_Export_{applicationVersion}_{brandName}_{currentDateTime}";
        }

        private void btnRestoreNomenclatureData_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog fileDialog = ConfigureOpenFileDialog())
            {
                DialogResult result = fileDialog.ShowDialog();
                if (result.Equals(DialogResult.Cancel))
                    return;

                string restoreDataPath = fileDialog.FileName;

                using (FormNomenclatureDataBackupRestoreProgressReporter progressReporter = new FormNomenclatureDataBackupRestoreProgressReporter(m_oAO, restoreDataPath, false))
                {
                    // The handler is subscribed before ShowDialog, so a successful restore
                    // refreshes this form while the progress dialog is still open.
                    progressReporter.NomenclatureMappingDataRestoredSuccessfully += FormNomenclatureDataBackupRestoreProgressReporter_NomenclatureMappingDataRestoredSuccessfully;
                    progressReporter.ShowDialog();
                }
            }
        }

        private void FormNomenclatureDataBackupRestoreProgressReporter_NomenclatureMappingDataRestoredSuccessfully(object sender, EventArgs e)
        {
            // A restore can add or replace versions, so the list is reloaded and the backup button
            // follows whether any versions now exist.
            this.LoadVersionList();

            bool enable = ShouldBackupNomenclatureDataButtonBeEnabled();
            EnableDisableBackupNomenclatureDataButton(enable);
        }

        private bool ShouldBackupNomenclatureDataButtonBeEnabled()
        {
            // Backup is offered only when at least one version is listed.
            return this.cboVersion.Items.Count > 0;
        }

        private void EnableDisableBackupNomenclatureDataButton(bool enable)
        {
            this.btnBackupNomenclatureData.Enabled = enable;
        }

        private static OpenFileDialog ConfigureOpenFileDialog()
        {
            // The dialog is limited to zip files, matching the zip filter used when backing up.
            OpenFileDialog openFileDialog = new OpenFileDialog()
            {
                Title = "Select a file to restore data from",
                Filter = "zip files (*.zip)|*.zip",
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            };
            return openFileDialog;
        }
    }
}
