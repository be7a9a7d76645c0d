/*
 * A Windows Forms dialog for editing the answers linked to one question within one window set. The
 * constructor loads the linked answer rows into a cached DataSet and into the list, showing each
 * by display name. Selecting an answer copies its cached row into the detail fields and binds the
 * product group control to its AnswerID. Field edits and product group changes set a dirty flag,
 * and CheckDirty offers to save before the selection changes, the panel is cleared or the dialog
 * closes. Saving writes the LayoutAnswers row, adds a LayoutQuestionsToAnswers link row for a new
 * answer, then saves the product groups.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for FormLayoutAnswers.
	/// </summary>
	public class frmLayoutAnswers : System.Windows.Forms.Form
	{
        /// <summary>
        /// Window set whose answers are listed; used in the load filter and in the link row written
        /// when a new answer is saved.
        /// </summary>
        private int iWindowSetID;
        /// <summary>
        /// Question whose answers are listed; used the same way as iWindowSetID.
        /// </summary>
        private Guid iQuestionID;
        /// <summary>
        /// Answer to preselect after each load; LoadAnswers reads its AnswerID for every row, so it
        /// must not be null.
        /// </summary>
        private Answer iAnswer;
        private EditorAppObject _appObject;
        /// <summary>
        /// When true, the next save inserts a new row instead of updating. The Clear button sets
        /// it, and so does SaveAnswer when nothing is selected; a successful save or a list
        /// selection resets it.
        /// </summary>
        private bool bAddNew = false;
        /// <summary>
        /// Rows from the last LoadAnswers call. The selection handler fills the detail panel from
        /// this cache without querying again, so it shows the database as of the last load.
        /// </summary>
        private DataSet dsAnswers;
        private System.Windows.Forms.ErrorProvider errorProvider;
        /// <summary>
        /// Set by every editor's change event and by the product group control. Cleared after a
        /// save, after the user declines to save, and after a selection fills the panel.
        /// </summary>
        private bool bDirty;
        /// <summary>
        /// Answer being edited: the selected list item, a fresh Answer from RestoreDefaults, or the
        /// draft created in txtName_Validated. SaveAnswer writes through this reference, so a
        /// generated AnswerID sticks to it.
        /// </summary>
        private Answer currentAnswer;
        private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butClear;
        private System.Windows.Forms.TextBox txtOrder;
        private System.Windows.Forms.TextBox txtFVal;
        private System.Windows.Forms.TextBox txtSVal;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.ComboBox drpVisible;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ListBox lstAnswers;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtBackendName;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox textImage;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox textDescription;
        private WeltaRiaEditor.ProductGroups.ctlProductGroups ctlLinkedProductGroups;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Controls must exist before Initialize loads the list. Loading can select iAnswer, which
        /// fills the fields and fires MakeDirty, so bDirty is reset last.
        /// </summary>
        public frmLayoutAnswers(int WindowSetID, Guid QuestionID, Answer oA, EditorAppObject appObject)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            iWindowSetID = WindowSetID;
            iQuestionID = QuestionID;
            iAnswer = oA;
            _appObject = appObject;
            Initialize();
            bDirty = false;
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
		#region Windows Form Designer generated code

        /// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLayoutAnswers));
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.butSave = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butClear = new System.Windows.Forms.Button();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.txtFVal = new System.Windows.Forms.TextBox();
            this.txtSVal = new System.Windows.Forms.TextBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.drpVisible = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.lstAnswers = new System.Windows.Forms.ListBox();
            this.butClose = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.txtBackendName = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.textImage = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.textDescription = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            this.errorProvider.DataMember = "";
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // butClear
            // 
            resources.ApplyResources(this.butClear, "butClear");
            this.butClear.Name = "butClear";
            this.butClear.Click += new System.EventHandler(this.butClear_Click);
            // 
            // txtOrder
            // 
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtOrder_Validating);
            this.txtOrder.Validated += new System.EventHandler(this.txtOrder_Validated);
            // 
            // txtFVal
            // 
            resources.ApplyResources(this.txtFVal, "txtFVal");
            this.txtFVal.Name = "txtFVal";
            this.txtFVal.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtFVal.Validating += new System.ComponentModel.CancelEventHandler(this.txtFVal_Validating);
            this.txtFVal.Validated += new System.EventHandler(this.txtFVal_Validated);
            // 
            // txtSVal
            // 
            resources.ApplyResources(this.txtSVal, "txtSVal");
            this.txtSVal.Name = "txtSVal";
            this.txtSVal.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtSVal.Validating += new System.ComponentModel.CancelEventHandler(this.txtSVal_Validating);
            this.txtSVal.Validated += new System.EventHandler(this.txtSVal_Validated);
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // drpVisible
            // 
            this.drpVisible.Items.AddRange(new object[] {
            resources.GetString("drpVisible.Items"),
            resources.GetString("drpVisible.Items1")});
            resources.ApplyResources(this.drpVisible, "drpVisible");
            this.drpVisible.Name = "drpVisible";
            this.drpVisible.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // lstAnswers
            // 
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txtBackendName
            // 
            resources.ApplyResources(this.txtBackendName, "txtBackendName");
            this.txtBackendName.Name = "txtBackendName";
            this.txtBackendName.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // textImage
            // 
            resources.ApplyResources(this.textImage, "textImage");
            this.textImage.Name = "textImage";
            this.textImage.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // textDescription
            // 
            resources.ApplyResources(this.textDescription, "textDescription");
            this.textDescription.Name = "textDescription";
            this.textDescription.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // ctlLinkedProductGroups
            // 
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            this.ctlLinkedProductGroups.DirtyControl += new WeltaRiaEditor.ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
            // 
            // frmLayoutAnswers
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ctlLinkedProductGroups);
            this.Controls.Add(this.textImage);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.txtBackendName);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butDelete);
            this.Controls.Add(this.butClear);
            this.Controls.Add(this.txtOrder);
            this.Controls.Add(this.txtFVal);
            this.Controls.Add(this.txtSVal);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.drpVisible);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lstAnswers);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.textDescription);
            this.Controls.Add(this.label6);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmLayoutAnswers";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

        /// <summary>
        /// Load the answers into the list
        /// </summary>
        private void Initialize()
        {
            LoadAnswers();
        }

        /// <summary>
        /// Remembers the selected position, or 0 if nothing is selected, then reloads and selects
        /// by position. The list is sorted by DisplayName, so a renamed or newly added answer can
        /// move. The item at the remembered index may then be a different answer.
        /// </summary>
        private void ReloadAnswers()
        {
            int itemIndex;
            if (lstAnswers.SelectedItem != null)
                itemIndex = lstAnswers.SelectedIndex;
            else
                itemIndex =  0;

            LoadAnswers();
            lstAnswers.SelectedIndex = itemIndex;
        }

        /// <summary>
        /// Load Answers from the DB
        /// </summary>
        private void LoadAnswers()
        {
            string strSQL;
            Answer oA;
            // The inner join returns only answers linked to this window set and question, with
            // columns from both tables. The list follows the DisplayName order.
            strSQL = "select * from LayoutAnswers inner join LayoutQuestionsToAnswers on LayoutAnswers.AnswerID = LayoutQuestionsToAnswers.AnswerID " +
                "where (LayoutQuestionsToAnswers.WindowSetID = @WindowSetID) and (LayoutQuestionsToAnswers.QuestionID = @QuestionID) " +
               "order by LayoutAnswers.DisplayName";
            using (SqlConnection cnPP = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSQL, cnPP))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    cmd.Parameters.AddWithValue("@QuestionID", iQuestionID);
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    dsAnswers = new DataSet();
                    da.Fill(dsAnswers, "LayoutAnswers");
                }
            }
            lstAnswers.BeginUpdate();
            lstAnswers.Items.Clear();
            // Each list item holds only the ID and display name; the other columns stay in
            // dsAnswers for the selection handler.
            foreach (DataRow dr in dsAnswers.Tables[0].Rows)
            {
                oA = new Answer();
                oA.AnswerID = (Guid)dr["AnswerID"];
                oA.DisplayName = (string)dr["DisplayName"];
                lstAnswers.Items.Add(oA);
                // Setting SelectedItem raises SelectedIndexChanged, which fills the detail panel
                // for the preselected answer.
                if (iAnswer.AnswerID == oA.AnswerID)
                    lstAnswers.SelectedItem = oA;
            }
            lstAnswers.EndUpdate();
        }

        /// <summary>
        /// Resotre the details panel to default view
        /// </summary>
        private void RestoreDefaults()
        {
            // Resets the panel to the state for entering a new answer, with a fresh currentAnswer.
            currentAnswer = new Answer();
            txtName.Text = "";
            txtSVal.Text = "";
            txtFVal.Text = "";
            txtOrder.Text = "";
            // Visible is stored as the combo index, so a new answer defaults to index 1.
            drpVisible.SelectedIndex = 1;
            textImage.Text = "";
            textDescription.Text = "";
            txtBackendName.Text = "";
            lstAnswers.SelectedItem = null;
            ctlLinkedProductGroups.Clear();
        }

        /// <summary>
        /// Save the detail panel information to the DB
        /// </summary>
        private bool SaveAnswer()
        {
            string strSQL;
            DataSet dsTemp;
            DataRow dr;
            Answer oS;
            // A blank float field is allowed and is saved as NULL. Non-numeric text stops the save
            // with a message before any database work.
            float fVal = 0.0F;
            string sValFloat = txtFVal.Text.Trim();
            bool FValBlank = sValFloat.Length == 0;

            if (!FValBlank)
            {
                try
                {
                    fVal = float.Parse(sValFloat);
                }
                catch
                {
                    MessageBox.Show(this, Strings.FloatValueMustBeNumerical, this.Text);
                    return false;
                }
            }
            // No selection always means an insert, even if the Clear button was not used.
            if (lstAnswers.SelectedItem == null)
                bAddNew = true;

            // oS is the same object as currentAnswer, so an ID assigned below is kept by the
            // draft.
            oS = currentAnswer;
            if (bAddNew)
            {
                // A query that matches no rows still gives the adapter the table schema. NewRow
                // and the command builder's INSERT need that schema.
                strSQL = "select * from LayoutAnswers where 1=0";
                // txtName_Validated normally assigns the ID already. When it has not, the ID is
                // made here and the product group control is pointed at it, so SaveData links the
                // groups to this answer.
                if (oS.AnswerID == Guid.Empty)
                {
                    oS.AnswerID = Guid.NewGuid();
                    ctlLinkedProductGroups.ObjectIDGuid = oS.AnswerID;
                }
                oS.DisplayName = txtName.Text;
            }
            else
                strSQL = "select * from LayoutAnswers where AnswerID = @AnswerID";

            // One connection serves both the answer write and the link insert; the finally block
            // disposes it even if an update throws.
            SqlConnection cnPP = _appObject.GetOpenBrandPPConnection();
            try
            {
                using (SqlCommand cmd = new SqlCommand(strSQL, cnPP))
                {
                    cmd.CommandType = CommandType.Text;
                    if (!bAddNew)
                        cmd.Parameters.AddWithValue("@AnswerID", oS.AnswerID);
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    dsTemp = new DataSet();

                    // Fill the DataSet.
                    da.Fill(dsTemp, "LayoutAnswers");

                    if (bAddNew)
                        dr = dsTemp.Tables[0].NewRow();
                    else
                        dr = dsTemp.Tables[0].Rows[0];

                    if (oS.AnswerID == Guid.Empty)
                    {
                        oS.AnswerID = Guid.NewGuid();
                        ctlLinkedProductGroups.ObjectIDGuid = oS.AnswerID;
                    }
                    dr["AnswerID"] = oS.AnswerID;
                    // The combo index, not its text, is stored, matching how the selection handler
                    // restores it.
                    dr["Visible"] = drpVisible.SelectedIndex;
                    dr["DisplayName"] = txtName.Text;
                    dr["StringValue"] = txtSVal.Text;
                    if (FValBlank)
                        dr["FloatValue"] = System.DBNull.Value;
                    else
                        dr["FloatValue"] = fVal;
                    dr["AnswerOrder"] = txtOrder.Text;
                    // Empty optional fields are stored as NULL. The selection handler turns NULL
                    // back into an empty string.
                    if (textImage.Text.Length > 0)
                        dr["HelpImage"] = textImage.Text;
                    else
                        dr["HelpImage"] = System.DBNull.Value;
                    if (textDescription.Text.Length > 0)
                        dr["HelpDescription"] = textDescription.Text;
                    else
                        dr["HelpDescription"] = System.DBNull.Value;
                    if (txtBackendName.Text.Length > 0)
                        dr["BackendName"] = txtBackendName.Text;
                    else
                        dr["BackendName"] = System.DBNull.Value;
                    if (bAddNew)
                        dsTemp.Tables[0].Rows.Add(dr);
                    // Runs the INSERT or UPDATE that the command builder generates from the
                    // select.
                    da.Update(dsTemp, "LayoutAnswers");
                }

                // A new answer also needs a link row; without it, the inner join in LoadAnswers
                // would not return the answer.
                if (bAddNew)
                {
                    // Fills the whole link table only so the adapter has the schema and the
                    // builder can make the INSERT.
                    strSQL = "select * from LayoutQuestionsToAnswers";
                    using (SqlCommand cmd = new SqlCommand(strSQL, cnPP))
                    {
                        cmd.CommandType = CommandType.Text;
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        SqlCommandBuilder cb = new SqlCommandBuilder(da);
                        dsTemp = new DataSet();

                        // Fill the DataSet.
                        da.Fill(dsTemp, "LayoutQuestionsToAnswers");
                        dr = dsTemp.Tables[0].NewRow();
                        dr["WindowSetID"] = iWindowSetID;
                        dr["QuestionID"] = iQuestionID;
                        dr["AnswerID"] = oS.AnswerID;
                        dsTemp.Tables[0].Rows.Add(dr);
                        da.Update(dsTemp, "LayoutQuestionsToAnswers");
                    }
                }
            }
            finally
            {
                // An exception from either update leaves SaveAnswer here, after the connection is
                // disposed. The product group save and the flag resets below are then skipped.
                if (cnPP != null) cnPP.Dispose();
            }
            // Product groups are saved after the answer row and its link are written, under the
            // same AnswerID.
            ctlLinkedProductGroups.SaveData();
            bAddNew = false;
            bDirty = false;
            MessageBox.Show(this, Strings.SaveSucceeded, this.Text);
            return true;
        }

        /// <summary>
        /// Returns true only when an answer is selected and the user confirms; the caller then
        /// reloads the list. The delete itself is done by the data access layer, and bDirty is not
        /// touched.
        /// </summary>
        private bool DeleteAnswer()
        {
            bool bRetVal = false;
            Answer oS;
            if (lstAnswers.SelectedItem != null)
            {
                oS = (Answer)lstAnswers.SelectedItem;
                if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, oS.DisplayName),
                    this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    _appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.WindowSetLayoutQuestions, oS.AnswerID, 0);
                    bRetVal = true;
                }
            }
            return bRetVal;
        }

        /// <summary>
        /// Check if the detail panel is dirty before saving
        /// </summary>
        private bool CheckDirty()
        {
            // Returns false only when the user chose to save and validation failed; callers then
            // drop their action. Choosing not to save discards the edits by clearing bDirty.
            this.ClearAllErrors();
            if (bDirty)
            {
                if (MessageBox.Show(this, Strings.DoYouWantToSave, this.Text,
                    MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    if (this.ValidateBeforeSave())
                    {
                        if (SaveAnswer())
                        {
                            // Refreshes the list and the cached rows so they include the saved
                            // values.
                            ReloadAnswers();
                        }
                    }
                    else
                    {
                        MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text,
                            MessageBoxButtons.OK);
                        return false;
                    }
                }
                else
                    bDirty = false;
            }
            return true;
        }

        private void ClearAllErrors()
        {
            // Clears the error marks on the four validated boxes.
            errorProvider.SetError(txtName, "");
            errorProvider.SetError(txtOrder, "");
            errorProvider.SetError(txtFVal, "");
            errorProvider.SetError(txtSVal, "");
        }

        /// <summary>
        /// Runs all four checks, even after a failure, so every invalid field gets its own mark.
        /// Each Validation method reports failure by throwing, and the exception message becomes
        /// the error text.
        /// </summary>
        private bool ValidateBeforeSave()
        {
            bool bIsValid = true;
            try
            {
                Validation.ValidateTxtName(txtName.Text);
                // Cleared here, not through the Validated handler, so a new answer keeps its
                // AnswerID and product group links.
                errorProvider.SetError(this.txtName, string.Empty);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(this.txtName, ex.Message);
                bIsValid = false;
            }

            try
            {
                Validation.ValidateTxtOrder(txtOrder.Text);
                // The Validated handler only clears the error and ignores its arguments, so null
                // is passed.
                txtOrder_Validated(null, null);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(this.txtOrder, ex.Message);
                bIsValid = false;
            }
            try
            {
                Validation.ValidateTxtFVal(this.txtFVal.Text);
                errorProvider.SetError(this.txtFVal, string.Empty);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(this.txtFVal, ex.Message);
                bIsValid = false;
            }

            try
            {
                Validation.ValidateTxtSVal(this.txtSVal.Text);
                errorProvider.SetError(this.txtSVal, string.Empty);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(this.txtSVal, ex.Message);
                bIsValid = false;
            }
            return bIsValid;
        }

        /// <summary>
        /// Handle Close button click event
        /// </summary>
        private void butClose_Click(object sender, System.EventArgs e)
        {
            // Setting DialogResult ends the modal dialog. It is skipped when pending edits failed
            // validation.
            if (!CheckDirty())
                return;
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Handle the Clear button clicked event
        /// </summary>
        private void butClear_Click(object sender, System.EventArgs e)
        {
            if (!CheckDirty())
                return;
            // Deselects first so the selection handler fires now. bAddNew is then set so the next
            // save inserts.
            lstAnswers.SelectedIndex = -1;
            bAddNew = true;
            RestoreDefaults();
        }

        /// <summary>
        /// Handle the delete button clicked event
        /// </summary>
        private void butDelete_Click(object sender, System.EventArgs e)
        {
            // No dirty check here; after the reload, selecting index 0 runs the selection handler,
            // which applies its own check.
            if (DeleteAnswer())
            {
                LoadAnswers();
                if (lstAnswers.Items.Count > 0)
                    lstAnswers.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Handle the Save Clicked evetn
        /// </summary>
        private void butSave_Click(object sender, System.EventArgs e)
        {
            // Saves only after every field passes. The reload then shows the stored values and
            // reselects by position.
            if (ValidateBeforeSave())
            {
                if (SaveAnswer())
                {
                    ReloadAnswers();
                }
            }
            else
            {
                MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text,
                    MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Fills the detail panel for the newly selected answer, or resets it when nothing is
        /// selected.
        /// </summary>
        private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // If the user wanted to save but validation failed, this returns and leaves the panel
            // with the previous answer's values.
            if (!CheckDirty())
                return;
            if (lstAnswers.SelectedItem != null)
            {
                bAddNew = false;
                butSave.Enabled = true;
                Answer oS = (Answer)lstAnswers.SelectedItem;
                currentAnswer = oS;
                // A DataTable filter expression over the cached rows, with the Guid quoted. No
                // database query is made.
                string strSQL = "AnswerID = '" + oS.AnswerID + "'";
                DataRow[] drs = dsAnswers.Tables[0].Select(strSQL);
                // No cached row for the item, so saving is disabled until another selection.
                if (drs.Length != 0)
                {
                    txtName.Text = (string)(drs[0]["DisplayName"]);
                    txtSVal.Text = Convert.ToString(drs[0]["StringValue"]);
                    txtFVal.Text = Convert.ToString(drs[0]["FloatValue"]);
                    txtOrder.Text = Convert.ToString(drs[0]["AnswerOrder"]);
                    drpVisible.SelectedIndex = Convert.ToInt32(drs[0]["Visible"]);
                    // DataRow column lookup falls back to a case-insensitive match, so "helpimage"
                    // finds the HelpImage column.
                    if (drs[0].IsNull("helpimage") == false)
                        textImage.Text = (string)(drs[0]["HelpImage"]);
                    else
                        textImage.Text = "";
                    if (drs[0].IsNull("HelpDescription") == false)
                        textDescription.Text = (string)(drs[0]["HelpDescription"]);
                    else
                        textDescription.Text = "";
                    if (drs[0].IsNull("BackendName") == false)
                        this.txtBackendName.Text = Convert.ToString(drs[0]["BackendName"]);
                    else
                        this.txtBackendName.Text = "";

                    // Product Groups
                    this.ctlLinkedProductGroups.Clear();
                    // Rebinds the product group control to the selected answer so its edits and
                    // SaveData use that AnswerID.
                    this.ctlLinkedProductGroups.Initialize(_appObject, LinkedObjectsForProductGroups.AttributeValue, oS.AnswerID, ProductGroupTypes.Installation);
                }
                else
                    butSave.Enabled = false;
            }
            else
            {
                RestoreDefaults();
            }
            // Filling the fields above fired MakeDirty, so the flag is reset to mark the panel as
            // unedited.
            bDirty = false;
        }

        private void txtName_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtName(txtName.Text);
            }
            catch (Exception ex)
            {
                // Cancelling keeps focus in the box; the text is selected so it can be retyped.
                e.Cancel = true;
                txtName.Select(0, txtName.Text.Length);
                errorProvider.SetError(this.txtName,ex.Message);
            }
        }

        private void txtName_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtName,"");
            // The first time the name passes validation with nothing selected, the draft answer
            // gets its AnswerID and the product group control is bound to it.
            if (lstAnswers.SelectedItem == null && (currentAnswer == null || currentAnswer.AnswerID == Guid.Empty))
            {
                this.currentAnswer = new Answer();
                this.currentAnswer.AnswerID = Guid.NewGuid();
                this.ctlLinkedProductGroups.Clear();
                this.ctlLinkedProductGroups.Initialize(_appObject, LinkedObjectsForProductGroups.AttributeValue, this.currentAnswer.AnswerID, ProductGroupTypes.Installation);
            }
        }

        private void txtSVal_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtSVal(txtSVal.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtSVal.Select(0, txtSVal.Text.Length);
                errorProvider.SetError(this.txtSVal,ex.Message);
            }
        }

        private void txtSVal_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtSVal,"");
        }

        private void txtFVal_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtFVal(txtFVal.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtFVal.Select(0, txtFVal.Text.Length);
                errorProvider.SetError(this.txtFVal, ex.Message);
            }
        }

        private void txtFVal_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtFVal,"");
        }

        private void txtOrder_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtOrder(txtOrder.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtOrder.Select(0, txtOrder.Text.Length);
                errorProvider.SetError(this.txtOrder, ex.Message);
            }
        }

        private void txtOrder_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtOrder,"");
        }

        /// <summary>
        /// Shared change handler for every editor box and the Visible combo.
        /// </summary>
        private void MakeDirty(object sender, System.EventArgs e)
        {
            this.bDirty = true;
        }

        /// <summary>
        /// Raised by the product group control when its links change, so those edits also count as
        /// unsaved.
        /// </summary>
        private void ctlLinkedProductGroups_DirtyControl()
        {
            this.bDirty = true;
        }
    }
}
