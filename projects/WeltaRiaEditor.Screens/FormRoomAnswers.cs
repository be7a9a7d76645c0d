/*
 * Edits the answers of one room question in a modal form. LoadAnswers runs a stored procedure into
 * a DataSet and lists each row as a RoomAnswer; selecting an item copies that answer's row into
 * the detail fields and the linked product group control. SaveAnswer sends the fields to another
 * stored procedure, saves the product groups and reloads the list. The flags m_bDirty,
 * m_bInLoading and m_bInSaving are shared by every handler: edits set the first, and the other two
 * stop filling or saving from marking edits or prompting to save. Selecting another answer, adding
 * and closing all call CheckDirty first.
 */
namespace WeltaRiaEditor
{
    #region Using directives

    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Windows.Forms;

    using TormeVex.ProductGroups;
    using WeltaRiaEditor.ProductGroups;
    using System.Data.SqlClient;

    #endregion

    public partial class FormRoomAnswers : Form
    {
        #region private data...

        /// <summary>
        /// Supplies the icon, the open SQL connection, the delete routine and the data access
        /// passed on to the product group control.
        /// </summary>
        private EditorAppObject m_AO;
        /// <summary>
        /// True once the user has changed a field or a product group link since the last load, save
        /// or selection; most actions that leave the current answer check it first.
        /// </summary>
        private bool m_bDirty;
        /// <summary>
        /// While true, MakeDirty ignores change events and CheckDirty does not prompt, so filling
        /// the fields from data is not taken as user edits.
        /// </summary>
        private bool m_bInLoading;
        private bool m_bInSaving;
        /// <summary>
        /// Holds the rows from the last load; table 0 is read both to build the list and, by
        /// AnswerID filter, to fill the fields of the selected answer.
        /// </summary>
        private DataSet m_oDSAnswers;
        private int m_iQuestionID;
        /// <summary>
        /// The answer whose data is in the fields, or null when the fields describe a new answer,
        /// in which case SaveAnswer sends -1 as the ID.
        /// </summary>
        private RoomAnswer m_oCurrentAnswer;

        #endregion

        #region Constructor

        /// <summary>
        /// AnswerID picks the answer to select after the first load, with -1 selecting none;
        /// QuestionID fixes the question whose answers this form lists and edits.
        /// </summary>
        public FormRoomAnswers(int AnswerID, int QuestionID, EditorAppObject AO)
        {
            // Setup the app object
            this.m_AO = AO;

            this.m_iQuestionID = QuestionID;
            this.InitializeComponent();
            if (this.m_AO != null && this.m_AO.AppIcon != null)
            {
                this.Icon = this.m_AO.AppIcon;
            }

            this.StartPosition = FormStartPosition.CenterParent;
            this.ShowInTaskbar = false;

            // Both minimum sizes are taken from the designer layout so the splitter cannot move
            // while the width holds: for a width of 600, distance 200 and splitter width 4, Panel1
            // must stay at least 200 and Panel2 at least 396, which fills all 600.
            this.splitContainer1.Panel1MinSize = this.splitContainer1.SplitterDistance;
            this.splitContainer1.Panel2MinSize = this.splitContainer1.Width -
                                                 this.splitContainer1.SplitterDistance -
                                                 this.splitContainer1.SplitterWidth;

            this.Initialize(AnswerID);
        }

        /// <summary>
        /// Loads and selects, then clears the dirty flag so the text set during loading does not
        /// count as an edit.
        /// </summary>
        private void Initialize(int iAnswerIDToSelect)
        {
            this.LoadAnswers(iAnswerIDToSelect);
            this.lstAnswers.Focus();
            this.m_bDirty = false;
        }

        #endregion

        #region event handlers

        #region General Events

        /// <summary>
        /// Rebuilds the list from the database and selects the answer with the given ID, if one is
        /// listed; the whole body runs under m_bInLoading so selection and text changes neither
        /// prompt nor mark the form dirty.
        /// </summary>
        private void LoadAnswers(int iAnswerIDToSelect)
        {
            this.m_bInLoading = true;
            RoomAnswer oAnswer;

            //load all items from the underlying data
            using (SqlConnection oCN = this.m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand oCMD = new SqlCommand("LoadRoomAnswersByRoomQuestion", oCN))
                {
                    oCMD.CommandType = CommandType.StoredProcedure;
                    oCMD.CommandTimeout = 900;

                    // The question ID is the only filter, so the list holds every answer stored
                    // for that one question.
                    CreateParams(oCMD, "@QuestionID", SqlDbType.Int, this.m_iQuestionID);
                    SqlDataAdapter oDA = new SqlDataAdapter(oCMD);
                    this.m_oDSAnswers = new DataSet();

                    oDA.Fill(this.m_oDSAnswers, "RoomAnswers");
                }
            }

            this.lstAnswers.BeginUpdate();
            this.lstAnswers.Items.Clear();
            if (this.m_oDSAnswers.Tables[0].Rows.Count > 0)
            {
                //iterate through the loaded answer rows
                foreach (DataRow oRow in this.m_oDSAnswers.Tables[0].Rows)
                {
                    oAnswer = new RoomAnswer();
                    oAnswer.AnswerID = Convert.ToInt32(oRow["AnswerID"]);
                    oAnswer.DisplayName = (string) oRow["DisplayName"];
                    this.lstAnswers.Items.Add(oAnswer);
                    if (oAnswer.AnswerID == iAnswerIDToSelect)
                    {
                        // Setting SelectedItem raises SelectedIndexChanged, which fills the fields
                        // from this answer's row while loading is still flagged.
                        this.lstAnswers.SelectedItem = oAnswer;
                    }
                }

                // With -1 no item was matched, so the fields are reset to a blank new answer
                // rather than keeping the previous answer's values.
                if (iAnswerIDToSelect == -1)
                {
                    this.RestoreDefaults();
                }
            }
            else
            {
                this.RestoreDefaults();
            }

            this.lstAnswers.EndUpdate();
            this.m_bInLoading = false;
        }

        /// <summary>
        /// Returns true when nothing needed saving or the save finished, and false when a required
        /// field is missing; on success it shows a message and reloads the list with the saved
        /// answer selected.
        /// </summary>
        private bool SaveAnswer()
        {
            if (!this.m_bDirty)
            {
                return true;
            }

            if (!this.CheckRequired())
            {
                return false;
            }

            // Keeps CheckDirty from prompting while the reload at the end changes the selection.
            this.m_bInSaving = true;
            float fVal;
            int iAnswerID = -1;

            if (this.m_oCurrentAnswer != null)
            {
                iAnswerID = this.m_oCurrentAnswer.AnswerID;
            }
            using (SqlConnection oCN = this.m_AO.GetOpenBrandPPConnection())
            {
                using (SqlCommand oCMD = new SqlCommand("AddEditRoomAnswers", oCN))
                {
                    oCMD.CommandType = CommandType.StoredProcedure;
                    oCMD.CommandTimeout = 900;
                    this.CreateParams(oCMD, "@QuestionID", SqlDbType.Int, this.m_iQuestionID);
                    this.CreateParams(oCMD, "@AnswerID", SqlDbType.Int, iAnswerID);
                    // The combo index is stored as the bit: index 0 sends false and index 1 sends
                    // true, matching how the index is read back from the Visible column.
                    this.CreateParams(oCMD, "@Visible", SqlDbType.Bit, Convert.ToBoolean(this.cboVisible.SelectedIndex));
                    this.CreateParams(oCMD, "@DisplayName", SqlDbType.NVarChar, this.txtName.Text);
                    this.CreateParams(oCMD, "@BackendName", SqlDbType.NVarChar, this.txtBackendName.Text);
                    this.CreateParams(oCMD, "@StringValue", SqlDbType.NVarChar, this.txtSVal.Text);

                    // A value that does not parse, such as an empty box or "abc", is sent as NULL
                    // instead of stopping the save.
                    if (float.TryParse(this.txtFVal.Text, out fVal))
                    {
                        this.CreateParams(oCMD, "@FloatValue", SqlDbType.Float, fVal);
                    }
                    else
                    {
                        this.CreateParams(oCMD, "@FloatValue", SqlDbType.Float, DBNull.Value);
                    }

                    // Only emptiness of the order is checked by CheckRequired; the conversion here
                    // expects digits, which txt_Validating checks while the box is being left.
                    this.CreateParams(oCMD, "@AnswerOrder", SqlDbType.Int, Convert.ToInt32(this.txtOrder.Text));

                    this.CreateParams(oCMD, "@HelpImage", SqlDbType.NVarChar, this.txtHelpImage.Text);
                    this.CreateParams(oCMD, "@HelpDescription", SqlDbType.NVarChar, this.txtHelpDescription.Text);

                    using (SqlDataReader oReader = oCMD.ExecuteReader())
                    {
                        // The procedure returns the answer's ID; a value different from the one
                        // sent, as when -1 was sent for a new answer, is passed to the product
                        // group control so its links are saved under the new ID.
                        if (oReader.Read() && (iAnswerID != Convert.ToInt32(oReader["AnswerID"])))
                        {
                            //This is an add.  Need to Save the Product Groups
                            iAnswerID = Convert.ToInt32(oReader["AnswerID"]);
                            this.ctlLinkedProductGroups.ObjectIDInt = iAnswerID;
                        }
                    }
                }
            }

            // Runs after the answer row is written so that a new answer already has its ID when
            // the links are saved.
            this.ctlLinkedProductGroups.SaveData();

            this.m_bInSaving = false;
            MessageBox.Show(this, Strings.SaveSucceeded, this.Text);
            // Reloading picks up the stored values, including the new answer's list entry, and
            // reselects the saved answer.
            this.LoadAnswers(iAnswerID);
            return true;
        }

        /// <summary>
        /// Deletes the selected answer only after the user confirms by name; returns false when
        /// nothing is selected or the user answers No, so the caller leaves the list alone.
        /// </summary>
        private bool DeleteAnswer()
        {
            bool bDeleted = false;
            if (this.lstAnswers.SelectedItem != null)
            {
                RoomAnswer oAnswer = (RoomAnswer) this.lstAnswers.SelectedItem;
                if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, oAnswer.DisplayName), this.Text, MessageBoxButtons.YesNo) ==
                    DialogResult.Yes)
                {
                    this.m_AO.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.RoomQuestions, Guid.Empty, oAnswer.AnswerID);
                    bDeleted = true;
                }
            }

            return bDeleted;
        }

        /// <summary>
        /// Offers to save unsaved edits; after a successful save or a No the dirty flag is cleared,
        /// but a save stopped by CheckRequired leaves it set, which callers read as a reason to
        /// stay on the current answer.
        /// </summary>
        private void CheckDirty()
        {
            if (this.m_bDirty && !this.m_bInSaving && !this.m_bInLoading)
            {
                DialogResult diaResult = MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo);
                if (diaResult == DialogResult.Yes)
                {
                    if (this.SaveAnswer())
                    {
                        this.m_bDirty = false;
                    }
                }
                else
                {
                    this.m_bDirty = false;
                    // Declining reloads the selected answer's stored values into the fields, or
                    // blank defaults when nothing is selected, discarding the edits.
                    this.lstAnswers_SelectedIndexChanged(null, null);
                }
            }
        }

        /// <summary>
        /// Used by every field's change event and by the product group control, so edits made while
        /// loading are never recorded.
        /// </summary>
        private void MakeDirty()
        {
            if (!this.m_bInLoading)
            {
                this.m_bDirty = true;
            }
        }

        private void MakeDirty(object sender, EventArgs e)
        {
            this.MakeDirty();
        }

        /// <summary>
        /// Clears every field to the state of a new, unsaved answer; it flags loading itself so
        /// these changes do not mark the form dirty.
        /// </summary>
        private void RestoreDefaults()
        {
            this.m_bInLoading = true;
            this.txtName.Text = "";
            this.txtBackendName.Text = "";
            this.txtSVal.Text = "";
            this.txtFVal.Text = "";
            this.txtOrder.Text = "";
            // Index 1 is saved as Visible = true, so new answers start visible.
            this.cboVisible.SelectedIndex = 1;
            this.txtHelpImage.Text = "";
            this.txtHelpDescription.Text = "";
            this.lstAnswers.SelectedItem = null;
            // Clearing the current answer makes the next save send -1, which SaveAnswer treats as
            // an add.
            this.m_oCurrentAnswer = null;
            this.ctlLinkedProductGroups.Clear();
            this.m_bInLoading = false;
        }

        #endregion

        #region Answer Buttons

        private void btnSave_Click(object sender, EventArgs e)
        {
            if (this.SaveAnswer())
            {
                this.m_bDirty = false;
            }
        }

        /// <summary>
        /// Stays on the current answer when the user chose to save but a required field was
        /// missing, leaving the edits in place.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            this.CheckDirty();
            if (this.m_bDirty)
            {
                return;
            }
            this.lstAnswers.SelectedIndex = -1;
            this.RestoreDefaults();
        }

        #endregion

        #region Form Buttons...

        /// <summary>
        /// After a delete the list is reloaded with no selection and then the first answer, if any,
        /// is selected, which fills the fields through SelectedIndexChanged.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (DeleteAnswer())
            {
                LoadAnswers(-1);
                this.m_bDirty = false;

                //Make sure something is selected (if there is something to select)...
                if (this.lstAnswers.Items.Count > 0)
                {
                    this.lstAnswers.SelectedIndex = 0;
                }
                this.lstAnswers.Focus();
                this.m_bDirty = false;
            }
        }

        /// <summary>
        /// Setting DialogResult closes the modal form; the earlier return keeps it open while
        /// unsaved edits remain.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.CheckDirty();
            if (this.m_bDirty)
            {
                return;
            }
            DialogResult = DialogResult.OK;
        }

        #endregion

        #region Events on list of all items on left column

         /// <summary>
         /// Runs both for user selection and when called by CheckDirty to discard edits, where
         /// sender and e are null.
         /// </summary>
         private void lstAnswers_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.CheckDirty();
            if (this.m_bDirty && !this.m_bInLoading && !this.m_bInSaving)
            {
                // The failed save keeps the edits, so the list goes back to the answer they
                // belong to.
                this.lstAnswers.SelectedIndexChanged -= new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
                this.lstAnswers.SelectedItem = this.m_oCurrentAnswer;
                this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
                return;
            }

            if (this.lstAnswers.SelectedItem != null)
            {
                this.m_oCurrentAnswer = (RoomAnswer) this.lstAnswers.SelectedItem;
                this.btnSave.Enabled = true;
                // Builds a DataTable filter such as "AnswerID = 12" to find the selected answer's
                // row in the loaded data.
                string sFilter = "AnswerID = " + this.m_oCurrentAnswer.AnswerID;
                DataRow[] oaRow = this.m_oDSAnswers.Tables[0].Select(sFilter);
                if (oaRow.Length > 0)
                {
                    this.txtName.Text = (string) oaRow[0]["DisplayName"];
                    this.txtSVal.Text = Convert.ToString(oaRow[0]["StringValue"]);
                    this.txtFVal.Text = Convert.ToString(oaRow[0]["FloatValue"]);
                    this.txtOrder.Text = Convert.ToString(oaRow[0]["AnswerOrder"]);
                    // The stored bit becomes the combo index, 0 for false and 1 for true.
                    this.cboVisible.SelectedIndex = Convert.ToInt32(oaRow[0]["Visible"]);

                    if (!oaRow[0].IsNull("HelpImage"))
                    {
                        this.txtHelpImage.Text = (string)oaRow[0]["HelpImage"];
                    }
                    else
                    {
                        this.txtHelpImage.Text = "";
                    }

                    if (!oaRow[0].IsNull("HelpDescription"))
                    {
                        this.txtHelpDescription.Text = (string)oaRow[0]["HelpDescription"];
                    }
                    else
                    {
                        this.txtHelpDescription.Text = "";
                    }
                    if (!oaRow[0].IsNull("BackendName"))
                    {
                        this.txtBackendName.Text = Convert.ToString(oaRow[0]["BackendName"]);
                    }
                    else
                    {
                        this.txtBackendName.Text = "";
                    }

                    this.ctlLinkedProductGroups.Clear();
                    // Loads the product groups linked to this answer, so the control's later
                    // SaveData writes under the same ID.
                    this.ctlLinkedProductGroups.Initialize(this.m_AO,
                        LinkedObjectsForProductGroups.Answer,
                        this.m_oCurrentAnswer.AnswerID,
                        ProductGroupTypes.Product
                    );
                }
                else
                {
                    // An answer in the list without a matching loaded row cannot be saved from
                    // here.
                    this.btnSave.Enabled = false;
                }
            }
            else
            {
                this.RestoreDefaults();
            }
            // Setting the texts above raised MakeDirty outside loading, so the flag is cleared
            // again to mark the freshly shown values as unchanged.
            this.m_bDirty = false;
        }

        #endregion

        private void ctlLinkedProductGroups_DirtyControl()
        {
            this.MakeDirty();
        }

        #region text Events

        /// <summary>
        /// Each Validation call is taken to throw on bad input; the exception message is shown next
        /// to the box and cancelling keeps focus there with the text selected. Boxes not named in
        /// the switch are not checked.
        /// </summary>
        private void txt_Validating(object sender, CancelEventArgs e)
        {
            TextBox oTXT = sender as TextBox;
            try
            {
                switch (oTXT.Name)
                {
                    case "txtOrder":
                        Validation.ValidateTxtOrder(oTXT.Text);
                        break;

                    case "txtName":
                        Validation.ValidateTxtName(oTXT.Text);
                        break;

                    // The backend name is checked with the same rule as the display name.
                    case "txtBackendName":
                        Validation.ValidateTxtName(oTXT.Text);
                        break;

                    case "txtSVal":
                        Validation.ValidateTxtSVal(oTXT.Text);
                        break;

                    case "txtFVal":
                        Validation.ValidateTxtFVal(oTXT.Text);
                        break;
                }
            }
            catch (Exception ex)
            {
                //Handle the exception.
                e.Cancel = true;
                oTXT.Select(0, oTXT.Text.Length);
                this.errorProvider.SetError(oTXT, ex.Message);
            }
        }

        /// <summary>
        /// Runs only after validation passed, so it clears any error shown for the box.
        /// </summary>
        private void txt_Validated(object sender, EventArgs e)
        {
            TextBox oTXT = sender as TextBox;
            this.errorProvider.SetError(oTXT, "");

            //Set up the Answer for Product Group linking...

            if ((oTXT.Name == "txtName") && (this.lstAnswers.SelectedItem == null) )
            {
                // For a new answer the control is set up with ID -1 once a name is entered, so
                // groups can be linked before the answer has an ID; SaveAnswer supplies the real
                // ID after the insert.
                this.ctlLinkedProductGroups.Clear();
                this.ctlLinkedProductGroups.Initialize(this.m_AO,
                    LinkedObjectsForProductGroups.Answer, -1, ProductGroupTypes.Product);
            }
        }

        #endregion text Events

        #endregion

        #region Helper Methods

        /// <summary>
        /// Adds a typed parameter; for the three string types an empty string is sent as NULL, so
        /// "" in txtSVal stores NULL. Those types expect a string Value, as every call here passes
        /// a Text.
        /// </summary>
        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            Command.Parameters.Add(PropertyName, Type);
            switch (Type)
            {
                case SqlDbType.NVarChar:
                case SqlDbType.VarChar:
                case SqlDbType.Text:

                    if (((string) Value).Length == 0)
                    {
                        Command.Parameters[PropertyName].Value = DBNull.Value;
                        return;
                    }
                    break;
            }

            Command.Parameters[PropertyName].Value = Value;
        }

        /// <summary>
        /// Checks in order backend name, display name, a string or numeric value, then order, and
        /// stops at the first gap by showing a message and focusing that box. Text of only spaces
        /// counts as empty; an empty string value with a numeric value of "2.5" passes.
        /// </summary>
        private bool CheckRequired()
        {
            if (this.txtBackendName.Text == null || this.txtBackendName.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, Strings.BackendNameRequired, this.Text, MessageBoxButtons.OK);
                this.txtBackendName.Focus();
                return false;
            }

            if (this.txtName.Text == null || this.txtName.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, Strings.DisplayNameRequired, this.Text, MessageBoxButtons.OK);
                this.txtName.Focus();
                return false;
            }

            if ((this.txtSVal.Text == null || this.txtSVal.Text.Trim().Length == 0) &&
                (this.txtFVal.Text == null || this.txtFVal.Text.Trim().Length == 0))
            {
                MessageBox.Show(this,
                                "You must enter in either a string value or a numeric value for this room answer.",
                                this.Text,
                                MessageBoxButtons.OK);
                this.txtSVal.Focus();
                return false;
            }

            if (this.txtOrder.Text == null || this.txtOrder.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, Strings.EnterValueForOrderField, this.Text, MessageBoxButtons.OK);
                this.txtOrder.Focus();
                return false;
            }
            return true;
        }

        #endregion

    }
}
