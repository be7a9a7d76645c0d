/*
 * A dialog for creating a new version of an existing nomenclature. On load it fills the
 * nomenclature combo box, and each selection shows that nomenclature's questions and answers in
 * the tree view. For Guided Product Selection (GPS) nomenclatures, a selection is first checked
 * for a valid product tree root and for answers shared between questions, and Save is disabled if
 * either check fails. Save validates the inputs, asks the user to confirm, and then writes the
 * version. The new version's ID is then used to copy its questions, answers, the GPS tree when one
 * applies, and a change record.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class FormNomenclatureVersionCreate : Form
    {
        #region Properties

        private EditorAppObject m_oAppObject;

        /// <summary>
        /// Written by IsValid and shown by btnSave_Click, so it holds the message of the first
        /// failed check.
        /// </summary>
        private string m_sErrorMessage;

        /// <summary>
        /// Zero until a nomenclature is selected; cboNomenclature_SelectedIndexChanged sets it and
        /// SaveNomenclatureVersion reads it.
        /// </summary>
        private int m_nNomenclatureID;

        /// <summary>
        /// Set by SaveNomenclatureVersion from the data layer's return value; zero or less means
        /// the save failed.
        /// </summary>
        public int NewVersionID { get; set; }

        #endregion Properties

        public FormNomenclatureVersionCreate(EditorAppObject ao)
        {
            InitializeComponent();
            m_oAppObject = ao;
            if (m_oAppObject != null && m_oAppObject.AppIcon != null)
                this.Icon = m_oAppObject.AppIcon;
            m_sErrorMessage = string.Empty;
            m_nNomenclatureID = 0;
        }

        #region Event Handlers

        private void FormNomenclatureVersionCreate_Load(object sender, EventArgs e)
        {
            // With no nomenclatures there is nothing to version, so the user is told and the form
            // is closed.
            List<Nomenclature> nomenclatures = m_oAppObject.DataAccess.LoadAllNomenclatures();
            if (nomenclatures.Count == 0)
            {
                MessageBox.Show(
                    "No nomenclatures exist, so you cannot create a new version.  " +
                    "Please create a nomenclature before creating a version.",
                    "Nomenclature Version Create");
                Close();
            }
            
            cboNomenclature.DataSource = nomenclatures;
            cboNomenclature.DisplayMember = "IDAndDisplayName";
            // Selecting the first entry makes cboNomenclature_SelectedIndexChanged fill the tree
            // for it.
            if (cboNomenclature.Items.Count > 0)
                cboNomenclature.SelectedIndex = 0;

            // The time of day is kept here but dropped on save, which stores only .Date.
            dateTimePickerEffectiveDate.Value = DateTime.Now;
            txtVersionBackendName.Focus();
        }

        private void cboNomenclature_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtVersionBackendName.Focus();
            // The tree is cleared and Save re-enabled on every selection, so a failed check for
            // one nomenclature does not carry over to the next.
            tvVersionQA.Nodes.Clear();
            Nomenclature oSelectedNomenclature = (Nomenclature)cboNomenclature.SelectedItem;
            m_nNomenclatureID = oSelectedNomenclature.ID;
            btnSave.Enabled = true;

            FullQuestionList qaList;
            if (oSelectedNomenclature.Role != NomenclatureRoles.eGuidedProductSelection)
            {
                //Get Questions/Answers for PK nomenclature
                qaList = m_oAppObject.DataAccess.LoadAllNomenclatureWindowQuestions(oSelectedNomenclature.ID);
            }
            else //This is a GPS nomenclature
            {
                //Make sure a tree exists
                if (ProductTreeNodeList.BuildTreeFromFlatList(m_oAppObject.DataAccess.GetAllTreeNodes())
                    .FirstOrDefault(x => x.ID == oSelectedNomenclature.RootNodeID) == null)
                {
                    // Return leaves the tree empty and Save disabled, because a GPS version needs
                    // an existing root node.
                    MessageBox.Show(string.Format("Error locating product tree root node with ID {0}. The selected nomenclature is no longer using a valid GPS tree.",
                        oSelectedNomenclature.RootNodeID));
                    btnSave.Enabled = false;
                    return;
                }

                //Get Questions/Answers for GPS series
                qaList = m_oAppObject.DataAccess.GetQuestionsAndAnswersForSeries(oSelectedNomenclature.SeriesID);
                
                // Maps each answer ID to the first question that used it. For example, if answer A
                // is under Q1 and then Q2, the message names Q1 and Q2; a third use under Q3 names
                // Q1 and Q3.
                var seenAnswers = new Dictionary<Guid,string>();
                foreach (var q in qaList)
                    foreach (var a in q.Answers)
                    {
                        if (seenAnswers.ContainsKey(a.AnswerID))
                        {
                            string answerText = a.DisplayName;
                            string collidingQuestion = seenAnswers[a.AnswerID];
                            string currentQuestion = q.DisplayName;
                            MessageBox.Show(string.Format("The answer \"{0}\" is assigned to multiple questions (\"{1}\" and \"{2}\")" +
                                " which is not supported by Guided Product Selection." +
                                " You will not be able to create a new nomenclature version for this nomenclature.",
                                    answerText, collidingQuestion, currentQuestion));
                            btnSave.Enabled = false;
                            // The loop continues instead of stopping, so every shared answer is
                            // reported, each in its own message.
                            continue;
                        }
                        else
                        {
                            seenAnswers.Add(a.AnswerID, q.DisplayName);
                        }
                    }
            }

           // GPS nomenclatures still reach this point after a failed duplicate check, so their
           // tree is shown even though Save is off.
           if (qaList.Count > 0)
           {
               TreeNode questionNode = null;
               foreach (FullQuestion question in qaList)
               {
                   questionNode = tvVersionQA.Nodes.Add(question.DisplayName);
                   foreach (FullAnswer answer in question.Answers)
                   {
                       // Answers whose display name is empty or only whitespace get no tree node,
                       // but their question node is still added.
                       if (answer.DisplayName.Trim() != string.Empty)
                           questionNode.Nodes.Add(answer.DisplayName);
                   }
               }

               tvVersionQA.ExpandAll();
               // Nodes[0] exists here because each question adds one root node and the count is
               // above zero. EnsureVisible scrolls back to the top after ExpandAll.
               tvVersionQA.Nodes[0].EnsureVisible();
           }
           else
           {
               tvVersionQA.Nodes.Add("No Questions and Answers are defined for this nomenclature");
           }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            m_sErrorMessage = string.Empty;
            // m_sErrorMessage is cleared first so that only the message from this run of IsValid
            // is shown.
            if (!IsValid())
            {
                MessageBox.Show(m_sErrorMessage, "Validation Error");
                return;
            }
            if (MessageBox.Show(
                   "Please confirm your information." + Environment.NewLine + Environment.NewLine +
                    "Nomenclature: " + ((Nomenclature)cboNomenclature.SelectedItem).DisplayName + Environment.NewLine +
                    Environment.NewLine + "Nomenclature version" + Environment.NewLine +
                    "Backend name: " + txtVersionBackendName.Text + Environment.NewLine +
                    "Display name: " + txtVersionDisplayName.Text + Environment.NewLine +
                    "Effective date: " + dateTimePickerEffectiveDate.Value.ToShortDateString() +
                    Environment.NewLine + Environment.NewLine +
                    "Do you want to save this nomenclature version?",
                                    "Confirm New Nomenclature Version", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // On failure the form stays open so the user can change the inputs and try again.
                if (SaveNomenclatureVersion())
                {
                    Close();
                }
            }
        }
        #endregion Event Handlers

        #region Methods

        /// <summary>
        /// The checks run in order and stop at the first failure. The database lookup runs only
        /// when both names are non-empty, and only a zero-length name is rejected.
        /// </summary>
        private bool IsValid()
        {
            if (txtVersionBackendName.Text.Length == 0)
            {
                m_sErrorMessage = "Please enter a value in the Backend name textbox.";
                return false;
            }
            if (txtVersionDisplayName.Text.Length == 0)
            {
                m_sErrorMessage = "Please enter a value in the Display name textbox.";
                return false;
            }
            if (m_oAppObject.DataAccess.DoesNomenclatureVersionBackendNameExist(txtVersionBackendName.Text))
            {
                m_sErrorMessage = "A version with the backend name '" + txtVersionBackendName.Text +
                         "' already exists.  Please enter a different version backend name.";
                return false;
            }


            return true;
        }

        private bool SaveNomenclatureVersion()
        {
            // The version row is saved first because every later step needs the ID it returns.
            NomenclatureVersion globalVersion = new NomenclatureVersion();
           
            globalVersion.BackendName = txtVersionBackendName.Text;
            globalVersion.DisplayName = txtVersionDisplayName.Text;
            // .Date keeps only the calendar day picked by the user.
            globalVersion.EffectiveDate = dateTimePickerEffectiveDate.Value.Date;
            globalVersion.NomenclatureDetails.ID = m_nNomenclatureID;
            
            NewVersionID = m_oAppObject.DataAccess.SaveNomenclatureVersion(globalVersion, false);
            if (NewVersionID <= 0)
            {
                m_sErrorMessage = "Error creating the new version";
                MessageBox.Show(m_sErrorMessage, "Nomenclature Version Create");
                return false;
            }

            //Now save off Q's and A's for new version
            m_oAppObject.DataAccess.SaveNewVersionQuestionsAndAnswers(m_nNomenclatureID, NewVersionID);

            //Save GPS tree off
            if (((Nomenclature)cboNomenclature.SelectedItem).Role == NomenclatureRoles.eGuidedProductSelection)
            {
                // Only GPS nomenclatures get their tree nodes copied to the new version.
                m_oAppObject.DataAccess.CopyNomenclatureTreeNodesToNewVersion(NewVersionID);
            }

            //Save Change Record
            m_oAppObject.ChangeControl.SaveNomenclatureVersionCreate(NewVersionID, txtVersionDisplayName.Text);

            // True here means the version, its questions and answers, any GPS tree and the change
            // record were all requested after a positive ID came back.
            return true;
        }

        private void txtVersionBackendName_Leave(object sender, EventArgs e)
        {
            // The display name is filled in only when it is empty, so text the user typed there is
            // never overwritten.
            if (txtVersionDisplayName.Text.Length == 0)
            {
                txtVersionDisplayName.Text = txtVersionBackendName.Text;
            }
        }

        #endregion Methods

    }
}
