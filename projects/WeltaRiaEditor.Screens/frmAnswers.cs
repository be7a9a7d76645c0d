/*
 * Edits the answers linked to one window and question pair. It lists them by display name from a
 * joined query, and when one is picked it fills the editor fields from that cached result. Saving
 * writes an Answers row and its WindowQuestionsToAnswers link row through
 * SqlCommandBuilder-generated commands, then saves the linked product groups under the same answer
 * ID. A shared bDirty flag, raised by field edits and by the product group control, sends list
 * changes, adding and closing through CheckDirty, which can offer a save first. Per-field
 * Validating handlers and ValidateBeforeSave both use the Validation methods, which report bad
 * input by throwing.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using TormeVex;
using TormeVex.ProductGroups;
using WeltaRiaEditor.ProductGroups;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Summary description for frmAnswers.
    /// </summary>
    public class frmAnswers : System.Windows.Forms.Form
    {
        /// <summary>
        /// Together with iQuestionID, picks which WindowQuestionsToAnswers rows every query and
        /// insert on this form works with.
        /// </summary>
        private int iWindowID;
        private System.Guid iQuestionID;
        /// <summary>
        /// The answer to preselect; LoadAnswers selects the list item whose AnswerID matches it.
        /// </summary>
        private Answer iAnswer;
        private EditorAppObject _appObject;
        /// <summary>
        /// True when the next save must insert new rows rather than update. SaveAnswer also forces
        /// it on when nothing is selected, and resets it after a save.
        /// </summary>
        private bool bAddNew;
        /// <summary>
        /// Result of the last LoadAnswers query. lstAnswers_SelectedIndexChanged reads field values
        /// from it instead of querying the database again.
        /// </summary>
        private DataSet dsAnswers;
        /// <summary>
        /// Set by MakeDirty and by the product group control's DirtyControl event, and cleared
        /// after a save, a discard or a fresh selection.
        /// </summary>
        private bool bDirty;
        /// <summary>
        /// The answer being edited. It is the selected list item, or a fresh Answer whose AnswerID
        /// stays Guid.Empty until a GUID is assigned.
        /// </summary>
        private Answer currentAnswer;
        private System.Windows.Forms.ErrorProvider errorProvider;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ListBox lstAnswers;
        private System.Windows.Forms.ComboBox drpVisible;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.TextBox txtSVal;
        private System.Windows.Forms.TextBox txtFVal;
        private System.Windows.Forms.TextBox txtOrder;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtLeadTime;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox txtBackendName;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.TextBox textImage;
        private System.Windows.Forms.TextBox textDescription;
        private System.Windows.Forms.TextBox textReportField;
        private System.Windows.Forms.Label label10;
        private ctlProductGroups ctlLinkedProductGroups;
        private System.ComponentModel.IContainer components;

        public frmAnswers(int WindowID, Guid QuestionID, Answer oA, EditorAppObject appObject)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            iWindowID = WindowID;
            iQuestionID = QuestionID;
            iAnswer = oA;
            _appObject = appObject;
            // LoadAnswers may select iAnswer's item, which fills the fields and raises
            // TextChanged, so bDirty is cleared afterwards to start the form clean.
            Initialize();
            bDirty = false;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAnswers));
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.label1 = new System.Windows.Forms.Label();
            this.butClose = new System.Windows.Forms.Button();
            this.lstAnswers = new System.Windows.Forms.ListBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.drpVisible = new System.Windows.Forms.ComboBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.txtSVal = new System.Windows.Forms.TextBox();
            this.txtFVal = new System.Windows.Forms.TextBox();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.butAdd = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.label6 = new System.Windows.Forms.Label();
            this.txtLeadTime = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.txtBackendName = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.textImage = new System.Windows.Forms.TextBox();
            this.textDescription = new System.Windows.Forms.TextBox();
            this.textReportField = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            this.errorProvider.DataMember = "";
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.drpVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.drpVisible.Items.AddRange(new object[] {
            resources.GetString("drpVisible.Items"),
            resources.GetString("drpVisible.Items1")});
            resources.ApplyResources(this.drpVisible, "drpVisible");
            this.drpVisible.Name = "drpVisible";
            this.drpVisible.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            resources.ApplyResources(this.txtSVal, "txtSVal");
            this.txtSVal.Name = "txtSVal";
            this.txtSVal.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtSVal.Validating += new System.ComponentModel.CancelEventHandler(this.txtSVal_Validating);
            this.txtSVal.Validated += new System.EventHandler(this.txtSVal_Validated);
            resources.ApplyResources(this.txtFVal, "txtFVal");
            this.txtFVal.Name = "txtFVal";
            this.txtFVal.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtFVal.Validating += new System.ComponentModel.CancelEventHandler(this.txtFVal_Validating);
            this.txtFVal.Validated += new System.EventHandler(this.txtFVal_Validated);
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtOrder_Validating);
            this.txtOrder.Validated += new System.EventHandler(this.txtOrder_Validated);
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            resources.ApplyResources(this.txtLeadTime, "txtLeadTime");
            this.txtLeadTime.Name = "txtLeadTime";
            this.txtLeadTime.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtLeadTime.Validating += new System.ComponentModel.CancelEventHandler(this.txtLeadTime_Validating);
            this.txtLeadTime.Validated += new System.EventHandler(this.txtLeadTime_Validated);
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            resources.ApplyResources(this.txtBackendName, "txtBackendName");
            this.txtBackendName.Name = "txtBackendName";
            this.txtBackendName.TextChanged += new System.EventHandler(this.MakeDirty);
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            resources.ApplyResources(this.label9, "label9");
            this.label9.Name = "label9";
            resources.ApplyResources(this.textImage, "textImage");
            this.textImage.Name = "textImage";
            this.textImage.TextChanged += new System.EventHandler(this.MakeDirty);
            resources.ApplyResources(this.textDescription, "textDescription");
            this.textDescription.Name = "textDescription";
            this.textDescription.TextChanged += new System.EventHandler(this.MakeDirty);
            resources.ApplyResources(this.textReportField, "textReportField");
            this.textReportField.Name = "textReportField";
            this.textReportField.TextChanged += new System.EventHandler(this.MakeDirty);
            resources.ApplyResources(this.label10, "label10");
            this.label10.Name = "label10";
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            this.ctlLinkedProductGroups.DirtyControl += new WeltaRiaEditor.ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
            // 
            // frmAnswers
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ctlLinkedProductGroups);
            this.Controls.Add(this.textReportField);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.textDescription);
            this.Controls.Add(this.textImage);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.txtBackendName);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.txtLeadTime);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butDelete);
            this.Controls.Add(this.butAdd);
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
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmAnswers";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void Initialize()
        {
            //
            // Get all the fun started...
            //	
            LoadAnswers();
        }

        private void ReloadAnswers()
        {
            // Remembers the position and not the object, because LoadAnswers rebuilds the list
            // with new Answer instances.
            int iIndex;
            if (lstAnswers.SelectedItem != null)
                iIndex = lstAnswers.SelectedIndex;
            else
                iIndex = 0;

            LoadAnswers();
            // Setting the index raises lstAnswers_SelectedIndexChanged, which refills the fields
            // from the new dsAnswers. This overrides any selection LoadAnswers made for iAnswer.
            // With nothing selected before, for example after adding, the first item (index 0) is
            // chosen.
            lstAnswers.SelectedIndex = iIndex;
        }

        private void LoadAnswers()
        {
            //
            // Load all the answers relevant to this window/question
            //
            string sSQL = "select * from Answers "
                + "inner join WindowQuestionsToAnswers on Answers.AnswerID = " +
                    "WindowQuestionsToAnswers.AnswerID " +
                "where (WindowQuestionsToAnswers.WindowID = @WindowID) " +
                "and (WindowQuestionsToAnswers.QuestionID = @QuestionID) " +
                "order by Answers.DisplayName";

            // The query is parameterised by window and question, and the join limits results to
            // answers linked to this pair. Ordering by DisplayName sets the list order that
            // ReloadAnswers' index relies on.
            using (SqlConnection cnn = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand myComm = new SqlCommand(sSQL, cnn))
                {
                    myComm.CommandType = CommandType.Text;
                    myComm.Parameters.AddWithValue("@WindowID", iWindowID);
                    myComm.Parameters.AddWithValue("@QuestionID", iQuestionID);
                    SqlDataAdapter myAdapter = new SqlDataAdapter(myComm);
                    // A new DataSet replaces the old one before any list item is added, so
                    // selection handlers raised in the loop below look up the fresh rows.
                    dsAnswers = new DataSet();
                    myAdapter.Fill(dsAnswers, "Answers");
                }
            }
            lstAnswers.BeginUpdate();
            lstAnswers.Items.Clear();

            Answer a;

            foreach (DataRow myRow in dsAnswers.Tables[0].Rows)
            {
                // List items carry only the ID and display name. Other fields are read from
                // dsAnswers when an item is selected.
                a = new Answer();
                a.AnswerID = (Guid)myRow["AnswerID"];
                a.DisplayName = (string)myRow["DisplayName"];
                lstAnswers.Items.Add(a);
                if (iAnswer.AnswerID == a.AnswerID)
                {
                    // Selecting here raises lstAnswers_SelectedIndexChanged inside the loop, so
                    // the fields are filled as soon as the matching answer is reached.
                    lstAnswers.SelectedItem = a;
                }
            }
            lstAnswers.EndUpdate();
        }

        private void RestoreDefaults()
        {
            // The new Answer has AnswerID Guid.Empty, which tells SaveAnswer and txtName_Validated
            // to assign a fresh GUID.
            currentAnswer = new Answer();

            txtName.Text = "";
            txtSVal.Text = "";
            txtFVal.Text = "";
            txtLeadTime.Text = "";
            txtOrder.Text = "";
            textImage.Text = "";
            textDescription.Text = "";
            // Index 1 is the default visibility. SaveAnswer stores the selected index itself in
            // the Visible column.
            drpVisible.SelectedIndex = 1;
            textReportField.Text = "";


            // Clearing the selection raises lstAnswers_SelectedIndexChanged only if something was
            // selected before.
            lstAnswers.SelectedItem = null;
            ctlLinkedProductGroups.Clear();
        }

        private void SaveAnswer()
        {
            // An empty selection always means an insert, even if bAddNew was not set by
            // butAdd_Click.
            if (lstAnswers.SelectedItem == null)
                bAddNew = true;

            string sSQL;
            DataSet myDataSet;
            DataRow myRow;
            Answer a = currentAnswer;

            if (bAddNew)
            {
                // The 1=0 filter returns no rows but still loads the table schema, which NewRow
                // and the SqlCommandBuilder insert command need.
                sSQL = "select * from Answers where 1=0";

                if (a.AnswerID == Guid.Empty)
                {
                    a.AnswerID = System.Guid.NewGuid();
                    // Rebinding the product group control to the new ID makes SaveData, called at
                    // the end, store the groups under the same key as the Answers row.
                    ctlLinkedProductGroups.ObjectIDGuid = a.AnswerID;
                }
                a.DisplayName = txtName.Text;
            }
            else
                sSQL = "select * from Answers where AnswerID = @AnswerID";
            // One connection serves both the Answers and the WindowQuestionsToAnswers commands,
            // and the finally block disposes it even when an update throws.
            SqlConnection cnn = _appObject.GetOpenBrandPPConnection();
            try
            {
                using (SqlCommand myComm = new SqlCommand(sSQL, cnn))
                {
                    myComm.CommandType = CommandType.Text;
                    if (!bAddNew)
                        myComm.Parameters.AddWithValue("@AnswerID", a.AnswerID);
                    SqlDataAdapter myAdapter = new SqlDataAdapter(myComm);
                    // The builder generates insert and update commands from the select's schema
                    // and key; myAdapter.Update below uses them.
                    SqlCommandBuilder myCommBuilder = new SqlCommandBuilder(myAdapter);
                    myDataSet = new DataSet();
                    myAdapter.Fill(myDataSet, "Answers");
                    if (bAddNew)
                    {
                        myRow = myDataSet.Tables[0].NewRow();
                    }
                    else
                    {
                        // The update path takes the first row, so the AnswerID query must return
                        // the existing record.
                        myRow = myDataSet.Tables[0].Rows[0];
                    }
                    // This covers the update path, where an existing answer could reach here with
                    // an empty ID. On the add path the ID was already assigned above.
                    if (a.AnswerID == Guid.Empty)
                    {
                        a.AnswerID = System.Guid.NewGuid();
                        ctlLinkedProductGroups.ObjectIDGuid = a.AnswerID;
                    }

                    myRow["AnswerID"] = a.AnswerID;
                    // The combo index is stored directly, and lstAnswers_SelectedIndexChanged
                    // reads it back as an index. A stored value other than 0 or 1 would make that
                    // assignment throw.
                    myRow["Visible"] = drpVisible.SelectedIndex;
                    myRow["DisplayName"] = txtName.Text;
                    myRow["StringValue"] = txtSVal.Text;
                    // Empty optional text is stored as NULL. The load path turns NULL back into an
                    // empty string, so values round-trip.
                    if (textImage.Text.Length > 0)
                    {
                        myRow["HelpImage"] = textImage.Text;
                    }
                    else
                    {
                        myRow["HelpImage"] = System.DBNull.Value;
                    }
                    if (textDescription.Text.Length > 0)
                    {
                        myRow["HelpDescription"] = textDescription.Text;
                    }
                    else
                    {
                        myRow["HelpDescription"] = System.DBNull.Value;
                    }
                    if (textReportField.Text.Length > 0)
                   {
                        myRow["CustomReportValue"] = textReportField.Text;
                    }
                    else
                    {
                        myRow["CustomReportValue"] = System.DBNull.Value;
                    }
                    // BackendName can potentially be null
                    if (txtBackendName.Text.Length > 0)
                    {
                        myRow["backendname"] = txtBackendName.Text;
                    }
                    else
                    {
                        myRow["backendname"] = System.DBNull.Value;
                    }
                    // Empty float text becomes NULL. On load, Convert.ToString turns DBNull into
                    // an empty string, which round-trips to NULL again.
                    if (txtFVal.Text == "")
                        myRow["FloatValue"] = System.DBNull.Value;
                    else
                        myRow["FloatValue"] = txtFVal.Text;
                    // The text is converted to the column's type on assignment, so non-numeric
                    // text throws here. ValidateBeforeSave checks it first.
                    myRow["AnswerOrder"] = txtOrder.Text;
                    if (bAddNew)
                        myDataSet.Tables[0].Rows.Add(myRow);
                    myAdapter.Update(myDataSet, "Answers");
                }
                // Add into window/question/answer table if necessary
                if (bAddNew)
                    sSQL = "select * from WindowQuestionsToAnswers";
                else
                    sSQL = "select * from WindowQuestionsToAnswers where WindowID = @WindowID" +
                    " and QuestionID = @QuestionID" +
                    " and AnswerID = @AnswerID";
                using (SqlCommand myComm = new SqlCommand(sSQL, cnn))
                {
                    myComm.CommandType = CommandType.Text;
                    if (!bAddNew)
                    {
                        myComm.Parameters.AddWithValue("@WindowID", iWindowID);
                        myComm.Parameters.AddWithValue("@QuestionID", iQuestionID);
                        myComm.Parameters.AddWithValue("@AnswerID", a.AnswerID);
                    }
                    SqlDataAdapter myAdapter = new SqlDataAdapter(myComm);
                    SqlCommandBuilder myCommBuilder = new SqlCommandBuilder(myAdapter);
                    myDataSet = new DataSet();
                    myAdapter.Fill(myDataSet, "WindowQuestionsToAnswers");
                    if (bAddNew)
                    {
                        myRow = myDataSet.Tables[0].NewRow();
                        myRow["WindowID"] = iWindowID;
                        myRow["QuestionID"] = iQuestionID;
                        myRow["AnswerID"] = a.AnswerID;
                        myDataSet.Tables[0].Rows.Add(myRow);
                    }
                    else
                    {
                        myRow = myDataSet.Tables[0].Rows[0];
                    }
                    // LeadTime is set on both the new and the existing link row, so it is always
                    // rewritten. Like AnswerOrder, the text is converted to the column's type.
                    myRow["LeadTime"] = txtLeadTime.Text;
                    myAdapter.Update(myDataSet, "WindowQuestionsToAnswers");
                }
            }
            finally
            {
                if (cnn != null)
                    cnn.Dispose();
            }
            // Runs only if both database updates succeeded, since an exception skips everything
            // after the finally block.
            ctlLinkedProductGroups.SaveData();
            bAddNew = false;
            bDirty = false;
            // Shown here, so callers that go on to ReloadAnswers show the message before the list
            // is refreshed.
            MessageBox.Show(this, Strings.SaveSucceeded, this.Text);
        }

        private bool DeleteAnswer()
        {
            //
            // Delete this answer!
            //
            bool bReturn = false;
            if (lstAnswers.SelectedItem != null)
            {
                Answer a;
                a = (Answer)lstAnswers.SelectedItem;
                // Returns true only when an answer is selected and the user answers Yes. The
                // caller reloads only in that case.
                if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, a.DisplayName), Text, System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                {
                    // Removal is handed to the data access layer by answer ID, at the
                    // window-question level.
                    _appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.WindowQuestions, a.AnswerID, 0 );
                    bReturn = true;
                }
            }
            return bReturn;
        }

        #region Event Handlers

        private void butClose_Click(object sender, System.EventArgs e)
        {
            // CheckDirty returns false when the user chose to save but validation failed, so the
            // dialog stays open with the edits.
            if (!CheckDirty())
                return;
            // Setting DialogResult closes the form when it is shown modally.
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        private void butAdd_Click(object sender, System.EventArgs e)
        {
            if (!CheckDirty())
                return;
            // Clearing the selection raises lstAnswers_SelectedIndexChanged, which resets the
            // fields and clears bDirty. bAddNew is set only after that, because the handler sets
            // it false only when an item is selected.
            lstAnswers.SelectedIndex = -1;
            bAddNew = true;
            RestoreDefaults();
        }

        private void butDelete_Click(object sender, System.EventArgs e)
        {
            // No dirty check runs here. After a confirmed delete the list is rebuilt and, if
            // anything remains, index 0 is selected, which refills the fields.
            if (DeleteAnswer())
            {
                LoadAnswers();
                if (lstAnswers.Items.Count > 0)
                    lstAnswers.SelectedIndex = 0;
            }
        }

        private void butSave_Click(object sender, System.EventArgs e)
        {
            // ValidateBeforeSave marks every invalid field, so all errors show at once before the
            // summary message.
            if (ValidateBeforeSave())
            {
                SaveAnswer();
                ReloadAnswers();
                return;
            }
            MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, System.Windows.Forms.MessageBoxButtons.OK);
        }

        private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // CheckDirty may save and call ReloadAnswers, which sets SelectedIndex and re-enters
            // this handler with bDirty already false. When it returns false, the fields keep the
            // unsaved edits.
            if (!CheckDirty())
                return;
            if (lstAnswers.SelectedItem != null)
            {
                bAddNew = false;
                butSave.Enabled = true;

                string sSQL;
                Answer a;
                a = (Answer)lstAnswers.SelectedItem;
                currentAnswer = a;

                string sFilter;
                // This is a DataTable.Select expression over the cached dsAnswers, not a database
                // query. The GUID is quoted so it compares as text against the AnswerID column.
                sFilter = "AnswerID = '" + a.AnswerID + "'";
                DataRow[] myRows = dsAnswers.Tables[0].Select(sFilter);
                if (myRows.Length > 0)
                {
                    // DisplayName is cast directly, so the row must hold a non-null value there.
                    // The optional columns below are checked with IsNull first.
                    txtName.Text = (string)myRows[0]["DisplayName"];
                    if (!myRows[0].IsNull("backendname"))
                    {
                        txtBackendName.Text = (string)myRows[0]["BackendName"];
                    }
                    else
                    {
                        txtBackendName.Text = "";
                    }
                    if (!myRows[0].IsNull("CustomReportValue"))
                    {
                        textReportField.Text = (string)myRows[0]["CustomReportValue"];
                    }
                    else
                    {
                        textReportField.Text = "";
                    }
                    // HelpImage
                    if (!myRows[0].IsNull("helpimage"))
                    {
                        textImage.Text = (string)myRows[0]["HelpImage"];
                    }
                    else
                    {
                        textImage.Text = "";
                    }
                    // HelpDescription
                    if (!myRows[0].IsNull("HelpDescription"))
                    {
                        textDescription.Text = (string)myRows[0]["HelpDescription"];
                    }
                    else
                    {
                        textDescription.Text = "";
                    }

                    // Convert.ToString turns DBNull into an empty string, so NULL StringValue,
                    // FloatValue or AnswerOrder values show as blank boxes.
                    txtSVal.Text = Convert.ToString(myRows[0]["StringValue"]);
                    txtFVal.Text = Convert.ToString(myRows[0]["FloatValue"]);
                    txtOrder.Text = Convert.ToString(myRows[0]["AnswerOrder"]);
                    // The stored Visible value is used as the combo index: 0 picks the first item,
                    // 1 the second.
                    drpVisible.SelectedIndex = Convert.ToInt32(myRows[0]["Visible"]);

                    // Get lead time
                    sSQL = "select LeadTime from WindowQuestionsToAnswers where WindowID = @WindowID" +
                        " and QuestionID = @QuestionID" +
                        " and AnswerID = @AnswerID";
                    // LeadTime lives on the link row, so it is read for this exact window,
                    // question and answer. When no row comes back, txtLeadTime is left as it was.
                    using (SqlConnection cnn = _appObject.GetOpenBrandPPConnection())
                    {
                        using (SqlCommand myComm = new SqlCommand(sSQL, cnn))
                        {
                            myComm.CommandType = CommandType.Text;
                            myComm.Parameters.AddWithValue("@WindowID", iWindowID);
                            myComm.Parameters.AddWithValue("@QuestionID", iQuestionID);
                            myComm.Parameters.AddWithValue("@AnswerID", a.AnswerID);
                            using (SqlDataReader myReader = myComm.ExecuteReader())
                            {
                                if (myReader.Read())
                                {
                                    // GetInt32 expects a non-null integer LeadTime. A NULL would
                                    // throw here.
                                    txtLeadTime.Text = myReader.GetInt32(0).ToString();
                                }
                                myReader.Close();
                            }
                        }
                    }

                    // Clearing the control before Initialize drops the previous answer's groups,
                    // then loads this answer's linked product groups.
                    ctlLinkedProductGroups.Clear();
                    ctlLinkedProductGroups.Initialize(_appObject, LinkedObjectsForProductGroups.Answer, a.AnswerID, ProductGroupTypes.Normal);

                }
                else
                {
                    // The item has no matching cached row, so saving is disabled until another
                    // selection.
                    butSave.Enabled = false;
                }
            }
            else
            {
                //
                // Nothing is selected, so this is a new answer!
                //
                RestoreDefaults();
            }
            // Filling or resetting the fields raised TextChanged and so MakeDirty, so the flag is
            // cleared last to mark the loaded state as clean.
            bDirty = false;
        }

        private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //
            // Make sure one is entered
            //
            try
            {
                // The Validation methods report bad input by throwing. The message is shown next
                // to the box, and Cancel keeps focus in it.
                Validation.ValidateTxtName(txtName.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                // Selecting the whole text lets the user overwrite the rejected value straight
                // away.
                txtName.Select(0, txtName.Text.Length);
                errorProvider.SetError(txtName, ex.Message);
            }
        }

        private void txtName_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(txtName, "");
            // With nothing selected, the first successful name check starts a new Answer with a new
            // GUID. The product group control is rebound to that key, so SaveAnswer finds a
            // non-empty ID and keeps it.
            if (lstAnswers.SelectedItem == null && (currentAnswer == null || currentAnswer.AnswerID == Guid.Empty))
            {
                currentAnswer = new Answer();
                currentAnswer.AnswerID = System.Guid.NewGuid();
                ctlLinkedProductGroups.Clear();
                ctlLinkedProductGroups.Initialize(_appObject, LinkedObjectsForProductGroups.Answer, currentAnswer.AnswerID, ProductGroupTypes.Normal);
            }
        }

        private void txtSVal_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtSVal(txtSVal.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtSVal.Select(0, txtSVal.Text.Length);
                errorProvider.SetError(txtSVal, ex.Message);
            }
        }

        private void txtSVal_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(txtSVal, "");
        }

        private void txtFVal_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //
            // make sure this is a valid floating point value
            // or empty
            //
            try
            {
                Validation.ValidateTxtFVal(txtFVal.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtFVal.Select(0, txtFVal.Text.Length);
                errorProvider.SetError(txtFVal, ex.Message);
            }
        }

        private void txtFVal_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(txtFVal, "");
        }

        private void txtOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //
            // Make sure there is a valid value
            //
            try
            {
                Validation.ValidateTxtOrder(txtOrder.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtOrder.Select(0, txtOrder.Text.Length);
                errorProvider.SetError(txtOrder, ex.Message);
            }
        }

        private void txtOrder_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(txtOrder, "");
        }

        private void txtLeadTime_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtLeadTime(txtLeadTime.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtLeadTime.Select(0, txtLeadTime.Text.Length);
                errorProvider.SetError(txtLeadTime, ex.Message);
            }
        }

        private void txtLeadTime_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(txtLeadTime, "");
        }

        /// <summary>
        /// Every editable text box's TextChanged and drpVisible's SelectedIndexChanged all route
        /// here, so any edit, including one made by code, marks the form dirty.
        /// </summary>
        private void MakeDirty(object sender, System.EventArgs e)
        {
            bDirty = true;
        }
        #endregion

        /// <summary>
        /// Returns true when the caller may go on, either because nothing was dirty, the edits were
        /// saved, or the user discarded them. It returns false only when the user wanted to save
        /// and validation failed.
        /// </summary>
        private bool CheckDirty()
        {
            // Old error icons are cleared so that only errors from this check, if any, stay
            // visible.
            ClearAllErrors();
            if (bDirty)
            {
                //
                // Ask if they really meant to do this!
                //
                if (MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    if (ValidateBeforeSave())
                    {
                        SaveAnswer();
                        ReloadAnswers();
                    }
                    else
                    {
                        MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, System.Windows.Forms.MessageBoxButtons.OK);
                        return false;
                    }
                }
                else
                {
                    // Declining only clears the flag. The edited text stays in the boxes until the
                    // caller reloads or resets them.
                    bDirty = false;
                }

            }
            return true;
        }

        /// <summary>
        /// Only the five boxes with validators can carry an error, so only they are cleared.
        /// </summary>
        private void ClearAllErrors()
        {
            errorProvider.SetError(txtName, "");
            errorProvider.SetError(txtOrder, "");
            errorProvider.SetError(txtFVal, "");
            errorProvider.SetError(txtSVal, "");
            errorProvider.SetError(txtLeadTime, "");
        }

        /// <summary>
        /// Each field is checked in its own try block, so one failure does not stop the others. For
        /// example, a bad name and a bad order both get error icons, and the method returns false.
        /// </summary>
        private bool ValidateBeforeSave()
        {
            bool bRetVal = true;
            //
            // Run through the validation
            //			
            try
            {
                Validation.ValidateTxtName(txtName.Text);
                // Calling the Validated handler instead of just clearing the error also assigns a
                // new answer ID and rebinds the product group control when nothing is selected,
                // before SaveAnswer runs.
                txtName_Validated(null, null);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(txtName, ex.Message);
                bRetVal = false;
            }

            try
            {
                Validation.ValidateTxtOrder(txtOrder.Text);
                txtOrder_Validated(null, null);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(txtOrder, ex.Message);
                bRetVal = false;
            }

            try
            {
                Validation.ValidateTxtFVal(txtFVal.Text);
                errorProvider.SetError(txtFVal, string.Empty);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(txtFVal, ex.Message);
                bRetVal = false;
            }

            try
            {
                Validation.ValidateTxtLeadTime(txtLeadTime.Text);
                errorProvider.SetError(txtLeadTime, string.Empty);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(txtLeadTime, ex.Message);
                bRetVal = false;
            }

            try
            {
                Validation.ValidateTxtSVal(txtSVal.Text);
                errorProvider.SetError(txtSVal, string.Empty);
            }
            catch (Exception ex)
            {
                errorProvider.SetError(txtSVal, ex.Message);
                bRetVal = false;
            }
            return bRetVal;
        }

        /// <summary>
        /// Edits inside the linked product group control count as unsaved changes, just like field
        /// edits.
        /// </summary>
        private void ctlLinkedProductGroups_DirtyControl()
        {
            bDirty = true;
        }
    }
}
