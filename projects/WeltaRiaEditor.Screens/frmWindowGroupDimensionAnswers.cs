/*
 * Modal dialog that shows the answers linked to one dimension within one window group, lets the
 * user edit an answer's fields, and adds, updates or deletes answers in SQL Server.
 * LoadDimensionAnswers fills lstAnswers with DimensionAnswer items and keeps the full rows in
 * dsDimAns. Selecting an item copies its row into the edit controls. Edits set bDirty through
 * MakeDirty unless m_bLoading is set. CheckDirty offers to save before the selection changes, the
 * form is cleared or it closes. SaveDimensionAnswer writes WindowGroupDimensionAnswers and, for a
 * new answer, also inserts the link row that ties it to this dimension and window group.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{

	/// <summary>
	/// Editor for the dimension answers of a window group.
	/// </summary>
	public partial class frmWindowGroupDimensionAnswers : System.Windows.Forms.Form
	{
		/// <summary>
		/// Application object that supplies open connections and the data access layer; every
		/// database call on this form goes through it.
		/// </summary>
		WeltaRiaEditor.EditorAppObject _appObject;
		private System.ComponentModel.IContainer components;
		#region Construction and Setup.

		/// <summary>
		/// gAnswerID picks the answer selected after the first load; Guid.Empty, or an ID not in
		/// the list, leaves nothing selected.
		/// </summary>
		public frmWindowGroupDimensionAnswers(int WindowGroupID,Guid DimensionID,WeltaRiaEditor.EditorAppObject appObject,Guid gAnswerID)
		{
			// Set before the controls exist so that the TextChanged events raised by
			// RestoreDefaults and by the first load go through MakeDirty without marking the form
			// dirty.
			m_bLoading = true;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Do our intialization stuff
			this.iWindowGroupID = WindowGroupID;
			// The dimension is keyed by a Guid, while the window group is keyed by an int; both go
			// into the link table filter and the link row.
			this.iDimensionID = DimensionID;
			this._appObject = appObject;
			
			// Set up Defaults.
			this.RestoreDefaults();
			
			//Load from the database.
			this.Initialize(gAnswerID);

			// Clear Dirty flag.. We would have marked the form Dirty
			// while object initialization.
			bDirty = false;
			// Cleared only after bDirty is reset, so from here on any user edit marks the form
			// dirty.
			m_bLoading = false;

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Components are released only on an explicit Dispose; on the finalizer path only the
			// base class runs.
			if( disposing )
			{
				if (components != null) 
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowGroupDimensionAnswers));
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.lstAnswers = new System.Windows.Forms.ListBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtValue = new System.Windows.Forms.TextBox();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.butClear = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.txtName = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.drpVisible = new System.Windows.Forms.ComboBox();
            this.txtBackendName = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.textImage = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.textDescription = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.txtInfoLinkURL = new System.Windows.Forms.TextBox();
            this.txtInfoLinkIconURL = new System.Windows.Forms.TextBox();
            this.txtInfoLinkToolTip = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            // 
            // lstAnswers
            // 
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // txtValue
            // 
            resources.ApplyResources(this.txtValue, "txtValue");
            this.txtValue.Name = "txtValue";
            this.txtValue.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtValue.Validating += new System.ComponentModel.CancelEventHandler(this.txtValue_Validating);
            this.txtValue.Validated += new System.EventHandler(this.txtValue_Validated);
            // 
            // txtOrder
            // 
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtOrder_Validating);
            this.txtOrder.Validated += new System.EventHandler(this.txtOrder_Validated);
            // 
            // butClear
            // 
            resources.ApplyResources(this.butClear, "butClear");
            this.butClear.Name = "butClear";
            this.butClear.Click += new System.EventHandler(this.butClear_Click);
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // drpVisible
            // 
            this.drpVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.drpVisible.Items.AddRange(new object[] {
            resources.GetString("drpVisible.Items"),
            resources.GetString("drpVisible.Items1")});
            resources.ApplyResources(this.drpVisible, "drpVisible");
            this.drpVisible.Name = "drpVisible";
            this.drpVisible.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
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
            // label12
            // 
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            // 
            // textDescription
            // 
            resources.ApplyResources(this.textDescription, "textDescription");
            this.textDescription.Name = "textDescription";
            this.textDescription.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label13
            // 
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            // 
            // txtInfoLinkURL
            // 
            resources.ApplyResources(this.txtInfoLinkURL, "txtInfoLinkURL");
            this.txtInfoLinkURL.Name = "txtInfoLinkURL";
            this.txtInfoLinkURL.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // txtInfoLinkIconURL
            // 
            resources.ApplyResources(this.txtInfoLinkIconURL, "txtInfoLinkIconURL");
            this.txtInfoLinkIconURL.Name = "txtInfoLinkIconURL";
            this.txtInfoLinkIconURL.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // txtInfoLinkToolTip
            // 
            resources.ApplyResources(this.txtInfoLinkToolTip, "txtInfoLinkToolTip");
            this.txtInfoLinkToolTip.Name = "txtInfoLinkToolTip";
            this.txtInfoLinkToolTip.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // label14
            // 
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            // 
            // frmWindowGroupDimensionAnswers
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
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
            this.Controls.Add(this.txtBackendName);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.drpVisible);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butDelete);
            this.Controls.Add(this.butClear);
            this.Controls.Add(this.txtOrder);
            this.Controls.Add(this.txtValue);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstAnswers);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindowGroupDimensionAnswers";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		#endregion

		#region Data Members
		
		// Window Group we are working with
		private int iWindowGroupID;
		//Dimension we are working with
		private Guid iDimensionID;
		// Dataset with the loaded Dimension Answers.
		private DataSet dsDimAns;
		// Flag to tell us if we are dealing with a new
		// dimension answer.
		private bool bAddNew;
		// Error provider to display errors to the user.
		private System.Windows.Forms.ErrorProvider errorProvider;
		// Structure to maintain the currently selected answer.
		private DimensionAnswer currentAnswer;
		// Flag to maintain the state of whether we need to save changes.
		private bool bDirty;
		// Flag to maintain whether the dialog is still initializing
		private bool m_bLoading;
		#endregion

		#region Initialization and Validation

		/// <summary>
		/// Do all data intialization here.
		/// </summary>
		private void Initialize(Guid gAnswerIDToSelect)
		{
            // Loading is the only data initialization; the constructor passes the answer to select
            // straight through.
            this.LoadDimensionAnswers(gAnswerIDToSelect);
		}

        #region Database Methods

        /// <summary>
        /// Save the dimension answer
        /// </summary>
        private void SaveDimensionAnswer()
        {
            // With no list item selected the save always takes the insert path, whatever bAddNew
            // held before.
            if (lstAnswers.SelectedItem == null) {
                bAddNew = true;
            }

            string strSql;
            DataSet ds;
            DataRow dr;

            var ans = currentAnswer;

            if (bAddNew)
            {
                // The always-false filter returns no rows but gives the adapter the table's
                // columns, so NewRow has the right schema and SqlCommandBuilder can derive the
                // INSERT.
                strSql = "select * from WindowGroupDimensionAnswers where 1=0";
                // txtName_Validated may already have given currentAnswer a fresh ID; a new one is
                // made only if it is still empty.
                if (ans.AnswerID == System.Guid.Empty)
                {
                    ans.AnswerID = System.Guid.NewGuid();
                }
                ans.dname = this.txtName.Text;
            }
            else
            {
                // The update path reads back the single row for this AnswerID; Rows[0] below
                // requires that this query return it.
                strSql = "select * from  WindowGroupDimensionAnswers where AnswerID = '" + ans.AnswerID + "'";
            }

            // One connection serves both the answer write and, for a new answer, the link insert.
            using (var conn = this._appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    // The builder supplies the INSERT and UPDATE commands that da.Update uses,
                    // derived from the select text.
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    ds = new DataSet();
                    da.Fill(ds, "WindowGroupDimensionAnswers");
                    if (bAddNew)
                        dr = ds.Tables[0].NewRow();
                    else
                        dr = ds.Tables[0].Rows[0];
                    // Covers any path that reaches the write with an empty ID, so the row is never
                    // written with Guid.Empty as its key.
                    if (ans.AnswerID == Guid.Empty)
                    {
                        ans.AnswerID = Guid.NewGuid();
                    }
                    dr["AnswerID"] = ans.AnswerID;
                    dr["DisplayName"] = txtName.Text;
                    // Text is assigned as-is and the DataRow converts it to the column type; both
                    // callers run ValidateBeforeSave first, which checks name, order and value.
                    dr["FloatValue"] = txtValue.Text;
                    dr["AnswerOrder"] = txtOrder.Text;
                    // Visible stores the drop-down index, so the item order in drpVisible is the
                    // stored value (RestoreDefaults picks index 1).
                    dr["Visible"] = drpVisible.SelectedIndex;
                    // Empty backend name, description and image are stored as NULL, while the
                    // three info-link fields below store empty strings.
                    if (txtBackendName.Text.Length > 0)
                        dr["BackendName"] = txtBackendName.Text;
                    else
                        dr["BackendName"] = DBNull.Value;
                    if (this.textDescription.Text.Length > 0)
                        dr["HelpDescription"] = this.textDescription.Text;
                    else
                        dr["HelpDescription"] = DBNull.Value;
                    if (textImage.Text.Length > 0)
                        dr["HelpImage"] = textImage.Text;
                    else
                        dr["HelpImage"] = DBNull.Value;

                    dr["InfoLinkURL"] = txtInfoLinkURL.Text;
                    dr["InfoLinkIconURL"] = txtInfoLinkIconURL.Text;
                    dr["InfoLinkToolTipMessage"] = txtInfoLinkToolTip.Text;

                    // A new row must be added to the table before Update so the adapter sees it as
                    // Added and issues an INSERT; an edited row is already in the table as
                    // Modified.
                    if (bAddNew)
                        ds.Tables[0].Rows.Add(dr);

                    // Sends one INSERT or UPDATE for the changed row, using the builder's
                    // commands.
                    da.Update(ds, "WindowGroupDimensionAnswers");
                }

                // The link row is what LoadDimensionAnswers queries first, so without it a new
                // answer would not appear in the list for this dimension and window group.
                if (bAddNew)
                {
                    // This select has no filter, so Fill reads every link row; only the one added
                    // row is Added, so Update sends just that INSERT.
                    strSql = "select * from WindowGroupDimensionsToDimensionAnswers";
                    using (SqlCommand cmd = new SqlCommand(strSql, conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        SqlDataAdapter da = new SqlDataAdapter(cmd);
                        SqlCommandBuilder cb = new SqlCommandBuilder(da);
                        ds = new DataSet();
                        da.Fill(ds, "WindowGroupDimensionsToDimensionAnswers");
                        dr = ds.Tables[0].NewRow();

                        dr["DimensionID"] = iDimensionID;
                        dr["AnswerID"] = ans.AnswerID;
                        dr["WindowGroupID"] = iWindowGroupID;

                        ds.Tables[0].Rows.Add(dr);

                        da.Update(ds, "WindowGroupDimensionsToDimensionAnswers");

                    }

                }

            }

            // After a successful write the form counts as clean; an exception above leaves bDirty
            // unchanged.
            bDirty = false;
		}

        /// <summary>
        /// Delete the dimension answer.
        /// </summary>
        /// <returns></returns>
        private bool DeleteDimensionAnswer()
        {

            // Returns true only when an item is selected and the user confirms, so the caller
            // clears and reloads only after a delete was requested.
            bool bRet = false;

            if (lstAnswers.SelectedItem != null)
            {
                // The list items are DimensionAnswer objects, so the cast gives the ID and display
                // name without another query.
                DimensionAnswer ans = (DimensionAnswer)lstAnswers.SelectedItem;

                // Ask the user.
                if (MessageBox.Show(this, String.Format(Strings.AreYouSureYouWantToDelete, ans.dname), this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    _appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.WindowGroupDimensions, ans.AnswerID, 0);
                    bRet = true;
                }
            }

            return bRet;
        }

        /// <summary>
        /// Loads the dimension answers per window group level
        /// </summary>
        /// <param name="gAnswerIDToSelect"></param>
        private void LoadDimensionAnswers(Guid gAnswerIDToSelect)
        {
            // Loads in two steps: the answer IDs linked to this dimension and window group, then
            // the answer rows for those IDs sorted by DisplayName.
            string strSql;
            DimensionAnswer ans;
            // Holds boxed Guids; each one is formatted into the second query through string
            // concatenation.
            var listAnsIDs = new ArrayList();
            // clear
            lstAnswers.Items.Clear();
            // get the answers
            strSql = "select AnswerID from WindowGroupDimensionsToDimensionAnswers where DimensionID = '" + iDimensionID.ToString() + "' and WindowGroupID = " + iWindowGroupID.ToString() + "";
            using (SqlConnection connection = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand command = new SqlCommand(strSql, connection))
                {
                    command.CommandType = System.Data.CommandType.Text;
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // GetGuid requires AnswerID to be a non-null uniqueidentifier column.
                            listAnsIDs.Add(reader.GetGuid(0));
                        }

                        reader.Close();
                    }
                }

                // With no linked IDs the list stays empty and dsDimAns keeps whatever it held
                // before.
                if (listAnsIDs.Count > 0)
                {
                    // we got those, now go get names
                    // have to build a string =(
                    strSql = "select * from WindowGroupDimensionAnswers where AnswerID = '" + listAnsIDs[0] + "'";
                    // For IDs A, B and C the filter becomes "AnswerID = 'A' or AnswerID = 'B' or
                    // AnswerID = 'C'", followed by the DisplayName ordering.
                    for (var i = 1; i < listAnsIDs.Count; i++)
                    { strSql += " or AnswerID = '" + listAnsIDs[i] + "'"; }
                    strSql += " order by WindowGroupDimensionAnswers.DisplayName";

                    dsDimAns = new DataSet();
                    using (SqlCommand command = new SqlCommand(strSql, connection))
                    {
                        command.CommandType = System.Data.CommandType.Text;
                        var adapt = new SqlDataAdapter(command);
                        adapt.Fill(dsDimAns, "WindowGroupDimensionAnswers");
                    }

                    if (dsDimAns.Tables[0].Rows.Count > 0)
                    {
                        // add to list.
                        lstAnswers.Items.Clear();
                        // BeginUpdate and EndUpdate stop the list from redrawing once per added
                        // item.
                        lstAnswers.BeginUpdate();
                        var gSelectedIndex = -1;
                        foreach (DataRow row in dsDimAns.Tables[0].Rows)
                        {
                            ans = new DimensionAnswer();
                            ans.AnswerID = (Guid)row["AnswerID"];
                            // The direct cast requires DisplayName to be non-null; a DBNull value
                            // would throw.
                            ans.dname = (string)row["DisplayName"];
                            lstAnswers.Items.Add(ans);
                            // The recorded index is the item's position in the list, which follows
                            // the DisplayName order of the query.
                            if (ans.AnswerID == gAnswerIDToSelect)
                            { gSelectedIndex = lstAnswers.Items.Count - 1; }
                        }
                        lstAnswers.EndUpdate();
                        // Setting the index raises lstAnswers_SelectedIndexChanged when it
                        // changes, and that handler fills the edit controls from dsDimAns.
                        lstAnswers.SelectedIndex = gSelectedIndex;
                    }
                }
            }

            // Filling the controls raises TextChanged, so the flag is reset to leave the freshly
            // loaded form clean.
            bDirty = false;
        }

        /// <summary>
        /// Checks to see if we need to save the changes the user made.
        /// </summary>
        /// <returns></returns>
        private bool CheckDirty()
        {
            // Errors from an earlier attempt are cleared before the prompt, so only this check's
            // failures are marked.
            ClearAllErrors();
            if (bDirty)
            {
                // Returns false only when the user chose to save and validation failed; callers
                // then stop. A successful save, a refusal, or a form that is not dirty returns
                // true.
                if (MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    if (ValidateBeforeSave())
                    {
                        SaveDimensionAnswer();
                        ReloadDimensionAnswers();
                    }
                    else
                    {
                        MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, MessageBoxButtons.OK);
                        return false;
                    }
                }
                else
                {
                    // Answering No discards the edits by clearing the flag; the caller's next step
                    // overwrites the fields.
                    bDirty = false;
                }
            }
            return true;
        }

        /// <summary>
        /// Clear all error provider errors.
        /// </summary>
        private void ClearAllErrors()
        {
            // Only the three validated controls ever get an error, so only these are cleared.
            this.errorProvider.SetError(this.txtName, "");
            this.errorProvider.SetError(this.txtOrder, "");
            this.errorProvider.SetError(this.txtValue, "");
        }

        /// <summary>
        /// Validate the form before saving, and mark any bad fields using the error provider.
        /// </summary>
        /// <returns></returns>
        private bool ValidateBeforeSave()
        {
            // All three checks run even after one fails, so every invalid field is marked in one
            // pass.
            bool bRet = true;
            try
            {
                // The validator signals failure by throwing, and the exception message becomes the
                // error shown beside the control.
                Validation.ValidateTxtName(this.txtName.Text);
                // Besides clearing the error, this gives currentAnswer a new answer with a fresh
                // ID whenever no list item is selected.
                this.txtName_Validated(null, null);
            }
            catch (Exception ex)
            {
                this.errorProvider.SetError(this.txtName, ex.Message);
                bRet = false;
            }
            try
            {
                Validation.ValidateTxtOrder(this.txtOrder.Text);
                this.txtOrder_Validated(null, null);
            }
            catch (Exception ex)
            {
                this.errorProvider.SetError(this.txtOrder, ex.Message);
                bRet = false;
            }
            try
            {
                Validation.ValidateTxtValue(this.txtValue.Text);
                this.errorProvider.SetError(this.txtValue, string.Empty);
            }
            catch (Exception ex)
            {
                this.errorProvider.SetError(this.txtValue, ex.Message);
                bRet = false;
            }
            return bRet;
        }

        #endregion

        #endregion

        #region UI Functions

        /// <summary>
        /// Resets the UI to reflect the default dimension answer.
        /// </summary>
        private void RestoreDefaults()
        {
            // The new answer starts with an empty AnswerID, which makes SaveDimensionAnswer
            // generate one.
            currentAnswer = new DimensionAnswer();
            // Clearing the selection raises lstAnswers_SelectedIndexChanged when an item was
            // selected; the text assignments below raise TextChanged, which marks the form dirty
            // unless m_bLoading is set.
            lstAnswers.SelectedItem = null;
            txtName.Text = "";
            txtOrder.Text = "0";
            txtValue.Text = "";
            // Index 1 is the default Visible value for a new answer.
            drpVisible.SelectedIndex = 1;
            txtBackendName.Text = "";
            textDescription.Text = "";
            textImage.Text = "";
            lstAnswers.SelectedItem = null;
            txtInfoLinkURL.Text = string.Empty;
            txtInfoLinkIconURL.Text = string.Empty;
            txtInfoLinkToolTip.Text = string.Empty;
        }

        #region Event Handlers

        /// <summary>
        /// Handles the Clear button click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void butClear_Click(object sender, System.EventArgs e)
        {
            // Unsaved edits are offered for saving first; if that save fails validation, the form
            // is left as it is.
            if (!CheckDirty())
                return;
            // Marks the next save as an insert of a new answer.
            bAddNew = true;
            RestoreDefaults();
        }

        /// <summary>
        /// Handles the delete button click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void butDelete_Click(object sender, System.EventArgs e)
        {
            if (DeleteDimensionAnswer())
            {
                // The fields are reset and the list reloaded with Guid.Empty, so no item is
                // selected after a delete.
                RestoreDefaults();
                LoadDimensionAnswers(Guid.Empty);
            }
        }
        /// <summary>
        /// Handels the save button click event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void butSave_Click(object sender, System.EventArgs e)
        {
            // Invalid input leaves all fields and error marks in place so the user can correct
            // them.
            if (ValidateBeforeSave())
            {
                SaveDimensionAnswer();
                ReloadDimensionAnswers();
            }
            else
                MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, MessageBoxButtons.OK);
        }

        /// <summary>
        /// Handles the close button click event event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void butClose_Click(object sender, System.EventArgs e)
        {
            // Closing is cancelled when CheckDirty returns false, so invalid unsaved data keeps
            // the dialog open.
            if (!this.CheckDirty())
                return;
            // Setting DialogResult closes the modal dialog after the save prompt.
            this.DialogResult = DialogResult.OK;
        }
        /// <summary>
        /// Handles the list box selected index change event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // This runs after the selection has already changed, so a save made here happens while
            // the list shows the newly chosen item.
            if (!CheckDirty())
                return;

            if (lstAnswers.SelectedItem != null)
            {
                // Selecting an existing item switches the next save to the update path for that
                // item.
                this.bAddNew = false;
                var ans = (DimensionAnswer) this.lstAnswers.SelectedItem;
                currentAnswer = ans;

                // The list item holds only the ID and name; the full row comes from dsDimAns,
                // filtered by the Guid in quotes.
                DataRow[] rows = dsDimAns.Tables[0].Select("AnswerID = '" + ans.AnswerID + "'");
                if (rows.Length != 0)
                {
                    this.txtName.Text = Convert.ToString(rows[0]["DisplayName"]);
                    this.txtValue.Text = Convert.ToString(rows[0]["FloatValue"]);
                    this.txtOrder.Text = Convert.ToString(rows[0]["AnswerOrder"]);
                    // The stored Visible value is used directly as the drop-down index, so it must
                    // be 0 or 1.
                    this.drpVisible.SelectedIndex = Convert.ToInt32(rows[0]["Visible"]);
                    // NULL columns show as empty text, the reverse of the save, which stores empty
                    // text as NULL.
                    if (rows[0].IsNull("BackendName") != true)
                        this.txtBackendName.Text = Convert.ToString(rows[0]["BackendName"]);
                    else
                        this.txtBackendName.Text = "";

                    if (rows[0].IsNull("HelpImage") != true)
                        this.textImage.Text = Convert.ToString(rows[0]["HelpImage"]);
                    else
                        this.textImage.Text = "";

                    if (rows[0].IsNull("HelpDescription") != true)
                        this.textDescription.Text = Convert.ToString(rows[0]["HelpDescription"]);
                    else
                        this.textDescription.Text = "";

                    // The info-link fields are compared with DBNull directly; a NULL shows as an
                    // empty box.
                    if (rows[0]["InfoLinkURL"] != DBNull.Value)
                    {
                        this.txtInfoLinkURL.Text = rows[0]["InfoLinkURL"].ToString();
                    }
                    else
                    {
                        this.txtInfoLinkURL.Text = string.Empty;
                    }

                    if (rows[0]["InfoLinkIconURL"] != DBNull.Value)
                    {
                        this.txtInfoLinkIconURL.Text = rows[0]["InfoLinkIconURL"].ToString();
                    }
                    else
                    {
                        this.txtInfoLinkIconURL.Text = string.Empty;
                    }

                    if (rows[0]["InfoLinkToolTipMessage"] != DBNull.Value)
                    {
                        this.txtInfoLinkToolTip.Text = rows[0]["InfoLinkToolTipMessage"].ToString();
                    }
                    else
                    {
                        this.txtInfoLinkToolTip.Text = string.Empty;
                    }
                }
            }
            else
            {
                // A cleared selection resets the form to the defaults of a new answer.
                this.RestoreDefaults();
            }
            // Filling the controls raised MakeDirty, so the flag is reset; only the user's own
            // edits count as changes.
            this.bDirty = false;
        }

        /// <summary>
        /// Cancelling keeps focus in the box, and selecting its text lets the user retype at once.
        /// </summary>
        private void txtName_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtName(this.txtName.Text);

            }
            catch (Exception ex)
            {
                e.Cancel = true;
                this.txtName.Select(0, this.txtName.Text.Length);
                // Set the error if it fails
                this.errorProvider.SetError(this.txtName, ex.Message);
            }
        }

        private void txtName_Validated(object sender, System.EventArgs e)
        {
            this.errorProvider.SetError(this.txtName, "");
            // When nothing is selected the name belongs to a new answer, so currentAnswer gets a
            // fresh ID. Each successful validation replaces it with another, and
            // SaveDimensionAnswer keeps whichever ID is present.
            if (lstAnswers.SelectedItem == null)
            {
                this.currentAnswer = new DimensionAnswer();
                this.currentAnswer.AnswerID = Guid.NewGuid();
            }
        }

        /// <summary>
        /// Same pattern as the name check: cancel to keep focus, select the text and show the
        /// validator's message.
        /// </summary>
        private void txtValue_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtValue(this.txtValue.Text);

            }
            catch (Exception ex)
            {
                e.Cancel = true;
                txtValue.Select(0, this.txtValue.Text.Length);

                // Set the error if it fails
                errorProvider.SetError(this.txtValue, ex.Message);
            }
        }

        /// <summary>
        /// Runs only after validation succeeds, so it just removes any earlier error mark.
        /// </summary>
        private void txtValue_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtValue, "");
        }

        /// <summary>
        /// Same pattern as the name check, applied to the answer order.
        /// </summary>
        private void txtOrder_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtOrder(this.txtOrder.Text);

            }
            catch (Exception ex)
            {
                e.Cancel = true;
                this.txtOrder.Select(0, this.txtOrder.Text.Length);

                // Set the error if it fails
                errorProvider.SetError(this.txtOrder, ex.Message);
            }
        }

        /// <summary>
        /// Also called directly by ValidateBeforeSave with null arguments, which this method never
        /// reads.
        /// </summary>
        private void txtOrder_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtOrder, "");
        }

        /// <summary>
        /// Shared handler for TextChanged on every edit box and SelectedIndexChanged on drpVisible;
        /// while m_bLoading is set, changes made by code are ignored.
        /// </summary>
        private void MakeDirty(object sender, System.EventArgs e)
        {
            if (!m_bLoading)
                bDirty = true;
        }

        #endregion

        #endregion

        #region UI Elements
        /// <summary>
        /// Items are DimensionAnswer objects holding AnswerID and display name; every other field
        /// is read from dsDimAns.
        /// </summary>
        private System.Windows.Forms.ListBox lstAnswers;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtValue;
        private System.Windows.Forms.TextBox txtOrder;
        private System.Windows.Forms.Button butClear;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        /// <summary>
        /// A drop-down list whose selected index is the stored Visible value.
        /// </summary>
        private System.Windows.Forms.ComboBox drpVisible;
        private System.Windows.Forms.TextBox txtBackendName;
        private System.Windows.Forms.TextBox textImage;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox textDescription;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.TextBox txtInfoLinkURL;
        private System.Windows.Forms.TextBox txtInfoLinkIconURL;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtInfoLinkToolTip;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.Label label7;
		#endregion


	}
}
