/*
 * Lists, edits, adds and deletes the answers of one dimension within one window. The answers are
 * stored in WindowDimensionAnswers and tied to the dimension and window by rows in
 * WindowDimensionsToDimensionAnswers. Loading reads the linked answer IDs, fetches those rows into
 * dsDimAns and fills lstAnswers; picking an entry copies its row into the edit fields and points
 * the product group control at its AnswerID. Edits set bDirty through MakeDirty or the product
 * group control's DirtyControl event, and CheckDirty offers a save before add, close and selection
 * change. Saving validates three fields, writes the row, inserts the link row for a new answer,
 * saves product group links and reloads the list, with currentAnswer and bAddNew telling each
 * handler which answer the fields belong to.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	public class frmWindowDimensionAnswers : System.Windows.Forms.Form
	{
		/// <summary>
		/// Together with iDimensionID this is the key into the link table: only answers linked to
		/// both are listed, and a new answer gets a link row carrying both values.
		/// </summary>
		private int iWindowID;
		private EditorAppObject _appObject;
		private Guid iDimensionID;
		/// <summary>
		/// Rows last loaded for the listed answers; a selection change reads its field values from
		/// here. It is only replaced when at least one linked answer ID is found.
		/// </summary>
		private DataSet dsDimAns;
		/// <summary>
		/// True while the fields describe an answer not yet stored; it makes SaveDimensionAnswer
		/// insert instead of update. It is cleared after a save and whenever a list entry is
		/// picked.
		/// </summary>
		private bool bAddNew;
		/// <summary>
		/// Set by any field edit or product group change and turned into a save prompt by
		/// CheckDirty; cleared after a save, after a declined prompt and at the end of each
		/// selection change.
		/// </summary>
		private bool bDirty;
		private ProductGroups.ctlProductGroups ctlLinkedProductGroups;
		
		/// <summary>
		/// The answer the fields are being edited for; SaveDimensionAnswer takes its AnswerID and
		/// assigns a new GUID when that is empty.
		/// </summary>
		private DimensionAnswer currentAnswer;
		private ErrorProvider errorProvider;
		private TextBox txtBackendName;
		private Label label7;
		private ComboBox drpVisible;
		private Label label4;
		private Label label3;
		private TextBox txtName;
		private Button butClose;
		private Button butSave;
		private Button butDelete;
		private Button butAdd;
		private TextBox txtOrder;
		private TextBox txtValue;
		private Label label2;
		private Label label1;
		private ListBox lstAnswers;
		private TextBox textImage;
		private Label label12;
		private TextBox textDescription;
		private Label label13;
		private System.ComponentModel.IContainer components;
        private TextBox txtInfoLinkURL;
        private TextBox txtInfoLinkIconURL;
        private TextBox txtInfoLinkToolTip;
        private Label label5;
        private Label label6;
        private Label label14;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="WindowID">The Window the DimensionID's Answers belongs to</param>
		/// <param name="DimensionID">The Dimension the Answers belong to</param>
		/// <param name="appObject">The application object</param>
		public frmWindowDimensionAnswers(int WindowID , Guid DimensionID , EditorAppObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			iWindowID = WindowID;
			iDimensionID = DimensionID;
			_appObject = appObject;
			Initialize();
			// Makes the dialog open with no pending changes, whatever the load left in the flag.
			bDirty = false;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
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
		/// Besides layout, this wires every editable field to MakeDirty, the name, order and value
		/// boxes to their Validating/Validated handlers, and the product group control's
		/// DirtyControl event.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowDimensionAnswers));
            this.txtBackendName = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.drpVisible = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.butClose = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.txtOrder = new System.Windows.Forms.TextBox();
            this.txtValue = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lstAnswers = new System.Windows.Forms.ListBox();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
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
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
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
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // txtOrder
            // 
            resources.ApplyResources(this.txtOrder, "txtOrder");
            this.txtOrder.Name = "txtOrder";
            this.txtOrder.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtOrder_Validating);
            this.txtOrder.Validated += new System.EventHandler(this.txtOrder_Validated);
            // 
            // txtValue
            // 
            resources.ApplyResources(this.txtValue, "txtValue");
            this.txtValue.Name = "txtValue";
            this.txtValue.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtValue.Validating += new System.ComponentModel.CancelEventHandler(this.txtValue_Validating);
            this.txtValue.Validated += new System.EventHandler(this.txtValue_Validated);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // lstAnswers
            // 
            resources.ApplyResources(this.lstAnswers, "lstAnswers");
            this.lstAnswers.Name = "lstAnswers";
            this.lstAnswers.SelectedIndexChanged += new System.EventHandler(this.lstAnswers_SelectedIndexChanged);
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            this.errorProvider.DataMember = "";
            // 
            // ctlLinkedProductGroups
            // 
            resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
            this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
            this.ctlLinkedProductGroups.DirtyControl += new WeltaRiaEditor.ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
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
            // frmWindowDimensionAnswers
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
            this.Controls.Add(this.ctlLinkedProductGroups);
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
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindowDimensionAnswers";
            this.ShowInTaskbar = false;
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}
		#endregion


		/// <summary>
		/// Only loads the answer list; the constructor calls it after the IDs and app object are
		/// stored, which the queries need.
		/// </summary>
		private void Initialize()
		{
			LoadDimensionAnswers();
		}



		#region SaveDimensionAnswer()
		/// <summary>
		/// Writes the fields as one WindowDimensionAnswers row, inserting when bAddNew is set and
		/// otherwise updating the row with currentAnswer's AnswerID. Product group links are saved
		/// after the database work, then both flags are cleared. Callers validate first and reload
		/// the list afterwards.
		/// </summary>
		private void SaveDimensionAnswer()
		{
            // With nothing selected the fields can only belong to a new answer, so the save
            // becomes an insert whatever the flag says.
            if (this.lstAnswers.SelectedItem == null)
            {
                bAddNew = true;
            }


			string sSql;
			DimensionAnswer da;
			DataSet dsAnswer;
			DataRow rowAnswer;

			da = currentAnswer;

            if (bAddNew)
			{
				// 1=0 returns no rows but still gives the adapter the table schema, so NewRow has
				// every column and the command builder can produce the INSERT.
				sSql = "select * from WindowDimensionAnswers where 1=0";
				
				if (da.AnswerID == Guid.Empty)
				{
					da.AnswerID = Guid.NewGuid();
                    // The product group control must hold the same ID before SaveData so its links
                    // attach to this answer.
                    ctlLinkedProductGroups.ObjectIDGuid = da.AnswerID;
				}
				da.dname = txtName.Text;
			}
			else
			{
				sSql = "select * from WindowDimensionAnswers where AnswerID = @AnswerID";
			}

            using (SqlConnection dbConn = _appObject.GetOpenBrandPPConnection())
            {
                //Update WindowDimensionAnswers
                using (SqlCommand cmd = new SqlCommand(sSql, dbConn))
                {
                    cmd.CommandType = CommandType.Text;
                    if (!bAddNew)
                    {
                        cmd.Parameters.AddWithValue("@AnswerID", da.AnswerID);
                    }
                    SqlDataAdapter da1 = new SqlDataAdapter(cmd);
                    // Not used directly: creating it gives da1 the INSERT and UPDATE commands
                    // generated from the select, which da1.Update needs.
                    SqlCommandBuilder cb = new SqlCommandBuilder(da1);
                    dsAnswer = new DataSet();
                    da1.Fill(dsAnswer, "WindowDimensionAnswers");

                    if (bAddNew)
                    {
                        rowAnswer = dsAnswer.Tables[0].NewRow();
                    }
                    else
                    {
                        // The update path expects the select to return the answer's row; if it no
                        // longer exists, Rows[0] throws.
                        rowAnswer = dsAnswer.Tables[0].Rows[0];
                    }

                    if (da.AnswerID == Guid.Empty)
                    {
                        da.AnswerID = Guid.NewGuid();
                        ctlLinkedProductGroups.ObjectIDGuid = da.AnswerID;
                    }
                    rowAnswer["AnswerID"] = da.AnswerID;
                    rowAnswer["DisplayName"] = txtName.Text;
                    // FloatValue and AnswerOrder are assigned as text and converted by the
                    // DataColumn to its type, so text the column cannot parse throws here.
                    rowAnswer["FloatValue"] = txtValue.Text;
                    rowAnswer["AnswerOrder"] = txtOrder.Text;
                    // Stores the combo position itself; loading maps the stored value straight
                    // back to SelectedIndex.
                    rowAnswer["Visible"] = drpVisible.SelectedIndex;

                    // An empty backend name falls back to the display name, e.g. name "Large" with
                    // no backend name stores "Large" in both columns.
                    if (txtBackendName.Text.Length > 0)
                    {
                        rowAnswer["BackendName"] = txtBackendName.Text;
                    }
                    else
                    {
                        rowAnswer["BackendName"] = txtName.Text;
                    }

                    // Empty help texts are stored as NULL, while the three info link fields below
                    // are stored as empty strings when blank.
                    if (textDescription.Text.Length > 0)
                    {
                        rowAnswer["HelpDescription"] = textDescription.Text;
                    }
                    else
                    {
                        rowAnswer["HelpDescription"] = System.DBNull.Value;
                    }

                    if (textImage.Text.Length > 0)
                    {
                        rowAnswer["HelpImage"] = textImage.Text;
                    }
                    else
                    {
                        rowAnswer["HelpImage"] = System.DBNull.Value;
                    }


                    rowAnswer["InfoLinkURL"] = txtInfoLinkURL.Text;
                    rowAnswer["InfoLinkIconURL"] = txtInfoLinkIconURL.Text;
                    rowAnswer["InfoLinkToolTipMessage"] = txtInfoLinkToolTip.Text;

                    if (bAddNew)
                    {
                        dsAnswer.Tables[0].Rows.Add(rowAnswer);
                    }
                    da1.Update(dsAnswer, "WindowDimensionAnswers");
                }

                // Only a new answer needs a link row; an update keeps the existing link.
                if (bAddNew)
                {
                    //Update WindowDimensionsToDimensionAnswers
                    sSql = "select * from WindowDimensionsToDimensionAnswers";

                    // The select has no filter, so Fill reads the whole link table; only its
                    // schema and the one added row matter for the generated INSERT.
                    using (SqlCommand cmd = new SqlCommand(sSql, dbConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        SqlDataAdapter da1 = new SqlDataAdapter(cmd);
                        SqlCommandBuilder cb = new SqlCommandBuilder(da1);
                        dsAnswer = new DataSet();
                        da1.Fill(dsAnswer, "WindowDimensionsToDimensionAnswers");

                        rowAnswer = dsAnswer.Tables[0].NewRow();
                        rowAnswer["DimensionID"] = iDimensionID;
                        rowAnswer["AnswerID"] = da.AnswerID;
                        rowAnswer["WindowID"] = iWindowID;

                        dsAnswer.Tables[0].Rows.Add(rowAnswer);
                        da1.Update(dsAnswer, "WindowDimensionsToDimensionAnswers");
                    }
                }
            }

			// Runs after the database rows are written and the connection is disposed.
			ctlLinkedProductGroups.SaveData();

			bAddNew = false;
			bDirty = false;
			MessageBox.Show(this, Strings.SaveSucceeded, this.Text);
		}
		#endregion


		#region DeleteDimensionAnswer()
		/// <summary>
		/// On a confirmed Yes, removes the selected answer through the data access layer and
		/// returns true, so the caller reloads only when something was deleted. With no selection
		/// it does nothing and returns false.
		/// </summary>
		private bool DeleteDimensionAnswer()
		{
			bool bRetVal = false;

			if (lstAnswers.SelectedItem != null)
			{
				DimensionAnswer da = (DimensionAnswer)lstAnswers.SelectedItem;

				DialogResult dr = MessageBox.Show(this,
				                                  string.Format(Strings.AreYouSureYouWantToDelete,da.dname),
                                                  this.Text,
				                                  MessageBoxButtons.YesNo);

				if (dr == DialogResult.Yes)
				{
                    // Delete all the mappings first
                    _appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.WindowDimensions, da.AnswerID , 0);
					bRetVal = true;
				}
			}

			return bRetVal;
		}
		#endregion


		/// <summary>
		/// Restores the list position, not the answer: rows are sorted by DisplayName, so after
		/// adding or renaming an answer the same index can show a different one. Setting the index
		/// raises SelectedIndexChanged, which refills the fields from the new dsDimAns; an index of
		/// -1 leaves nothing selected.
		/// </summary>
		private void ReloadDimensionAnswers()
		{
			int iIndex = lstAnswers.SelectedIndex;
			LoadDimensionAnswers();
			lstAnswers.SelectedIndex = iIndex;
		}


		/// <summary>
		/// Runs two queries on one connection: first the answer IDs linked to this dimension and
		/// window, then those answers' rows into dsDimAns and the list as DimensionAnswer items
		/// holding AnswerID and display name.
		/// </summary>
		private void LoadDimensionAnswers()
		{
			string sSql;
			DimensionAnswer da;
			ArrayList AnswerIDList = new ArrayList();

			lstAnswers.Items.Clear();

			sSql = "select AnswerID from WindowDimensionsToDimensionAnswers where DimensionID = @DimensionID" + 
					 " and WindowID = @WindowID";


            using (SqlConnection dbConn = _appObject.GetOpenBrandPPConnection())
            {
                //Get a list of Answer ID's for this dimension & window
                using (SqlCommand cmd = new SqlCommand(sSql,dbConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@DimensionID", iDimensionID);
                    cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            AnswerIDList.Add(dr.GetGuid(0));
                        }
                        dr.Close();
                    }
                }

                //Load the Dimension Answer info for the given dimension & window
                if (AnswerIDList.Count > 0)
                {
                    // One parameter per ID joined by OR; for three IDs this gives "where AnswerID
                    // = @AnswerID0 or AnswerID = @AnswerID1 or AnswerID = @AnswerID2 order by
                    // WindowDimensionAnswers.DisplayName".
                    sSql = "select * from WindowDimensionAnswers where AnswerID = @AnswerID0";

                    for (int i = 1; i < AnswerIDList.Count; i++)
                    {
                        sSql = sSql + " or AnswerID = @AnswerID" + i.ToString();
                    }
                    sSql = sSql + " order by WindowDimensionAnswers.DisplayName";

                    dsDimAns = new DataSet();
                    using (SqlCommand cmd = new SqlCommand(sSql, dbConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        for (int i = 0; i < AnswerIDList.Count; i++)
                        {
                            cmd.Parameters.AddWithValue("@AnswerID" + i.ToString(), AnswerIDList[i]);
                        }
                        SqlDataAdapter da1 = new SqlDataAdapter(cmd);
                        da1.Fill(dsDimAns, "WindowDimensionAnswers");
                    }

                    if (dsDimAns.Tables[0].Rows.Count > 0)
                    {
                        lstAnswers.Items.Clear();
                        lstAnswers.BeginUpdate();
                        foreach (DataRow r in dsDimAns.Tables[0].Rows)
                        {
                            da = new DimensionAnswer();
                            da.AnswerID = (Guid)r["AnswerID"];
                            da.dname = (string)r["DisplayName"];
                            lstAnswers.Items.Add(da);
                        }

                        lstAnswers.EndUpdate();
                        try
                        {
                            // Raises SelectedIndexChanged, which runs CheckDirty and fills the
                            // fields from the first row; any exception from that chain is
                            // swallowed here.
                            lstAnswers.SelectedIndex = 0;
                        }
                        catch
                        {

                        }
                    }
                    else
                    {
                        // Linked IDs with no matching answer rows leave the list empty and
                        // unselected.
                        lstAnswers.SelectedIndex = -1;
                    }
                }
            }
		}


		#region RestoreDefaults()
		/// <summary>
		/// Prepares the fields for a new answer: a fresh currentAnswer, no list selection, empty
		/// texts, the second Visible entry and an empty product group control. Changing the fields
		/// raises MakeDirty, so bDirty can be true afterwards.
		/// </summary>
		private void RestoreDefaults()
		{
			currentAnswer = new DimensionAnswer();

			lstAnswers.SelectedItem = null;
			txtName.Text = "";
			txtOrder.Text = "";
			txtValue.Text = "";
			drpVisible.SelectedIndex = 1;
			
			txtBackendName.Text = "";
			textImage.Text = "";
			textDescription.Text = "";

            txtInfoLinkURL.Text = string.Empty;
            txtInfoLinkIconURL.Text = string.Empty;
            txtInfoLinkToolTip.Text = string.Empty;

            this.lstAnswers.SelectedItem = null;

			ctlLinkedProductGroups.Clear();
		}
		#endregion


		#region CheckDirty()
		/// <summary>
		/// Offers to save pending edits, returning false only when the user chose to save but
		/// validation failed, which tells the caller to stop. Declining drops the flag without
		/// touching the fields; with no pending edits it returns true at once.
		/// </summary>
		private bool CheckDirty()
		{
			ClearAllErrors();
			if (bDirty == true)
			{
				DialogResult r = MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo);
				if (r == DialogResult.Yes)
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
					bDirty = false;
				}
			}
			return true;
		}
		#endregion


		#region ClearAllErrors()
		/// <summary>
		/// An empty message removes the ErrorProvider marker from each of the three validated
		/// boxes.
		/// </summary>
		private void ClearAllErrors()
		{
			errorProvider.SetError(txtName, "");
			errorProvider.SetError(txtOrder, "");
			errorProvider.SetError(txtValue, "");
		}
		#endregion

		#region ValidateBeforeSave()
		/// <summary>
		/// Runs all three checks even after one fails, so every invalid box gets its marker at
		/// once. Validation reports failure by throwing, and the exception message becomes the
		/// marker text; returns true only if none threw.
		/// </summary>
		private bool ValidateBeforeSave()
		{
			bool bRetVal = true;

			try
			{
				Validation.ValidateTxtName(txtName.Text);
				// This is called directly to clear the error marker. With no list selection and no
				// AnswerID yet, it also gives currentAnswer a fresh AnswerID and initializes the
				// product group control for that ID.
				txtName_Validated(null,null);
			}
			catch (Exception ex)
			{
				errorProvider.SetError(txtName, ex.Message);
				bRetVal = false;
			}

			try
			{
				Validation.ValidateTxtOrder(txtOrder.Text);
				txtOrder_Validated(null,null);
			}
			catch (Exception ex)
			{
				errorProvider.SetError(txtOrder, ex.Message);
				bRetVal = false;
			}
			
			try
			{
				Validation.ValidateTxtValue(txtValue.Text);
				errorProvider.SetError(txtValue, string.Empty);
			}
			catch (Exception ex)
			{
				errorProvider.SetError(txtValue, ex.Message);
				bRetVal = false;
			}

			return bRetVal;
		}
		#endregion


		#region EventHandlers

		/// <summary>
		/// Offers to save first, then switches the fields to a new, unsaved answer.
		/// </summary>
		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (!CheckDirty())
			{
				return;
			}
			bAddNew = true;
			RestoreDefaults();
		}


		private void butDelete_Click(object sender, System.EventArgs e)
		{
			// The reload selects the first remaining answer.
			if (DeleteDimensionAnswer())
			{
				LoadDimensionAnswers();
			}
		}


		/// <summary>
		/// Saves without a prompt; on failed validation the markers set by ValidateBeforeSave stay
		/// visible and a message is shown instead.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e)
		{
			if (ValidateBeforeSave())
			{
				SaveDimensionAnswer();
				ReloadDimensionAnswers();
			}
			else
			{
				MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, MessageBoxButtons.OK);
			}
		}


		private void butClose_Click(object sender, System.EventArgs e)
		{
			if (!CheckDirty())
			{
				return;
			}
			// Setting DialogResult closes the modal dialog; when CheckDirty returns false it stays
			// open with the markers shown.
			this.DialogResult = DialogResult.OK;
		}
			
			
		/// <summary>
		/// Runs after the selection has already changed, so a save from CheckDirty writes the
		/// fields to the previous currentAnswer. If CheckDirty fails, the new entry stays
		/// highlighted while the fields still hold the unsaved values.
		/// </summary>
		private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!CheckDirty())
			{
				return;
			}

			if (lstAnswers.SelectedItem != null)
			{
                bAddNew = false;
                DimensionAnswer da = (DimensionAnswer)lstAnswers.SelectedItem;
                currentAnswer = da;
                // DataTable.Select filter comparing the GUID column with the answer's ID in string
                // form.
                string filter = "AnswerID = '" + da.AnswerID.ToString() + "'";
                DataRow[] rows = dsDimAns.Tables[0].Select(filter);
                if (rows.Length > 0)
                {
                    txtName.Text = Convert.ToString(rows[0]["DisplayName"]);
                    txtValue.Text = Convert.ToString(rows[0]["FloatValue"]);
                    txtOrder.Text = Convert.ToString(rows[0]["AnswerOrder"]);
                    // The stored Visible value is used as the combo index, so it must be one of
                    // the two positions the save writes.
                    drpVisible.SelectedIndex = Convert.ToInt32(rows[0]["Visible"]);

                    if (!rows[0].IsNull("BackendName"))
                    {
                        txtBackendName.Text = Convert.ToString(rows[0]["BackendName"]);
                    }
                    else
                    {
                        txtBackendName.Text = "";
                    }

                    if (!rows[0].IsNull("HelpImage"))
                    {
                        textImage.Text = Convert.ToString(rows[0]["HelpImage"]);
                    }
                    else
                    {
                        textImage.Text = "";
                    }

                    if (!rows[0].IsNull("HelpDescription"))
                    {
                        textDescription.Text = Convert.ToString(rows[0]["HelpDescription"]);
                    }
                    else
                    {
                        textDescription.Text = "";
                    }

                    if (!rows[0].IsNull("InfoLinkURL"))
                    {
                        txtInfoLinkURL.Text = Convert.ToString(rows[0]["InfoLinkURL"]);
                    }
                    else
                    {
                        txtInfoLinkURL.Text = "";
                    }

                    if (!rows[0].IsNull("InfoLinkIconURL"))
                    {
                        txtInfoLinkIconURL.Text = Convert.ToString(rows[0]["InfoLinkIconURL"]);
                    }
                    else
                    {
                        txtInfoLinkIconURL.Text = "";
                    }

                    if (!rows[0].IsNull("InfoLinkToolTipMessage"))
                    {
                        txtInfoLinkToolTip.Text = Convert.ToString(rows[0]["InfoLinkToolTipMessage"]);
                    }
                    else
                    {
                        txtInfoLinkToolTip.Text = "";
                    }

                    // Cleared first so no links of the previous answer remain, then loaded for
                    // this AnswerID.
                    ctlLinkedProductGroups.Clear();
                    ctlLinkedProductGroups.Initialize(_appObject, TormeVex.ProductGroups.LinkedObjectsForProductGroups.WindowDimensionAnswers, da.AnswerID, TormeVex.ProductGroups.ProductGroupTypes.ProductGroupTypeBuildCodesOnly);
                }
                else
                {
                    // The answer is listed but has no row in dsDimAns, so saving is turned off.
                    butSave.Enabled = false;
                }
            }
            else
            {
                // No selection is treated as starting a new answer.
                RestoreDefaults();
            }

            // Filling the fields above raised MakeDirty; clearing here makes a freshly shown
            // answer count as unchanged.
            bDirty = false;
        }
        #endregion



        #region TxtNameValidation


        /// <summary>
        /// Cancel keeps focus in the box until the name passes; the text is selected for retyping
        /// and the message shown as a marker.
        /// </summary>
        private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				Validation.ValidateTxtName(txtName.Text);
			}
			catch (Exception ex)
			{
				e.Cancel = true;
				txtName.Select(0, txtName.Text.Length);
				errorProvider.SetError(txtName, ex.Message);
			}
		}

        private void txtName_Validated(object sender, System.EventArgs e)
		{
			errorProvider.SetError(txtName, "");

			// No selection means a new answer is being typed, so it gets its own ID once and the
			// product group control is reset to edit links for that ID.
			if (lstAnswers.SelectedItem == null && currentAnswer.AnswerID == Guid.Empty)
			{
				currentAnswer = new DimensionAnswer();
                currentAnswer.AnswerID = Guid.NewGuid();
                ctlLinkedProductGroups.Clear();
                ctlLinkedProductGroups.Initialize(_appObject, TormeVex.ProductGroups.LinkedObjectsForProductGroups.WindowDimensionAnswers, currentAnswer.AnswerID, TormeVex.ProductGroups.ProductGroupTypes.ProductGroupTypeBuildCodesOnly);
            }
        }
        #endregion


        #region Validate Value

        /// <summary>
        /// Same pattern as the name check: focus stays until the value passes.
        /// </summary>
        private void txtValue_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				Validation.ValidateTxtValue(txtValue.Text);
			}
			catch (Exception ex)
			{
				e.Cancel = true;
				txtValue.Select(0, txtValue.Text.Length);
				errorProvider.SetError(txtValue, ex.Message);
			}
		}

        private void txtValue_Validated(object sender, System.EventArgs e)
		{
			errorProvider.SetError(txtValue, "");
		}
		#endregion

		#region Validate Order
		/// <summary>
		/// Same pattern for the order box: focus stays until the order passes.
		/// </summary>
		private void txtOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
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
		#endregion


		#region MakeDirty
		/// <summary>
		/// Shared TextChanged/SelectedIndexChanged handler for every editable field.
		/// </summary>
		private void MakeDirty(object sender, System.EventArgs e)
		{
			bDirty = true;
		}
		#endregion
		/// <summary>
		/// Product group edits count as unsaved changes too, so CheckDirty also guards them.
		/// </summary>
		private void ctlLinkedProductGroups_DirtyControl()
		{
			bDirty = true;
		}
	}
}
