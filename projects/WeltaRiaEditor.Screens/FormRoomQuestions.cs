/*
 * Lets a user browse, edit, add and delete room questions held in a database. LoadQuestions fills
 * a DataSet from a stored procedure and a list box of RoomQuestion items; selecting an item copies
 * that row's columns into the edit fields and reloads the linked product group control. Field
 * change events set m_bDirty through MakeDirty, and CheckDirty offers to save before a selection
 * change, adding, opening answers or closing. SaveQuestion sends the fields to a second stored
 * procedure, saves the product group links, then reloads the list and reselects the saved
 * question. The m_bInLoading and m_bInSaving flags keep code-driven control changes from marking
 * the form dirty or raising the save prompt.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor
{
    public class FormRoomQuestions : Form
    {
        /// <summary>
        /// Supplies the icon, the open database connections and the data access object used for
        /// deletes.
        /// </summary>
        private EditorAppObject m_AO = null;
        /// <summary>
        /// Set by MakeDirty when a field changes outside loading, and cleared after loads, saves
        /// and discarded edits. CheckDirty reads it to decide whether to prompt, and callers read
        /// it afterwards to see whether the prompt left edits pending.
        /// </summary>
        private bool m_bDirty = false;
        /// <summary>
        /// True while code fills the list or resets the fields. Change events then leave m_bDirty
        /// alone, and the selection handler skips the save prompt.
        /// </summary>
        private bool m_bInLoading = false;
        /// <summary>
        /// True while SaveQuestion works, so selection changes during that time don't prompt again.
        /// </summary>
        private bool m_bInSaving = false;
        /// <summary>
        /// Latest result of GetAllRoomQuestions. Its first table is where the selection handler
        /// looks up the columns for the chosen question. Each load replaces it.
        /// </summary>
        private DataSet m_oDSQuestions = null;
        /// <summary>
        /// Last question accepted by the selection handler, or null for a new question. It supplies
        /// the QuestionID sent on save and the item put back when edits are kept.
        /// </summary>
        private RoomQuestion m_oCurrentQuestion = null;
        System.ComponentModel.IContainer components;
        System.Windows.Forms.ListBox lstQuestions;
        System.Windows.Forms.Button btnClose;
        System.Windows.Forms.Button btnDelete;
        System.Windows.Forms.Panel pnlData;
        System.Windows.Forms.Panel pnlFormButtons;
        System.Windows.Forms.SplitContainer splitContainer1;
        System.Windows.Forms.ComboBox cboAttrDisplay;
        System.Windows.Forms.Label lblAttributeDisplay;
        System.Windows.Forms.TextBox txtDefaultAnswer;
        System.Windows.Forms.Label lblDefaultAnswer;
        System.Windows.Forms.TextBox txtBackendName;
        System.Windows.Forms.Label lblBackendName;
        System.Windows.Forms.Label lblOrder;
        System.Windows.Forms.TextBox txtOrder;
        System.Windows.Forms.Button btnAnswers;
        System.Windows.Forms.Button btnSave;
        System.Windows.Forms.ComboBox cboVisible;
        System.Windows.Forms.ComboBox cboConvert;
        System.Windows.Forms.Label lblVisible;
        System.Windows.Forms.Label lblConvert;
        System.Windows.Forms.ComboBox cboQType;
        System.Windows.Forms.Label lblQType;
        System.Windows.Forms.TextBox txtName;
        System.Windows.Forms.Button btnAdd;
        System.Windows.Forms.Label lblName;
        System.Windows.Forms.Panel pnlQuestionData;
        System.Windows.Forms.Panel pnlQuestionButtons;
        System.Windows.Forms.ErrorProvider errorProvider;
        /// <summary>
        /// Edits the product group links of the current question. It is reinitialized on each
        /// selection, and its DirtyControl event marks the form dirty.
        /// </summary>
        ProductGroups.ctlProductGroups ctlLinkedProductGroups;
        private System.Windows.Forms.ComboBox cmboInconCheckLockedForExtern;
        private System.Windows.Forms.ComboBox cmboAttrInconCheck;
        private System.Windows.Forms.Label lblConsistencyCheck;
        private System.Windows.Forms.Label lblConCheckLockedExtern;

        /// <summary>
        /// Q must not be null, because its QuestionID picks the question selected on opening. An ID
        /// of -1 opens the editor blank.
        /// </summary>
        public FormRoomQuestions(RoomQuestion Q, EditorAppObject AO)
        {
            InitializeComponent();

            m_AO = AO;

            if (m_AO != null && m_AO.AppIcon != null)
                this.Icon = m_AO.AppIcon;

            this.StartPosition = FormStartPosition.CenterParent;
            this.ShowInTaskbar = false;
            // Both minimum sizes are taken from the designer layout, so together they pin the
            // splitter where it was placed.
            this.splitContainer1.Panel1MinSize = this.splitContainer1.SplitterDistance;
            this.splitContainer1.Panel2MinSize = this.splitContainer1.Width - this.splitContainer1.SplitterDistance - this.splitContainer1.SplitterWidth;

            // The list is loaded here in the constructor, before the form is shown.
            Initialize(Q.QuestionID);
        }

        /// <summary>
        /// Fills the question type combo, loads the list with the given question selected, and then
        /// clears the dirty flag.
        /// </summary>
        private void Initialize(int iQuestionIDToSelect)
        {
            this.cboQType.BeginUpdate();
            this.cboQType.Items.Clear();
            // Enum.GetValues returns members sorted by value. The combo index is saved and loaded
            // directly as QuestionType, so the enum order must match the stored codes: each value
            // once (the enum's aliases would list it again).
            foreach (QuestionTypes qt in Enum.GetValues(typeof(QuestionTypes)).Cast<QuestionTypes>().Distinct())
                this.cboQType.Items.Add(qt);
            // This raises cboQType_SelectedIndexChanged while m_bInLoading is false, so MakeDirty
            // sets m_bDirty. The reset at the end of the method undoes that.
            this.cboQType.SelectedIndex = 0;
            this.cboQType.EndUpdate();

            LoadQuestions(iQuestionIDToSelect);
            this.lstQuestions.Focus();
            this.m_bDirty = false;
        }

        /// <summary>
        /// Empties the editor for a new question and drops the current question and its product
        /// group links.
        /// </summary>
        private void RestoreDefaults()
        {
            m_bInLoading = true;
            this.txtName.Text = "";
            this.txtBackendName.Text = "";
            this.cboQType.SelectedIndex = 0;
            // Index 0 of each yes/no combo is saved as false and index 1 as true, so a new
            // question starts with conversion and visibility on.
            this.cboConvert.SelectedIndex = 1;
            this.txtOrder.Text = "";
            this.txtDefaultAnswer.Text = "";
            this.cboVisible.SelectedIndex = 1;
            // If the index changes, the shared MakeDirty handler runs and disables both
            // consistency combos, because display is not at index 1.
            this.cboAttrDisplay.SelectedIndex = 0;
            // While m_bInLoading is set, clearing the selection re-enters
            // lstQuestions_SelectedIndexChanged without the save prompt.
            this.lstQuestions.SelectedItem = null;
            this.m_oCurrentQuestion = null;
            this.ctlLinkedProductGroups.Clear();
            this.m_bDirty = false;
            this.m_bInLoading = false;
            this.cmboAttrInconCheck.SelectedIndex = 0;
            this.cmboInconCheckLockedForExtern.SelectedIndex = 0;
        }

        /// <summary>
        /// Rebuilds the list from the database and selects the item whose QuestionID equals
        /// iQuestionIDToSelect. With no rows, the editor is reset to defaults.
        /// </summary>
        private void LoadQuestions(int iQuestionIDToSelect)
        {
            m_bInLoading = true;

            // BeginUpdate holds back repainting until EndUpdate, while the items are cleared and
            // added one by one.
            this.lstQuestions.BeginUpdate();
            this.lstQuestions.Items.Clear();

            using (SqlConnection oConn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand oCommand = new SqlCommand("GetAllRoomQuestions", oConn))
                {
                    oCommand.CommandType = CommandType.StoredProcedure;
                    // 900 seconds equals 15 minutes for the procedure call.
                    oCommand.CommandTimeout = 900;
                    // The connection is already open, so Fill leaves it open and the using block
                    // closes it. Fill puts the first result set into the table named
                    // RoomQuestions, which later code reads as Tables[0].
                    SqlDataAdapter adapter = new SqlDataAdapter(oCommand);
                    m_oDSQuestions = new DataSet();
                    adapter.Fill(m_oDSQuestions, "RoomQuestions");
                }
            }

            RoomQuestion roomQuestion;
            if (m_oDSQuestions.Tables[0].Rows.Count > 0)
            {
                foreach (DataRow row in m_oDSQuestions.Tables[0].Rows)
                {
                    roomQuestion = new RoomQuestion();
                    roomQuestion.QuestionID = Convert.ToInt32(row["QuestionID"]);
                    // DisplayName is cast with no DBNull check, so the procedure must return a
                    // value for it, unlike DefaultAnswer below.
                    roomQuestion.DisplayName = (string)row["DisplayName"];
                    if (row["DefaultAnswer"] == DBNull.Value)
                    {
                        roomQuestion.DefaultAnswer = string.Empty;
                    }
                    else
                    {
                        roomQuestion.DefaultAnswer = (string)row["DefaultAnswer"];
                    }
                    this.lstQuestions.Items.Add(roomQuestion);
                    // This selection raises SelectedIndexChanged while m_bInLoading is set, so the
                    // fields fill from the freshly loaded DataSet without asking to save.
                    if (roomQuestion.QuestionID == iQuestionIDToSelect)
                        this.lstQuestions.SelectedItem = roomQuestion;
                }
                // -1 means no question is to be selected, so the editor opens blank as for a new
                // entry.
                if (iQuestionIDToSelect == -1)
                    RestoreDefaults();
            }
            else
                RestoreDefaults();

            // m_bInLoading is cleared only after the list is complete, so the selection made above
            // filled the fields without prompting.
            this.lstQuestions.EndUpdate();
            this.m_bInLoading = false;
            this.m_bDirty = false;
        }

        /// <summary>
        /// Returns true when there was nothing to save or the save completed. Returns false when a
        /// required field is empty, in which case nothing is written and m_bDirty stays set.
        /// </summary>
        private bool SaveQuestion()
        {
            // A form with no changes counts as saved without touching the database.
            if (!m_bDirty)
                return true;
            if (!CheckRequired())
                return false;

            m_bInSaving = true;
            // -1 is sent when no question is selected. The QuestionID the procedure returns
            // replaces it, so the reload reselects the saved row.
            int iQuestionIDSelected = -1;
            if (this.m_oCurrentQuestion != null)
                iQuestionIDSelected = this.m_oCurrentQuestion.QuestionID;

            using (SqlConnection oConn = m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand oCommand = new SqlCommand("AddEditRoomQuestions", oConn))
                {
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.CommandTimeout = 900;
                    // All parameters are added on every save, whether the question is new or
                    // existing.
                    CreateParams(oCommand, "@QuestionID", SqlDbType.Int, iQuestionIDSelected);
                    // Combo index 0 converts to false and any other index to true. The items must
                    // stay in no/yes order.
                    CreateParams(oCommand, "@Visible", System.Data.SqlDbType.Bit, System.Convert.ToBoolean(this.cboVisible.SelectedIndex));
                    CreateParams(oCommand, "@DisplayName", System.Data.SqlDbType.NVarChar, this.txtName.Text);
                    CreateParams(oCommand, "@BackendName", System.Data.SqlDbType.NVarChar, this.txtBackendName.Text);
                    // The combo index is stored as QuestionType, matching how the selection
                    // handler reads the column back as an index.
                    CreateParams(oCommand, "@QuestionType", System.Data.SqlDbType.TinyInt, System.Convert.ToByte(this.cboQType.SelectedIndex));
                    CreateParams(oCommand, "@ConvertUOM", System.Data.SqlDbType.Bit, System.Convert.ToBoolean(this.cboConvert.SelectedIndex));
                    // Convert.ToInt32 throws if txtOrder is not an integer. CheckRequired only
                    // rejects blank text.
                    CreateParams(oCommand, "@QuestionOrder", System.Data.SqlDbType.Int, System.Convert.ToInt32(this.txtOrder.Text));
                    CreateParams(oCommand, "@IncludeInAttributeDisplay", System.Data.SqlDbType.Bit, System.Convert.ToBoolean(this.cboAttrDisplay.SelectedIndex));
                    CreateParams(oCommand, "@DefaultAnswer", SqlDbType.NVarChar, this.txtDefaultAnswer.Text);

                    // A disabled consistency combo is sent as false, so saving while the combo is
                    // hidden clears that stored setting.
                    if (cmboAttrInconCheck.Enabled)
                    {
                        CreateParams(oCommand, "@ConCheck", SqlDbType.Bit, Convert.ToBoolean(cmboAttrInconCheck.SelectedIndex));
                        if (cmboInconCheckLockedForExtern.Enabled)
                        {
                            CreateParams(oCommand, "@ConCheckLocked", SqlDbType.Bit, Convert.ToBoolean(cmboInconCheckLockedForExtern.SelectedIndex));
                        }
                        else
                        {
                            CreateParams(oCommand, "@ConCheckLocked", SqlDbType.Bit, false);
                        }
                    }
                    else
                    {
                        CreateParams(oCommand, "@ConCheck", SqlDbType.Bit, false);
                        CreateParams(oCommand, "@ConCheckLocked", SqlDbType.Bit, false);
                    }

                    // The procedure returns the saved QuestionID. For a new question the -1 sent
                    // differs from it, so the product group control receives the new ID before
                    // SaveData writes links for it.
                    using (SqlDataReader rdr = oCommand.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            if (iQuestionIDSelected != Convert.ToInt32(rdr["QuestionID"]))
                            {
                                iQuestionIDSelected = Convert.ToInt32(rdr["QuestionID"]);
                                ctlLinkedProductGroups.ObjectIDInt = iQuestionIDSelected;
                            }
                        }
                    }
                }
            }

            // Product group links are written after the question row.
            ctlLinkedProductGroups.SaveData();
            // The flag is cleared before the reload so later edits are tracked again.
            m_bInSaving = false;
            MessageBox.Show(this, Strings.SaveSucceeded, this.Text);
            // The reload runs with m_bInLoading set, so reselecting the saved question fills the
            // fields without prompting and ends with m_bDirty false.
            LoadQuestions(iQuestionIDSelected);
            return true;
        }

        /// <summary>
        /// Returns true only when an item is selected and the user confirms. The delete goes
        /// through m_AO.DataAccess with Guid.Empty passed as the second argument, and the list is
        /// not reloaded here.
        /// </summary>
        private bool DeleteQuestion()
        {
            bool bQuestionDeleted = false;
            if (lstQuestions.SelectedItem != null)
            {
                RoomQuestion roomQuestion = (RoomQuestion)lstQuestions.SelectedItem;
                if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, roomQuestion.DisplayName), this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    m_AO.DataAccess.DeleteQuestionRecord(QuestionLevel.RoomQuestions, Guid.Empty, roomQuestion.QuestionID);
                    bQuestionDeleted = true;
                }
            }
            return bQuestionDeleted;
        }

        /// <summary>
        /// Prompts to save pending edits. On Yes, SaveQuestion may stop at a missing required field
        /// and leave m_bDirty set, which callers test to abort. On No, the edits are discarded.
        /// </summary>
        private void CheckDirty()
        {
            // Selection changes made by code also land here, so the prompt is skipped while
            // loading or saving.
            if (m_bDirty && !m_bInSaving && !m_bInLoading)
            {
                if (MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    SaveQuestion();
                }
                else
                {
                    // Rerunning the selection handler with the dirty flag cleared puts the stored
                    // values for the current selection back into the fields.
                    m_bDirty = false;
                    // With sender null, the handler reads the list's current selection and fills
                    // the fields from the DataSet.
                    lstQuestions_SelectedIndexChanged(null, null);
                }
            }
        }
        /// <summary>
        /// Called from every field change path. It is the only place that sets m_bDirty outside the
        /// selection handler's reset.
        /// </summary>
        private void MakeDirty()
        {
            // Only edits made outside loading mark the form dirty.
            if (!this.m_bInLoading)
                this.m_bDirty = true;
        }
        #region Events

        #region Combobox Events

        /// <summary>
        /// For example, a user edits question A and clicks B. If the prompt's save fails the
        /// required check, m_bDirty stays set and A is selected again. If the save succeeds, the
        /// reload selects A, the saved question. If the user declines, the fields are refilled for
        /// B.
        /// </summary>
        private void lstQuestions_SelectedIndexChanged(object sender, EventArgs e)
        {
            CheckDirty();
            if (m_bDirty && !m_bInSaving && !m_bInLoading)
            {
                // Detaching first keeps the reselection from rerunning this handler and prompting
                // again.
                this.lstQuestions.SelectedIndexChanged -= new System.EventHandler(this.lstQuestions_SelectedIndexChanged);
                this.lstQuestions.SelectedItem = this.m_oCurrentQuestion;
                this.lstQuestions.SelectedIndexChanged += new System.EventHandler(this.lstQuestions_SelectedIndexChanged);
                return;
            }
            if (this.lstQuestions.SelectedItem != null)
            {
                this.m_oCurrentQuestion = ((RoomQuestion)this.lstQuestions.SelectedItem);
                this.btnSave.Enabled = true;
                this.btnAnswers.Enabled = true;
                // QuestionID is an int, so the filter needs no quoting.
                string sFilterExpr = "QuestionID = " + this.m_oCurrentQuestion.QuestionID.ToString();
                DataRow[] drs = m_oDSQuestions.Tables[0].Select(sFilterExpr);
                // An empty match leaves the fields as they were and disables Save and Answers.
                if (drs.Length > 0)
                {
                    // BackendName is cast without a DBNull check, so the row must carry a value.
                    this.txtName.Text = (string)drs[0]["DisplayName"];
                    this.txtBackendName.Text = (string)drs[0]["BackendName"];
                    this.cboQType.SelectedIndex = Convert.ToInt32(drs[0]["QuestionType"]);
                    // Bit columns convert to 0 or 1, which map to the no and yes items of the
                    // combo.
                    this.cboConvert.SelectedIndex = Convert.ToInt32(drs[0]["ConvertUOM"]);
                    this.cboVisible.SelectedIndex = Convert.ToInt32(drs[0]["Visible"]);
                    this.txtOrder.Text = Convert.ToString(drs[0]["QuestionOrder"]);
                    if (drs[0]["DefaultAnswer"] != DBNull.Value)
                        this.txtDefaultAnswer.Text = Convert.ToString(drs[0]["DefaultAnswer"]);
                    else
                        this.txtDefaultAnswer.Text = "";
                    if (drs[0]["IncludeInAttributeDisplay"] != DBNull.Value)
                        this.cboAttrDisplay.SelectedIndex = Convert.ToInt32(drs[0]["IncludeInAttributeDisplay"]);
                    else
                        this.cboAttrDisplay.SelectedIndex = 0;
                    if (drs[0]["ConsistencyCheck"] != DBNull.Value)
                        this.cmboAttrInconCheck.SelectedIndex = Convert.ToInt32(drs[0]["ConsistencyCheck"]);
                    else
                        this.cmboAttrInconCheck.SelectedIndex = 0;

                    if (drs[0]["ConsistencyCheckLockedForExternal"] != DBNull.Value)
                        this.cmboInconCheckLockedForExtern.SelectedIndex = Convert.ToInt32(drs[0]["ConsistencyCheckLockedForExternal"]);
                    else
                        this.cmboInconCheckLockedForExtern.SelectedIndex = 0;

                    ctlLinkedProductGroups.Clear();
                    // The question's own ID is passed so the control loads the links stored for
                    // it.
                    ctlLinkedProductGroups.Initialize(
                        m_AO, LinkedObjectsForProductGroups.RoomQuestion, m_oCurrentQuestion.QuestionID, ProductGroupTypes.ByName);
                    // The Answers button is off for question types at combo index 1 and 2.
                    btnAnswers.Enabled = (cboQType.SelectedIndex == 1 || cboQType.SelectedIndex == 2) ? false : true;
                }
                else
                {
                    this.btnSave.Enabled = false;
                    this.btnAnswers.Enabled = false;
                }

            }
            else
                RestoreDefaults();
            // Filling the fields raises change events that mark the form dirty, so the flag is
            // reset once the fields hold stored values.
            this.m_bDirty = false;
        }

        /// <summary>
        /// The question type change marks the form dirty like any field edit.
        /// </summary>
        private void cboQType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            MakeDirty();
            // The button is also off with nothing selected, because FormRoomQsToAs needs an
            // existing QuestionID.
            btnAnswers.Enabled = (this.cboQType.SelectedIndex == 1 || this.cboQType.SelectedIndex == 2 || this.lstQuestions.SelectedItem == null) ? false : true;
        }

        #endregion Combobox Events

        #region Button Events

        /// <summary>
        /// SaveQuestion's reload already clears m_bDirty on success. A failed required check
        /// returns false and leaves it set.
        /// </summary>
        private void btnSave_Click(object sender, System.EventArgs e)
        {
            if (SaveQuestion())
                this.m_bDirty = false;
        }

        /// <summary>
        /// CheckDirty may save and reload, which reselects the saved question. The dialog then
        /// opens for whatever is selected after that.
        /// </summary>
        private void btnAnswers_Click(object sender, System.EventArgs e)
        {
            // Pending edits are offered for saving before the answers dialog opens.
            CheckDirty();
            if (this.lstQuestions.SelectedItem != null)
            {
                FormRoomQsToAs frm = new FormRoomQsToAs(((RoomQuestion)lstQuestions.SelectedItem).QuestionID, m_AO);
                frm.ShowDialog(this);
                // A form shown with ShowDialog is not disposed when it closes, so it is disposed
                // here.
                frm.Dispose();
            }
        }

        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            CheckDirty();
            // A failed save leaves the form dirty, so the current edits stay on screen.
            if (m_bDirty)
                return;
            // Changing the index already triggers RestoreDefaults through the handler. The
            // explicit call covers the case where the index was already -1 and no event fires.
            this.lstQuestions.SelectedIndex = -1;
            RestoreDefaults();
        }

        /// <summary>
        /// The list is reloaded only when a deletion actually happened.
        /// </summary>
        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            if (DeleteQuestion())
            {
                // Reloading with -1 leaves the editor blank. The first remaining question is then
                // selected, if there is one.
                LoadQuestions(-1);
                this.m_bDirty = false;
                // Selecting index 0 runs the selection handler, which fills the fields for that
                // question.
                if (lstQuestions.Items.Count > 0)
                    this.lstQuestions.SelectedIndex = 0;
                lstQuestions.Focus();
                this.m_bDirty = false;
            }
        }

        private void btnClose_Click(object sender, System.EventArgs e)
        {
            // The form closes only when nothing is left unsaved or the user has saved or
            // discarded.
            CheckDirty();
            if (m_bDirty)
                return;
            // Setting DialogResult closes the form when it is shown with ShowDialog.
            this.DialogResult = DialogResult.OK;
        }
        #endregion Button Events

        #region Control Events

        /// <summary>
        /// Shared by the text boxes and yes/no combos. For example, cboAttrDisplay at 1 and
        /// cmboAttrInconCheck at 1 enable both consistency combos, while cboAttrDisplay at 0
        /// disables both whatever the check holds.
        /// </summary>
        private void MakeDirty(object sender, EventArgs e)
        {
            MakeDirty();
            // The consistency check applies only when cboAttrDisplay is at index 1. The
            // locked-for-external option applies only when the check is also at index 1.
            var showInconCheck = cboAttrDisplay.SelectedIndex == 1;
            cmboAttrInconCheck.Enabled = showInconCheck;
            cmboInconCheckLockedForExtern.Enabled = showInconCheck && cmboAttrInconCheck.SelectedIndex == 1;
        }

        /// <summary>
        /// Edits to product group links count as unsaved changes, like field edits.
        /// </summary>
        private void ctlLinkedProductGroups_DirtyControl()
        {
            MakeDirty();
        }

        /// <summary>
        /// ValidateTxtOrder and ValidateTxtName signal failure by throwing, and the exception
        /// message becomes the error text next to the box.
        /// </summary>
        private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            TextBox txt = sender as TextBox;
            try
            {
                // Three text boxes share this handler. txtOrder gets the order rule, and txtName
                // and txtBackendName both get the name rule.
                if (txt.Name == "txtOrder")
                    Validation.ValidateTxtOrder(txt.Text);
                else
                    Validation.ValidateTxtName(txt.Text);
            }
            catch (Exception ex)
            {
                // Cancelling keeps focus in the box until its text passes.
                e.Cancel = true;
                // Selecting the whole text lets the user type over the rejected value.
                txt.Select(0, txt.Text.Length);
                errorProvider.SetError(txt, ex.Message);
            }
        }

        private void txtName_Validated(object sender, System.EventArgs e)
        {
            TextBox txt = sender as TextBox;
            // Passing validation clears any earlier error mark on the box.
            errorProvider.SetError(txt, "");

            // Of the three boxes that share this handler, only txtName resets the product group
            // control.
            if (txt.Name == "txtName")
            {
                // For an unsaved question, the product group control is reset with ID -1 once the
                // name is valid.
                if (this.lstQuestions.SelectedItem == null)
                {
                    ctlLinkedProductGroups.Clear();
                    ctlLinkedProductGroups.Initialize(
                        this.m_AO, LinkedObjectsForProductGroups.RoomQuestion, -1, ProductGroupTypes.ByName);
                }
            }

        }
        #endregion Control Events
        #endregion Events

        /// <summary>
        /// Adds a typed parameter and sets its value. Each parameter name may be added only once
        /// per command.
        /// </summary>
        private void CreateParams(SqlCommand Command, string PropertyName,
            SqlDbType Type, object Value)
        {
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;

        }

        /// <summary>
        /// Fields are checked in the order backend name, display name, then order. Only the first
        /// empty field is reported and focused.
        /// </summary>
        private bool CheckRequired()
        {
            // Trim makes whitespace-only text count as empty.
            if (txtBackendName.Text == null || txtBackendName.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, Strings.BackendNameRequired, this.Text, MessageBoxButtons.OK);
                txtBackendName.Focus();
                return false;
            }
            if (txtName.Text == null || txtName.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, Strings.DisplayNameRequired, this.Text, MessageBoxButtons.OK);
                txtName.Focus();
                return false;
            }
            if (txtOrder.Text == null || txtOrder.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, Strings.EnterValueForOrderField, this.Text, MessageBoxButtons.OK);
                txtOrder.Focus();
                return false;
            }
            return true;
        }

        #region Windows Form Designer generated code 
        /// <summary> Clean up any resources being used. </summary>
        protected override void Dispose(bool disposing)
        {
            // components owns errorProvider, so disposing it releases that provider.
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: positions and texts come from the resource file through ApplyResources.
        /// Each yes/no combo gets two resource strings whose order fixes the index saved as false
        /// or true.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormRoomQuestions));
            this.lstQuestions = new System.Windows.Forms.ListBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.pnlData = new System.Windows.Forms.Panel();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.pnlQuestionData = new System.Windows.Forms.Panel();
            this.cmboInconCheckLockedForExtern = new System.Windows.Forms.ComboBox();
            this.cmboAttrInconCheck = new System.Windows.Forms.ComboBox();
            this.lblConsistencyCheck = new System.Windows.Forms.Label();
            this.lblConCheckLockedExtern = new System.Windows.Forms.Label();
            this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.cboAttrDisplay = new System.Windows.Forms.ComboBox();
            this.lblQType = new System.Windows.Forms.Label();
            this.lblAttributeDisplay = new System.Windows.Forms.Label();
            this.cboQType = new System.Windows.Forms.ComboBox();
            this.txtDefaultAnswer = new System.Windows.Forms.TextBox();
            this.lblConvert = new System.Windows.Forms.Label();
            this.lblDefaultAnswer = new System.Windows.Forms.Label();
            this.lblVisible = new System.Windows.Forms.Label();
            this.txtBackendName = new System.Windows.Forms.TextBox();
            this.cboConvert = new System.Windows.Forms.ComboBox();
            this.lblBackendName = new System.Windows.Forms.Label();
            this.cboVisible = new System.Windows.Forms.ComboBox();
            this.lblOrder = new System.Windows.Forms.Label();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.pnlQuestionButtons = new System.Windows.Forms.Panel();
            this.btnAnswers = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.pnlFormButtons = new System.Windows.Forms.Panel();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.pnlData.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.pnlQuestionData.SuspendLayout();
            this.pnlQuestionButtons.SuspendLayout();
            this.pnlFormButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // lstQuestions
            // 
            resources.ApplyResources(this.lstQuestions, "lstQuestions");
            this.lstQuestions.FormattingEnabled = true;
            this.lstQuestions.Name = "lstQuestions";
            this.lstQuestions.SelectedIndexChanged += new System.EventHandler(this.lstQuestions_SelectedIndexChanged);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // pnlData
            // 
            resources.ApplyResources(this.pnlData, "pnlData");
            this.pnlData.Controls.Add(this.splitContainer1);
            this.pnlData.Name = "pnlData";
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.lstQuestions);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.pnlQuestionData);
            this.splitContainer1.Panel2.Controls.Add(this.pnlQuestionButtons);
            // 
            // pnlQuestionData
            // 
            resources.ApplyResources(this.pnlQuestionData, "pnlQuestionData");
            this.pnlQuestionData.Controls.Add(this.cmboInconCheckLockedForExtern);
            this.pnlQuestionData.Controls.Add(this.cmboAttrInconCheck);
            this.pnlQuestionData.Controls.Add(this.lblConsistencyCheck);
            this.pnlQuestionData.Controls.Add(this.lblConCheckLockedExtern);
            this.pnlQuestionData.Controls.Add(this.ctlLinkedProductGroups);
            this.pnlQuestionData.Controls.Add(this.txtName);
            this.pnlQuestionData.Controls.Add(this.lblName);
            this.pnlQuestionData.Controls.Add(this.cboAttrDisplay);
            this.pnlQuestionData.Controls.Add(this.lblQType);
            this.pnlQuestionData.Controls.Add(this.lblAttributeDisplay);
            this.pnlQuestionData.Controls.Add(this.cboQType);
            this.pnlQuestionData.Controls.Add(this.txtDefaultAnswer);
            this.pnlQuestionData.Controls.Add(this.lblConvert);
            this.pnlQuestionData.Controls.Add(this.lblDefaultAnswer);
            this.pnlQuestionData.Controls.Add(this.lblVisible);
            this.pnlQuestionData.Controls.Add(this.txtBackendName);
            this.pnlQuestionData.Controls.Add(this.cboConvert);
            this.pnlQuestionData.Controls.Add(this.lblBackendName);
            this.pnlQuestionData.Controls.Add(this.cboVisible);
            this.pnlQuestionData.Controls.Add(this.lblOrder);
            this.pnlQuestionData.Controls.Add(this.txtOrder);
            this.pnlQuestionData.Name = "pnlQuestionData";
            // 
            // cmboInconCheckLockedForExtern
            // 
            resources.ApplyResources(this.cmboInconCheckLockedForExtern, "cmboInconCheckLockedForExtern");
            this.cmboInconCheckLockedForExtern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmboInconCheckLockedForExtern.Items.AddRange(new object[] {
            resources.GetString("cmboInconCheckLockedForExtern.Items"),
            resources.GetString("cmboInconCheckLockedForExtern.Items1")});
            this.cmboInconCheckLockedForExtern.Name = "cmboInconCheckLockedForExtern";
            this.cmboInconCheckLockedForExtern.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // cmboAttrInconCheck
            // 
            resources.ApplyResources(this.cmboAttrInconCheck, "cmboAttrInconCheck");
            this.cmboAttrInconCheck.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmboAttrInconCheck.Items.AddRange(new object[] {
            resources.GetString("cmboAttrInconCheck.Items"),
            resources.GetString("cmboAttrInconCheck.Items1")});
            this.cmboAttrInconCheck.Name = "cmboAttrInconCheck";
            this.cmboAttrInconCheck.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // lblConsistencyCheck
            // 
            resources.ApplyResources(this.lblConsistencyCheck, "lblConsistencyCheck");
            this.lblConsistencyCheck.Name = "lblConsistencyCheck";
            // 
            // lblConCheckLockedExtern
            // 
            resources.ApplyResources(this.lblConCheckLockedExtern, "lblConCheckLockedExtern");
            this.lblConCheckLockedExtern.Name = "lblConCheckLockedExtern";
            // 
            // ctlLinkedProductGroups
            // 
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            this.ctlLinkedProductGroups.DirtyControl += new WeltaRiaEditor.ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // cboAttrDisplay
            // 
            resources.ApplyResources(this.cboAttrDisplay, "cboAttrDisplay");
            this.cboAttrDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAttrDisplay.Items.AddRange(new object[] {
            resources.GetString("cboAttrDisplay.Items"),
            resources.GetString("cboAttrDisplay.Items1")});
            this.cboAttrDisplay.Name = "cboAttrDisplay";
            this.cboAttrDisplay.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // lblQType
            // 
            resources.ApplyResources(this.lblQType, "lblQType");
            this.lblQType.Name = "lblQType";
            // 
            // lblAttributeDisplay
            // 
            resources.ApplyResources(this.lblAttributeDisplay, "lblAttributeDisplay");
            this.lblAttributeDisplay.Name = "lblAttributeDisplay";
            // 
            // cboQType
            // 
            resources.ApplyResources(this.cboQType, "cboQType");
            this.cboQType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboQType.Name = "cboQType";
            this.cboQType.SelectedIndexChanged += new System.EventHandler(this.cboQType_SelectedIndexChanged);
            // 
            // txtDefaultAnswer
            // 
            resources.ApplyResources(this.txtDefaultAnswer, "txtDefaultAnswer");
            this.txtDefaultAnswer.Name = "txtDefaultAnswer";
            this.txtDefaultAnswer.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // lblConvert
            // 
            resources.ApplyResources(this.lblConvert, "lblConvert");
            this.lblConvert.Name = "lblConvert";
            // 
            // lblDefaultAnswer
            // 
            resources.ApplyResources(this.lblDefaultAnswer, "lblDefaultAnswer");
            this.lblDefaultAnswer.Name = "lblDefaultAnswer";
            // 
            // lblVisible
            // 
            resources.ApplyResources(this.lblVisible, "lblVisible");
            this.lblVisible.Name = "lblVisible";
            // 
            // txtBackendName
            // 
            resources.ApplyResources(this.txtBackendName, "txtBackendName");
            this.txtBackendName.Name = "txtBackendName";
            this.txtBackendName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtBackendName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtBackendName.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // cboConvert
            // 
            resources.ApplyResources(this.cboConvert, "cboConvert");
            this.cboConvert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboConvert.Items.AddRange(new object[] {
            resources.GetString("cboConvert.Items"),
            resources.GetString("cboConvert.Items1")});
            this.cboConvert.Name = "cboConvert";
            this.cboConvert.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // lblBackendName
            // 
            resources.ApplyResources(this.lblBackendName, "lblBackendName");
            this.lblBackendName.Name = "lblBackendName";
            // 
            // cboVisible
            // 
            resources.ApplyResources(this.cboVisible, "cboVisible");
            this.cboVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboVisible.Items.AddRange(new object[] {
            resources.GetString("cboVisible.Items"),
            resources.GetString("cboVisible.Items1")});
            this.cboVisible.Name = "cboVisible";
            this.cboVisible.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // lblOrder
            // 
            resources.ApplyResources(this.lblOrder, "lblOrder");
            this.lblOrder.Name = "lblOrder";
            // 
            // txtOrder
            // 
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtOrder.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // pnlQuestionButtons
            // 
            this.pnlQuestionButtons.Controls.Add(this.btnAnswers);
            this.pnlQuestionButtons.Controls.Add(this.btnAdd);
            this.pnlQuestionButtons.Controls.Add(this.btnSave);
            resources.ApplyResources(this.pnlQuestionButtons, "pnlQuestionButtons");
            this.pnlQuestionButtons.Name = "pnlQuestionButtons";
            // 
            // btnAnswers
            // 
            resources.ApplyResources(this.btnAnswers, "btnAnswers");
            this.btnAnswers.Name = "btnAnswers";
            this.btnAnswers.Click += new System.EventHandler(this.btnAnswers_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // pnlFormButtons
            // 
            this.pnlFormButtons.Controls.Add(this.btnClose);
            this.pnlFormButtons.Controls.Add(this.btnDelete);
            resources.ApplyResources(this.pnlFormButtons, "pnlFormButtons");
            this.pnlFormButtons.Name = "pnlFormButtons";
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            // 
            // FormRoomQuestions
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlData);
            this.Controls.Add(this.pnlFormButtons);
            this.Name = "FormRoomQuestions";
            this.ShowInTaskbar = false;
            this.pnlData.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.pnlQuestionData.ResumeLayout(false);
            this.pnlQuestionData.PerformLayout();
            this.pnlQuestionButtons.ResumeLayout(false);
            this.pnlFormButtons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
