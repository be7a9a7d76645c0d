/*
 * Edits the answers linked to one dimension within one window set, reading and writing the
 * DimensionAnswers table and its DimensionsToDimensionAnswers link rows through ADO.NET. Loading
 * fills the list box from the link rows. Selecting an entry copies its cached row into the edit
 * fields and binds the product group control to its ID. Every field or product group change sets a
 * shared dirty flag, and adding, closing or changing the selection first asks whether to save.
 * Saving validates name, order and value, then writes the row, adds a link row for a new answer,
 * saves the product groups, and reloads the list with the edited answer reselected.
 */
namespace WeltaRiaEditor {
    using TormeVex.ProductGroups;
    using WeltaRiaEditor.ProductGroups;
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.Windows.Forms;

    public class frmDimensionAnswers : Form {
        private IContainer components;
        /// <summary>
        /// Together with iDimensionID, this selects which link rows are loaded. It is also written
        /// into the link row created for each new answer.
        /// </summary>
        private int iWindowSetID;
        /// <summary>
        /// Supplies the database connections, the delete routine and the context passed to the
        /// product group control.
        /// </summary>
        private EditorAppObject _appObject;
        private Guid iDimensionID;
        /// <summary>
        /// Rows of the answers from the last load, ordered by display name. The selection handler
        /// fills the edit fields from here instead of querying again, so the fields show the
        /// database as of that load.
        /// </summary>
        private DataSet dsDimAns;
        /// <summary>
        /// True when the edit fields hold an answer that is not yet stored. It decides between
        /// insert and update on save, and whether a link row is created. Add sets it, selecting a
        /// list entry clears it, and a save with nothing selected forces it on.
        /// </summary>
        private bool bAddNew;
        private ErrorProvider errorProvider;
        /// <summary>
        /// Answer whose ID is used on save. This is the selected list entry when there is one;
        /// otherwise it is a fresh object created by the defaults or by validating the name box.
        /// </summary>
        private DimensionAnswer currentAnswer;
        /// <summary>
        /// Set by any edit or product group change, and cleared after a load, a save or a
        /// selection. CheckDirty prompts only while it is set.
        /// </summary>
        private bool bDirty;
        private ListBox lstAnswers;
        private Label label1;
        private Label label2;
        private Button butAdd;
        private Button butDelete;
        private Button butSave;
        private Button butClose;
        private TextBox txtValue;
        private TextBox txtOrder;
        private Label label3;
        private TextBox txtName;
        private Label label4;
        private ComboBox drpVisible;
        private TextBox txtBackendName;
        private ProductGroups.ctlProductGroups ctlLinkedProductGroups;
        private TextBox textImage;
        private Label label12;
        private TextBox textDescription;
        private Label label13;
        private TextBox txtInfoLinkURL;
        private TextBox txtInfoLinkIconURL;
        private TextBox txtInfoLinkToolTip;
        private Label label5;
        private Label label6;
        private Label label14;
        private Label label7;
        /// <summary>
        /// The IDs must be stored before Initialize runs, because loading queries by them. Loading
        /// selects the first answer, which fills the fields and fires change events, so the dirty
        /// flag is cleared last.
        /// </summary>
        public frmDimensionAnswers(int WindowSetID, Guid DimensionID, EditorAppObject appObject) {
            this.InitializeComponent();

            // Save off parameters
            this.iWindowSetID = WindowSetID;
            this.iDimensionID = DimensionID;
            this._appObject = appObject;

            // Load the Dimension Answers
            Initialize();

            // Reset dirty flag
            this.bDirty = false;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>

        protected override void Dispose(bool disposing) {
            // Disposing the container also disposes the error provider created in it.
            if(disposing) {
                if(this.components != null) {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Designer layout: texts and positions come from the form's resources. Every edit box, the
        /// visibility list and the product group control report changes to the dirty flag. Name,
        /// order and value also get Validating/Validated handlers, which keep focus in a box until
        /// its text passes.
        /// </summary>
        private void InitializeComponent() {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmDimensionAnswers));
            this.errorProvider = new ErrorProvider(this.components);
            this.lstAnswers = new ListBox();
            this.label1 = new Label();
            this.label2 = new Label();
            this.txtValue = new TextBox();
            this.txtOrder = new TextBox();
            this.butAdd = new Button();
            this.butDelete = new Button();
            this.butSave = new Button();
            this.butClose = new Button();
            this.txtName = new TextBox();
            this.label3 = new Label();
            this.label4 = new Label();
            this.drpVisible = new ComboBox();
            this.txtBackendName = new TextBox();
            this.label7 = new Label();
            this.ctlLinkedProductGroups = new ctlProductGroups();
            this.textImage = new TextBox();
            this.label12 = new Label();
            this.textDescription = new TextBox();
            this.label13 = new Label();
            this.txtInfoLinkURL = new TextBox();
            this.txtInfoLinkIconURL = new TextBox();
            this.txtInfoLinkToolTip = new TextBox();
            this.label5 = new Label();
            this.label6 = new Label();
            this.label14 = new Label();
            ((ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            this.errorProvider.ContainerControl = this;
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectedIndexChanged += new EventHandler(this.lstAnswers_SelectedIndexChanged);
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            resources.ApplyResources(this.txtValue, "txtValue");
            this.txtValue.Name = "txtValue";
            this.txtValue.TextChanged += new EventHandler(this.MakeDirty);
            this.txtValue.Validating += new CancelEventHandler(this.txtValue_Validating);
            this.txtValue.Validated += new EventHandler(this.txtValue_Validated);
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new CancelEventHandler(this.txtOrder_Validating);
            this.txtOrder.Validated += new EventHandler(this.txtOrder_Validated);
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new EventHandler(this.butAdd_Click);
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new EventHandler(this.butDelete_Click);
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new EventHandler(this.butSave_Click);
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new EventHandler(this.butClose_Click);
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new EventHandler(this.MakeDirty);
            this.txtName.Validating += new CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new EventHandler(this.txtName_Validated);
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.drpVisible.DropDownStyle = ComboBoxStyle.DropDownList;
            this.drpVisible.Items.AddRange(new object[] { resources.GetString("drpVisible.Items"), resources.GetString("drpVisible.Items1") });
            resources.ApplyResources(this.drpVisible, "drpVisible");
            this.drpVisible.Name = "drpVisible";
            this.drpVisible.SelectedIndexChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.txtBackendName, "txtBackendName");
            this.txtBackendName.Name = "txtBackendName";
            this.txtBackendName.TextChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            this.ctlLinkedProductGroups.DirtyControl += new ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
            resources.ApplyResources(this.textImage, "textImage");
            this.textImage.Name = "textImage";
            this.textImage.TextChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            resources.ApplyResources(this.textDescription, "textDescription");
            this.textDescription.Name = "textDescription";
            this.textDescription.TextChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            resources.ApplyResources(this.txtInfoLinkURL, "txtInfoLinkURL");
            this.txtInfoLinkURL.Name = "txtInfoLinkURL";
            this.txtInfoLinkURL.TextChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.txtInfoLinkIconURL, "txtInfoLinkIconURL");
            this.txtInfoLinkIconURL.Name = "txtInfoLinkIconURL";
            this.txtInfoLinkIconURL.TextChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.txtInfoLinkToolTip, "txtInfoLinkToolTip");
            this.txtInfoLinkToolTip.Name = "txtInfoLinkToolTip";
            this.txtInfoLinkToolTip.TextChanged += new EventHandler(this.MakeDirty);
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.label14);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtInfoLinkToolTip);
            this.Controls.Add(this.txtInfoLinkIconURL);
            this.Controls.Add(this.txtInfoLinkURL);
            this.Controls.Add(this.textImage);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.textDescription);
            this.Controls.Add(this.label13);
            this.Controls.Add(this.ctlLinkedProductGroups);
            this.Controls.Add(this.txtBackendName);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.drpVisible);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butDelete);
            this.Controls.Add(this.butAdd);
            this.Controls.Add(this.txtOrder);
            this.Controls.Add(this.txtValue);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstAnswers);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmDimensionAnswers";
            this.ShowInTaskbar = false;
            ((ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }


        // prepare for the adventure
        private void Initialize() {

            // Load Dimension Answers
            LoadDimensionAnswers();
        }

        // save the answer
        private void SaveDimensionAnswer() {
            // Writes the edit fields to DimensionAnswers through a data adapter and command
            // builder, inserting or updating according to bAddNew. For a new answer it then adds
            // the link row, and finally it saves the product group links. Both callers run
            // ValidateBeforeSave first.
            string strSQL;
            DataSet dsT;
            DataRow newRow;
            DimensionAnswer thisAnswer = this.currentAnswer;

            // With no list entry selected, the fields can only describe a new answer, so the save
            // becomes an insert even if Add was not pressed.
            if(this.lstAnswers.SelectedItem == null) 
                this.bAddNew = true;

            // For an insert, the always-false filter returns an empty table that still carries the
            // column schema. NewRow then has every column, and the command builder can generate
            // the INSERT.
            if(this.bAddNew == true) {

                // Get DimensionAnswers Record
                strSQL = "select * from DimensionAnswers where 1=0";

                // Make sure we actually have a real ID to use
                if(thisAnswer.AnswerID == Guid.Empty) {
                    // A new answer that never got an ID, for example because the name box was
                    // never validated, gets one here. The product group control is pointed at the
                    // same ID so its links save under it.
                    thisAnswer.AnswerID = Guid.NewGuid();
                    this.ctlLinkedProductGroups.ObjectIDGuid = thisAnswer.AnswerID;
                }

                // Keeps the cached name of the new answer in step with the text box.
                thisAnswer.dname = this.txtName.Text;
            }
            else
                strSQL = "select * from DimensionAnswers where AnswerID = @AnswerID";

            // Execute SqlDataAdapter
            using(SqlConnection thisConnection = this._appObject.GetOpenBrandPPConnection()) {
                using(SqlCommand thisCommand = new SqlCommand(strSQL, thisConnection)) {
                    thisCommand.CommandType = CommandType.Text;
                    // Only the update query takes a parameter.
                    if(this.bAddNew == false)
                        thisCommand.Parameters.AddWithValue("@AnswerID", thisAnswer.AnswerID);
                    SqlDataAdapter thisSqlDataAdapter = new SqlDataAdapter(thisCommand);
                    // The builder generates the INSERT or UPDATE command that Update runs, derived
                    // from the select's schema.
                    SqlCommandBuilder thisCmdBuilder = new SqlCommandBuilder(thisSqlDataAdapter);
                    dsT = new DataSet();
                    thisSqlDataAdapter.Fill(dsT, "DimensionAnswers");

                    // Get the Data Row
                    if(this.bAddNew == true)
                        newRow = dsT.Tables[0].NewRow();
                    else
                        newRow = dsT.Tables[0].Rows[0];

                    // Set the Data Row
                    if(thisAnswer.AnswerID == Guid.Empty) {
                        thisAnswer.AnswerID = Guid.NewGuid();
                        this.ctlLinkedProductGroups.ObjectIDGuid = thisAnswer.AnswerID;
                    }

                    newRow["AnswerID"] = thisAnswer.AnswerID;
                    newRow["DisplayName"] = this.txtName.Text;
                    // Order and value are assigned as raw text, so any conversion to the column
                    // types happens when the row is set. This is why validation must pass first.
                    newRow["FloatValue"] = this.txtValue.Text;
                    newRow["AnswerOrder"] = this.txtOrder.Text;
                    // Visible stores the combo box index, so the item order in the resources
                    // defines the stored values. The selection handler reads the value back as an
                    // index.
                    newRow["Visible"] = this.drpVisible.SelectedIndex;

                    // Empty optional texts are stored as NULL rather than as empty strings. The
                    // three info link fields further down are stored as typed, empty or not.
                    if(this.txtBackendName.Text.Length > 0)
                        newRow["BackendName"] = this.txtBackendName.Text;
                    else
                        newRow["BackendName"] = DBNull.Value;

                    // Help Descriptions
                    if(this.textDescription.Text.Length > 0)
                        newRow["HelpDescription"] = this.textDescription.Text;
                    else
                        newRow["HelpDescription"] = DBNull.Value;
                    if(this.textImage.Text.Length > 0)
                        newRow["HelpImage"] = this.textImage.Text;
                    else
                        newRow["HelpImage"] = DBNull.Value;

                    // Hyperlink for dimension value answer
                    newRow["InfoLinkURL"] = this.txtInfoLinkURL.Text;
                    newRow["InfoLinkIconURL"] = this.txtInfoLinkIconURL.Text;
                    newRow["InfoLinkToolTipMessage"] = this.txtInfoLinkToolTip.Text;

                    // Add New Row if needed
                    if(bAddNew == true)
                        dsT.Tables[0].Rows.Add(newRow);

                    // Save Dataset
                    thisSqlDataAdapter.Update(dsT, "DimensionAnswers");
                }

                // Setup parent association only on AddNew
                if(this.bAddNew == true) {
                    // Get DimensionsToDimensionAnswers Record
                    strSQL = "select * from DimensionsToDimensionAnswers";

                    // Execute SqlDataAdapter
                    using(SqlCommand thisCommand = new SqlCommand(strSQL, thisConnection)) {
                        thisCommand.CommandType = CommandType.Text;
                        SqlDataAdapter thisSqlDataAdapter = new SqlDataAdapter(thisCommand);
                        SqlCommandBuilder thisCmdBuilder = new SqlCommandBuilder(thisSqlDataAdapter);
                        dsT = new DataSet();
                        // The unfiltered select supplies the schema and the INSERT command for the
                        // single new link row added below.
                        thisSqlDataAdapter.Fill(dsT, "DimensionsToDimensionAnswers");

                        newRow = dsT.Tables[0].NewRow();
                        // The link ties the answer to this dialog's dimension and window set,
                        // which is how LoadDimensionAnswers finds it again.
                        newRow["DimensionID"] = this.iDimensionID;
                        newRow["AnswerID"] = thisAnswer.AnswerID;
                        newRow["WindowSetID"] = this.iWindowSetID;
                        dsT.Tables[0].Rows.Add(newRow);

                        // Save Dataset
                        thisSqlDataAdapter.Update(dsT, "DimensionsToDimensionAnswers");
                    }
                }
            }

            // Save any Linked Unit types
            this.ctlLinkedProductGroups.SaveData();

            // Reset dirty flag
            this.bDirty = false;

        }

        // delete the answer
        private bool DeleteDimensionAnswer() {
            // Asks for confirmation naming the selected answer, then deletes through the shared
            // data access routine. Returns true only when the user confirmed, so the caller knows
            // to reload. Pending edits are not checked here.
            bool bDelete = false;

            // get the currently selected item
            if(this.lstAnswers.SelectedItem != null) {

                // cast the selected item to object
                DimensionAnswer thisInfo = (DimensionAnswer)this.lstAnswers.SelectedItem;

                // Display the prompt
                if(MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, thisInfo.dname), this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes) {
                    // Delete
                    this._appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.WindowSetDimensions, thisInfo.AnswerID, 0);

                    bDelete = true;
                }
            }
            return bDelete;
        }

        // reload the answers
        private void ReloadDimensionAnswers() {
            // The list is ordered by DisplayName, so the selected answer is found again by its ID
            // after a rename or insert. Setting the index raises SelectedIndexChanged, which
            // refills the fields. With nothing selected the index is -1 and the selection is cleared.
            int index = this.lstAnswers.SelectedIndex;
            // Only the ID survives the reload. The old index is kept as the fallback when the ID
            // is not found in the new list.
            Guid selectedID = this.lstAnswers.SelectedItem != null ? ((DimensionAnswer)this.lstAnswers.SelectedItem).AnswerID : Guid.Empty;

            // reload the set list
            LoadDimensionAnswers();
            if(selectedID != Guid.Empty) {
                // Example: renaming "Zinc" to "Alpha" moves it from index 2 to index 0. The loop
                // finds its ID at 0 and selects it there.
                for(int i = 0; i < this.lstAnswers.Items.Count; i++) {
                    if(((DimensionAnswer)this.lstAnswers.Items[i]).AnswerID == selectedID)
                        index = i;
                }
            }

            // select the just edited item
            this.lstAnswers.SelectedIndex = index;
        }

        // load the answers
        private void LoadDimensionAnswers() {
            // Fills the list with two queries: first the answer IDs linked to this dimension and
            // window set, then those answers' rows ordered by display name. The rows stay in
            // dsDimAns for the selection handler.
            string strSQL;
            DimensionAnswer thisAnswer;
            System.Collections.ArrayList arrA = new System.Collections.ArrayList();

            // clear all existing values
            this.lstAnswers.Items.Clear();

            // Get the Answers that comprise this MultiList
            strSQL = "select AnswerID from DimensionsToDimensionAnswers " +
                "where DimensionID = @DimensionID and WindowSetID = @WindowSetID";

            // Execute the Reader for the application details
            using(SqlConnection thisConnection = this._appObject.GetOpenBrandPPConnection()) {
                using(SqlCommand thisCommand = new SqlCommand(strSQL, thisConnection)) {
                    thisCommand.CommandType = CommandType.Text;
                    thisCommand.Parameters.AddWithValue("@DimensionID", this.iDimensionID);
                    thisCommand.Parameters.AddWithValue("@WindowSetID", this.iWindowSetID);
                    // Execute the Reader
                    using(SqlDataReader thisReader = thisCommand.ExecuteReader()) {
                        // Go through the records
                        while(thisReader.Read()) {
                            arrA.Add(thisReader.GetGuid(0));
                        }
                        thisReader.Close();
                    }
                }

                // Load the MultiList Answers
                if(arrA.Count > 0) {
                    // With no linked IDs, no second query runs: the list stays empty and dsDimAns
                    // keeps whatever was loaded before.
                    strSQL = "select * from DimensionAnswers " + 
                        "where AnswerID = @Answer0";
                    // One parameter per ID. For three IDs the text ends up as "... where AnswerID
                    // = @Answer0 or AnswerID = @Answer1 or AnswerID = @Answer2 order by
                    // DimensionAnswers.DisplayName".
                    for(int i = 1; i < arrA.Count; i++)
                        strSQL += " or AnswerID = @Answer" + i.ToString();
                    strSQL += " order by DimensionAnswers.DisplayName";
                    this.dsDimAns = new DataSet();

                    // Execute SqlDataAdapter
                    using(SqlCommand thisCommand = new SqlCommand(strSQL, thisConnection)) {
                        thisCommand.CommandType = CommandType.Text;
                        for(int i = 0; i < arrA.Count; i++)
                            thisCommand.Parameters.AddWithValue("@Answer" + i.ToString(), arrA[i]);
                        SqlDataAdapter thisSqlDataAdapter = new SqlDataAdapter(thisCommand);
                        thisSqlDataAdapter.Fill(this.dsDimAns, "DimensionAnswers");
                    }

                    // See if we have any records to load
                    if(dsDimAns.Tables[0].Rows.Count > 0) {
                        // load the list of items from the dataset
                        this.lstAnswers.Items.Clear();
                        // BeginUpdate/EndUpdate suppress redrawing while the items are added.
                        this.lstAnswers.BeginUpdate();
                        foreach(DataRow myrow in dsDimAns.Tables[0].Rows) {
                            thisAnswer = new DimensionAnswer();
                            // Only the ID and display name go into the list items; the other
                            // columns are read from dsDimAns on selection.
                            thisAnswer.AnswerID = (Guid)myrow["AnswerID"];
                            thisAnswer.dname = (string)myrow["DisplayName"];
                            lstAnswers.Items.Add(thisAnswer);
                        }
                        this.lstAnswers.EndUpdate();

                        // Attempt to Select First Item
                        try {
                            // Selecting the first answer raises SelectedIndexChanged, which fills
                            // the edit fields. Any exception from that chain is swallowed.
                            this.lstAnswers.SelectedIndex = 0;
                        }
                        catch {
                        }
                    }
                }
            }

            // reset the dirty flag
            this.bDirty = false;
        }

        #region AskForSave
        /// <summary>
        /// Runs before leaving the current answer. Returns false only when the user chose to save
        /// but validation failed, which tells the caller to stop. Choosing No discards the edits by
        /// clearing the flag, and a clean form passes straight through.
        /// </summary>
        private bool CheckDirty() {
            this.ClearAllErrors();
            bool bchange = true;
            if(this.bDirty == true)
                if(MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes) {
                    // A successful save reloads and reselects, which raises SelectedIndexChanged
                    // and re-enters this method. By then the flag is already cleared, so no second
                    // prompt appears.
                    if(ValidateBeforeSave() == true) {
                        // save the existing answer
                        SaveDimensionAnswer();

                        // Reload the List
                        ReloadDimensionAnswers();
                    } else {
                        // error prompt that we cannot save as the data is invalid
                        System.Windows.Forms.MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text,
                            MessageBoxButtons.OK);
                        return false;
                    }
                } else
                    this.bDirty = false;
            return bchange;
        }
        #endregion
        #region Validation

        /// <summary>
        /// Clears the error icons of the three validated boxes so old messages don't linger on
        /// another answer.
        /// </summary>
        private void ClearAllErrors() {
            // Clear Error Provider
            this.errorProvider.SetError(this.txtName, "");
            this.errorProvider.SetError(this.txtOrder, "");
            this.errorProvider.SetError(this.txtValue, "");
        }

        /// <summary>
        /// Runs the same three field checks as the Validating handlers, but collects every failure
        /// instead of stopping at the first, so each invalid box shows its error at once. The
        /// Validation methods signal failure by throwing, and the exception message becomes the
        /// error text.
        /// </summary>
        private bool ValidateBeforeSave() {
            // Perform before saving validation
            bool bIsValid = true;
            try {
                Validation.ValidateTxtName(this.txtName.Text);
                // Only the error is cleared here; a new answer keeps the ID and product group
                // links it was given when the name box was validated.
                this.errorProvider.SetError(this.txtName, string.Empty);
            } catch(Exception ex) {
                this.errorProvider.SetError(this.txtName, ex.Message);
                bIsValid = false;
            }

            try {
                Validation.ValidateTxtOrder(this.txtOrder.Text);
                // Calls the Validated handler directly; it only clears the error icon.
                this.txtOrder_Validated(null, null);
            } catch(Exception ex) {
                this.errorProvider.SetError(this.txtOrder, ex.Message);
                bIsValid = false;
            }

            try {
                Validation.ValidateTxtValue(this.txtValue.Text);
                this.errorProvider.SetError(this.txtValue, string.Empty);
            } catch(Exception ex) {
                this.errorProvider.SetError(this.txtValue, ex.Message);
                bIsValid = false;
            }

            return bIsValid;
        }
        #endregion
        #region Button Events

        /// <summary>
        /// Empties every edit field for a new answer and drops the list selection. Text and index
        /// changes here fire MakeDirty. The selection handler clears the flag after calling this.
        /// </summary>
        private void RestoreDefaults() {
            // reset the current answer
            this.currentAnswer = new DimensionAnswer();
            this.lstAnswers.SelectedItem = null;
            this.txtName.Text = "";
            this.txtOrder.Text = "";
            this.txtValue.Text = "";
            this.drpVisible.SelectedIndex = 1;    // Default to visible
            this.txtBackendName.Text = "";
            this.textDescription.Text = "";
            this.textImage.Text = "";
            this.lstAnswers.SelectedItem = null;
            this.ctlLinkedProductGroups.Clear();
            this.txtInfoLinkURL.Text = string.Empty;
            this.txtInfoLinkIconURL.Text = string.Empty;
            this.txtInfoLinkToolTip.Text = string.Empty;
        }

        /// <summary>
        /// CheckDirty runs first so the edits of the answer being left are saved or dropped before
        /// the fields are cleared. If that save fails validation, the fields are left as they were.
        /// </summary>
        private void butAdd_Click(object sender, EventArgs e) {
            if(CheckDirty() == false)
                return;

            // Indicate this is a new answer
            this.bAddNew = true;

            // Restore the defaults
            this.RestoreDefaults();
        }

        /// <summary>
        /// The plain load selects the first answer afterwards, because the deleted one cannot be
        /// reselected.
        /// </summary>
        private void butDelete_Click(object sender, EventArgs e) {
            // delete the currently selected answer and then reload the list
            if(DeleteDimensionAnswer() == true)
                LoadDimensionAnswers();
        }

        /// <summary>
        /// Saves without asking. If any field is invalid nothing is saved, and the error icons show
        /// which boxes failed.
        /// </summary>
        private void butSave_Click(object sender, EventArgs e) {

            if(this.ValidateBeforeSave() == true) {
                // save the existing answer
                SaveDimensionAnswer();

                // Load Dimensions
                ReloadDimensionAnswers();
            } else {
                System.Windows.Forms.MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text,
                    MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Setting DialogResult closes the form when it was shown with ShowDialog. Unsaved edits
        /// are resolved first, and a failed validation keeps the form open.
        /// </summary>
        private void butClose_Click(object sender, EventArgs e) {
            if(CheckDirty() == false)
                return;

            // set the return code to ok
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Copies the newly selected answer's cached row into the edit fields; selecting nothing
        /// shows the defaults for a new answer. Filling the fields fires MakeDirty, so the flag is
        /// cleared at the end.
        /// </summary>
        private void lstAnswers_SelectedIndexChanged(object sender, EventArgs e) {
            if(CheckDirty() == false)
                return;

            // move to the current selected item
            if(this.lstAnswers.SelectedItem != null) {
                this.bAddNew = false;

                // Cast Selected Object To Proper Type
                DimensionAnswer newAnswer = (DimensionAnswer)this.lstAnswers.SelectedItem;
                this.currentAnswer = newAnswer;

                // map the selected items data to the current values
                DataRow[] rows;
                // The quoted ID text is matched against the AnswerID column of the cached rows.
                // When no row matches, the fields keep their previous contents.
                string sFilter = "AnswerID = '" + newAnswer.AnswerID.ToString() + "'";
                rows = dsDimAns.Tables[0].Select(sFilter);
                if(rows.Length > 0) {
                    this.txtName.Text = Convert.ToString(rows[0]["DisplayName"]);
                    this.txtValue.Text = Convert.ToString(rows[0]["FloatValue"]);
                    this.txtOrder.Text = Convert.ToString(rows[0]["AnswerOrder"]);
                    // The stored Visible value is used directly as the combo box index, mirroring
                    // how the save writes it.
                    this.drpVisible.SelectedIndex = Convert.ToInt32(rows[0]["Visible"]);

                    // Backend Name
                    if(rows[0].IsNull("BackendName") == false)
                        this.txtBackendName.Text = Convert.ToString(rows[0]["BackendName"]);
                    else
                        this.txtBackendName.Text = "";

                    // Help Image and Description
                    if(rows[0].IsNull("HelpImage") == false)
                        this.textImage.Text = Convert.ToString(rows[0]["HelpImage"]);
                    else
                        this.textImage.Text = "";
                    if(rows[0].IsNull("HelpDescription") == false)
                        this.textDescription.Text = Convert.ToString(rows[0]["HelpDescription"]);
                    else
                        this.textDescription.Text = "";

                    // Product Groups
                    this.ctlLinkedProductGroups.Clear();
                    // Clearing and re-initializing binds the product group control to this
                    // answer's ID, so its links load now and later save under that ID.
                    this.ctlLinkedProductGroups.Initialize(this._appObject, LinkedObjectsForProductGroups.AccessoryDimAnswer, newAnswer.AnswerID, ProductGroupTypes.HardwareProductGroup);

                    // Hyperlink for dimension value answer
                    if(rows[0]["InfoLinkURL"] != DBNull.Value)
                        this.txtInfoLinkURL.Text = rows[0]["InfoLinkURL"].ToString();
                    else
                        this.txtInfoLinkURL.Text = string.Empty;

                    if(rows[0]["InfoLinkIconURL"] != DBNull.Value)
                        this.txtInfoLinkIconURL.Text = rows[0]["InfoLinkIconURL"].ToString();
                    else
                        this.txtInfoLinkIconURL.Text = string.Empty;

                    if(rows[0]["InfoLinkToolTipMessage"] != DBNull.Value)
                        this.txtInfoLinkToolTip.Text = rows[0]["InfoLinkToolTipMessage"].ToString();
                    else
                        this.txtInfoLinkToolTip.Text = string.Empty;
                }
            }
            else {
                RestoreDefaults();
            }

            // set dirty flag to false - as we have just loaded the data.
            this.bDirty = false;
        }
        #endregion
        #region Field Validation

        /// <summary>
        /// Cancelling keeps focus in the box and selects its text for retyping. The error icon
        /// shows the exception message.
        /// </summary>
        private void txtName_Validating(object sender, CancelEventArgs e) {
            try {
                Validation.ValidateTxtName(this.txtName.Text);
            } catch(Exception ex) {
                e.Cancel = true;
                this.txtName.Select(0, this.txtName.Text.Length);
                this.errorProvider.SetError(this.txtName, ex.Message);
            }
        }

        /// <summary>
        /// With no list entry selected, the name belongs to a new answer. A fresh answer object
        /// with a new ID is created and the product group control is bound to it. This repeats on
        /// every successful validation while nothing is selected, each time with a new ID and
        /// cleared links.
        /// </summary>
        private void txtName_Validated(object sender, EventArgs e) {
            this.errorProvider.SetError(this.txtName, "");

            if(this.lstAnswers.SelectedItem == null) {
                this.currentAnswer = new DimensionAnswer();
                this.currentAnswer.AnswerID = Guid.NewGuid();
                this.ctlLinkedProductGroups.Clear();
                this.ctlLinkedProductGroups.Initialize(this._appObject, LinkedObjectsForProductGroups.AccessoryDimAnswer, this.currentAnswer.AnswerID, ProductGroupTypes.HardwareProductGroup);
            }
        }

        /// <summary>
        /// Same pattern as the name box: a failed check keeps focus in the box and shows the
        /// message.
        /// </summary>
        private void txtValue_Validating(object sender, CancelEventArgs e) {
            try {
                Validation.ValidateTxtValue(this.txtValue.Text);
            } catch(Exception ex) {
                e.Cancel = true;
                this.txtValue.Select(0, this.txtValue.Text.Length);
                this.errorProvider.SetError(this.txtValue, ex.Message);
            }
        }

        private void txtValue_Validated(object sender, EventArgs e) {
            this.errorProvider.SetError(this.txtValue, "");
        }

        /// <summary>
        /// Same pattern as the name and value boxes, using the order check.
        /// </summary>
        private void txtOrder_Validating(object sender, CancelEventArgs e) {
            try {
                Validation.ValidateTxtOrder(this.txtOrder.Text);
            } catch(Exception ex) {
                e.Cancel = true;
                this.txtOrder.Select(0, this.txtOrder.Text.Length);
                this.errorProvider.SetError(this.txtOrder, ex.Message);
            }
        }

        private void txtOrder_Validated(object sender, EventArgs e) {
            this.errorProvider.SetError(this.txtOrder, "");
        }
        #endregion
        /// <summary>
        /// Shared change handler for all edit boxes and the visibility list.
        /// </summary>
        private void MakeDirty(object sender, EventArgs e) {
            this.bDirty = true;
        }

        /// <summary>
        /// Raised by the product group control when its links change, so those changes count as
        /// unsaved edits too.
        /// </summary>
        private void ctlLinkedProductGroups_DirtyControl() {
            this.bDirty = true;
        }
    }
}
