/*
 * Edits the answers linked to one question for one GAI value. A fixed dialog lists those answers,
 * copies the selected answer's fields into text boxes and writes changes back to the
 * GrilleAppAnswer table through command-builder adapters. LoadAnswers fills dsAnswers from a join
 * on GrilleAppQuestionToAnswer and rebuilds the list. Selecting an item reads that answer's row
 * from dsAnswers and points the product-group control at it. currentAnswer and bAddNew decide
 * whether a save inserts a new answer row plus a link row or updates the existing row. bDirty is
 * set by edits and makes selection changes, Add and Close offer to save first.
 */
using System;
using System.Windows.Forms;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for GrilleAppAnswer.
	/// </summary>
	public class GrilleAppAnswer : Form
	{
		/// <summary>
		/// Filters the answers on load and is written into the link row of each new answer.
		/// </summary>
		private int iGAI;
		private Guid iQuestionID;
		/// <summary>
		/// Answer passed in by the caller; LoadAnswers selects the list item with the same ID, and
		/// an empty ID starts the form in add mode.
		/// </summary>
		private Answer iAnswer;
		/// <summary>
		/// Answer being edited. It is null until a selection, RestoreDefaults or a name validated
		/// with nothing selected sets it. Its AnswerID is the row a save updates, or the ID a save
		/// inserts.
		/// </summary>
		private Answer currentAnswer = null;
		/// <summary>
		/// True when the next save inserts a new answer instead of updating an existing one.
		/// </summary>
		private bool bAddNew = false;
		/// <summary>
		/// Set by edits and by the product-group control; cleared after a save, after a declined
		/// save prompt, and after a selection loads an answer.
		/// </summary>
		private bool bDirty = false;
		private EditorAppObject _appObject;
		/// <summary>
		/// adapter, cmdBuilder and dsAnswers are replaced on every LoadAnswers; the selection
		/// handler reads an answer's fields from dsAnswers, so it must hold the row of every listed
		/// answer.
		/// </summary>
		private System.Data.SqlClient.SqlDataAdapter adapter;
		private System.Data.SqlClient.SqlCommandBuilder cmdBuilder;
		private System.Data.DataSet dsAnswers;

		private TextBox txtBackendName;
		private Label label7;
		private Button butSave;
		private Button butDelete;
		private Button butAdd;
		private TextBox txtOrder;
		private TextBox txtFVal;
		private TextBox txtSVal;
		private TextBox txtName;
		private ComboBox drpVisible;
		private Label label5;
		private Label label4;
		private Label label3;
		private Label label2;
		private ListBox lstAnswers;
		private Button butClose;
		private Label label1;
		private ErrorProvider errorProvider;
		private TextBox textDescription;
		private TextBox textImage;
		private Label label9;
		private Label label8;
		private TextBox textReportField;
		private Label label10;
		private ProductGroups.ctlProductGroups ctlLinkedProductGroups;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// _appObject must be assigned before Initialize, because LoadAnswers opens its connection
		/// through it.
		/// </summary>
		public GrilleAppAnswer(int gai, Guid QuestionID, Answer oA, EditorAppObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			iGAI = gai;
			iQuestionID = QuestionID;
			iAnswer = oA;
			// An answer without an ID (Guid.Empty) is treated as new.
			if (oA.AnswerID == Guid.Empty)
			{
				bAddNew = true;
			}
			_appObject = appObject;
			this.Initialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing )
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrilleAppAnswer));
			this.txtBackendName = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.butSave = new System.Windows.Forms.Button();
			this.butDelete = new System.Windows.Forms.Button();
			this.butAdd = new System.Windows.Forms.Button();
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
			this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
			this.textDescription = new System.Windows.Forms.TextBox();
			this.textImage = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.textReportField = new System.Windows.Forms.TextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
			this.SuspendLayout();
			// 
			// txtBackendName
			// 
			resources.ApplyResources(this.txtBackendName, "txtBackendName");
			this.txtBackendName.Name = "txtBackendName";
			this.txtBackendName.TextChanged += new System.EventHandler(this.DataChanged);
			this.txtBackendName.Validating += new System.ComponentModel.CancelEventHandler(this.txtBackendName_Validating);
			this.txtBackendName.Validated += new System.EventHandler(this.txtBackendName_Validated);
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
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
			this.txtOrder.TextChanged += new System.EventHandler(this.DataChanged);
			this.txtOrder.Validating += new System.ComponentModel.CancelEventHandler(this.txtOrder_Validating);
			this.txtOrder.Validated += new System.EventHandler(this.txtOrder_Validated);
			// 
			// txtFVal
			// 
			resources.ApplyResources(this.txtFVal, "txtFVal");
			this.txtFVal.Name = "txtFVal";
			this.txtFVal.TextChanged += new System.EventHandler(this.DataChanged);
			this.txtFVal.Validating += new System.ComponentModel.CancelEventHandler(this.txtFVal_Validating);
			this.txtFVal.Validated += new System.EventHandler(this.txtFVal_Validated);
			// 
			// txtSVal
			// 
			resources.ApplyResources(this.txtSVal, "txtSVal");
			this.txtSVal.Name = "txtSVal";
			this.txtSVal.TextChanged += new System.EventHandler(this.DataChanged);
			this.txtSVal.Validating += new System.ComponentModel.CancelEventHandler(this.txtSVal_Validating);
			this.txtSVal.Validated += new System.EventHandler(this.txtSVal_Validated);
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.txtName.TextChanged += new System.EventHandler(this.DataChanged);
			this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
			this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
			// 
			// drpVisible
			// 
			this.drpVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.drpVisible.Items.AddRange(new object[] {
                                                            resources.GetString("drpVisible.Items"),
                                                            resources.GetString("drpVisible.Items1")});
			resources.ApplyResources(this.drpVisible, "drpVisible");
			this.drpVisible.Name = "drpVisible";
			this.drpVisible.SelectedIndexChanged += new System.EventHandler(this.DataChanged);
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
			// errorProvider
			// 
			this.errorProvider.ContainerControl = this;
			this.errorProvider.DataMember = "";
			// 
			// textDescription
			// 
			resources.ApplyResources(this.textDescription, "textDescription");
			this.textDescription.Name = "textDescription";
			this.textDescription.TextChanged += new System.EventHandler(this.DataChanged);
			// 
			// textImage
			// 
			resources.ApplyResources(this.textImage, "textImage");
			this.textImage.Name = "textImage";
			this.textImage.TextChanged += new System.EventHandler(this.DataChanged);
			// 
			// label9
			// 
			resources.ApplyResources(this.label9, "label9");
			this.label9.Name = "label9";
			// 
			// label8
			// 
			resources.ApplyResources(this.label8, "label8");
			this.label8.Name = "label8";
			// 
			// textReportField
			// 
			resources.ApplyResources(this.textReportField, "textReportField");
			this.textReportField.Name = "textReportField";
			this.textReportField.TextChanged += new System.EventHandler(this.DataChanged);
			// 
			// label10
			// 
			resources.ApplyResources(this.label10, "label10");
			this.label10.Name = "label10";
			// 
			// ctlLinkedProductGroups
			// 
			resources.ApplyResources(this.ctlLinkedProductGroups, "ctlLinkedProductGroups");
			this.ctlLinkedProductGroups.Name = "ctlLinkedProductGroups";
			this.ctlLinkedProductGroups.DirtyControl += new ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
			// 
			// GrilleAppAnswer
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
			this.Name = "GrilleAppAnswer";
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		#region private methods
		private void Initialize()
		{
			this.LoadAnswers();
		}

		private void ReloadAnswers()
		{
			int oldAnswerIdx;
			Guid oldAnswerID = Guid.Empty;

			// The selection is restored by answer ID; with nothing selected, the current answer
			// is reselected if present, otherwise the first item is chosen.
			if (this.lstAnswers.SelectedItem != null)
			{
				oldAnswerIdx = this.lstAnswers.SelectedIndex;
				oldAnswerID = ((Answer) this.lstAnswers.SelectedItem).AnswerID;
			}
			else
			{
				// If the old ID is not found after reloading, this fallback index is used: the
				// first item when nothing was selected, else the previous position.
				oldAnswerIdx = 0;
				if (this.currentAnswer != null)
				{
					oldAnswerID = this.currentAnswer.AnswerID;
				}
			}
		
			this.LoadAnswers();

			if (this.lstAnswers.Items.Count > 0)
			{
				for (int i = 0; i < this.lstAnswers.Items.Count; i++)
				{
					if (((Answer) this.lstAnswers.Items[i]).AnswerID == oldAnswerID)
					{
						oldAnswerIdx = i;
						break;
					}
				}
				// Setting SelectedIndex raises lstAnswers_SelectedIndexChanged, which refills the
				// fields from the freshly loaded dsAnswers.
				this.lstAnswers.SelectedIndex = oldAnswerIdx;
			}
		}

		private void LoadAnswers()
		{
			// The inner join keeps only answers linked to this GAI and question, sorted by
			// DisplayName, so an answer without a link row never appears.
			string sql = "select * from GrilleAppAnswer inner join GrilleAppQuestionToAnswer on GrilleAppAnswer.AnswerID = GrilleAppQuestionToAnswer.AnswerID where (GrilleAppQuestionToAnswer.GAI = @GAI) and (GrilleAppQuestionToAnswer.QuestionID = @QuestionID) order by GrilleAppAnswer.DisplayName";
			using (System.Data.SqlClient.SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
			{
				using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(sql, conn))
				{
					cmd.CommandType = System.Data.CommandType.Text;
					cmd.Parameters.AddWithValue("@GAI", this.iGAI);
					cmd.Parameters.AddWithValue("@QuestionID", this.iQuestionID);
					this.adapter = new System.Data.SqlClient.SqlDataAdapter(cmd);
					this.cmdBuilder = new System.Data.SqlClient.SqlCommandBuilder(this.adapter);
					this.dsAnswers = new System.Data.DataSet();
					this.adapter.Fill(this.dsAnswers, "GrilleAppAnswer");
				}
			}

			// Repainting is suspended while the list is cleared and refilled.
			lstAnswers.BeginUpdate();
			this.lstAnswers.Items.Clear();
			if (this.dsAnswers.Tables["GrilleAppAnswer"].Rows.Count > 0)
			{
				foreach (System.Data.DataRow dr in this.dsAnswers.Tables["GrilleAppAnswer"].Rows)
				{
					Answer a = new Answer();
					a.AnswerID = (Guid) dr["AnswerID"];
					a.DisplayName = (string) dr["DisplayName"];
					this.lstAnswers.Items.Add(a);
					// Selecting the caller's answer raises the selection handler inside the loop;
					// dsAnswers is already filled, so its row can be read.
					if (this.iAnswer.AnswerID == a.AnswerID)
					{
						this.lstAnswers.SelectedItem = a;
					}
				}
			}
			else
			{
				// With no linked answers, the form switches to add mode with blank fields.
				this.RestoreDefaults();
			}
			lstAnswers.EndUpdate();
		}

		/// <summary>
		/// The fresh Answer has an empty ID until a name is validated or the answer is saved.
		/// Changing a box's text raises DataChanged, so callers that need a clean state reset
		/// bDirty afterwards.
		/// </summary>
		private void RestoreDefaults()
		{
			this.bAddNew = true;
			this.currentAnswer = new Answer();
			this.txtName.Text = "";
			this.txtSVal.Text = "";
			this.txtFVal.Text = "";
			this.txtOrder.Text = "";
			// Index 0 is the first of the two visibility items.
			this.drpVisible.SelectedIndex = 0;
			this.txtBackendName.Text = "";
			textImage.Text = "";
			this.textDescription.Text = "";
			this.textReportField.Text = "";
			// Clearing a selection that existed raises the selection handler as well.
			this.lstAnswers.SelectedItem = null;
			ctlLinkedProductGroups.Clear();
		}

		private void SaveCurrentAnswer()
		{
			string sql;
			if (bAddNew)
			{
				// "where 1=0" returns no rows but gives the adapter the table schema, so the
				// command builder can generate the INSERT. The existing-answer query loads the
				// single row, so Update issues an UPDATE.
				sql = "select * from GrilleAppAnswer where 1=0";
				if (currentAnswer.AnswerID == Guid.Empty) 
				{
					// The product-group control is pointed at the new ID so that SaveData stores
					// its links under the same answer.
					currentAnswer.AnswerID = Guid.NewGuid();
					this.ctlLinkedProductGroups.ObjectIDGuid = currentAnswer.AnswerID;
				}
				currentAnswer.DisplayName = this.txtName.Text;
			}
			else
			{
				sql = "select * from GrilleAppAnswer where AnswerID = @AnswerID";
			}

			System.Data.DataSet ds = new System.Data.DataSet();
			System.Data.SqlClient.SqlDataAdapter adapter;

			System.Data.DataRow dr;

			using (System.Data.SqlClient.SqlConnection conn = this._appObject.GetOpenBrandPPConnection())
			{
				using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(sql, conn))
				{
					cmd.CommandType = System.Data.CommandType.Text;
					if (!bAddNew)
					{
						cmd.Parameters.AddWithValue("@AnswerID", this.currentAnswer.AnswerID);
					}
					adapter = new System.Data.SqlClient.SqlDataAdapter(cmd);
					System.Data.SqlClient.SqlCommandBuilder cmdBuilder = new System.Data.SqlClient.SqlCommandBuilder(adapter);
					adapter.Fill(ds, "GrilleAppAnswer");
					if (bAddNew)
					{
						dr = ds.Tables[0].NewRow ();
						if (currentAnswer.AnswerID == Guid.Empty) 
						{
							currentAnswer.AnswerID = Guid.NewGuid();
							this.ctlLinkedProductGroups.ObjectIDGuid = currentAnswer.AnswerID;
						}
						dr["AnswerID"] = currentAnswer.AnswerID;
					}
					else
					{
						if (ds.Tables[0].Rows.Count > 0)
						{
							dr = ds.Tables[0].Rows[0];
						}
						else
						{
							MessageBox.Show("Error finding existing Answer to save; save failed.", "Error");
							return;
						}
					}
					// These checks run after the row is prepared. Returning here writes nothing
					// and leaves bDirty set, but a newly assigned AnswerID is kept for the next
					// attempt.
					if (this.txtFVal.Text.Length == 0)
					{
						MessageBox.Show(this, Strings.FloatValueMustBeNumerical, this.Text);
						return;
					}
					if (this.txtOrder.Text.Length == 0)
					{
						MessageBox.Show(this, Strings.EnterValueForOrderField, this.Text);
						return;
					}
					dr["DisplayName"] = this.txtName.Text;
					dr["StringValue"] = this.txtSVal.Text;
					// The DataRow converts the text to each column's type on assignment, so text
					// that does not convert throws here.
					dr["FloatValue"] = this.txtFVal.Text;
					dr["AnswerOrder"] = this.txtOrder.Text;
					// The drop-down position is stored as is, 0 or 1, and the selection handler
					// uses it back as the index.
					dr["Visible"] = this.drpVisible.SelectedIndex;
					dr["BackendName"] = this.txtBackendName.Text;

					// Empty optional fields are stored as NULL, not as empty strings, which
					// matches the IsNull checks in the selection handler.
					if (this.textReportField.Text.Length > 0)
					{
						dr["CustomReportValue"] = this.textReportField.Text;
					}
					else
					{
						dr["CustomReportValue"] = System.DBNull.Value;
					}

					if (this.textImage.Text.Length > 0)
					{
						dr["HelpImage"] = this.textImage.Text;
					}
					else
					{
						dr["HelpImage"] = System.DBNull.Value;
					}

					if (this.textDescription.Text.Length > 0)
					{
						dr["HelpDescription"] = this.textDescription.Text;
					}
					else
					{
						dr["HelpDescription"] = System.DBNull.Value;
					}

					if (bAddNew)
					{
						ds.Tables[0].Rows.Add (dr);
					}
                    // Sends the INSERT or UPDATE that the command builder derived from the select
                    // above.
                    adapter.Update(ds, "GrilleAppAnswer");
				}
				// A new answer also needs its link row, or LoadAnswers' join would not list it.
				// The same open connection is reused.
				if (bAddNew)
				{
					sql = "insert into GrilleAppQuestionToAnswer " +
                        "(GAI, QuestionID, AnswerID) " +
                        "values (@GAI, @QuestionID, @AnswerID)";
					using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(sql, conn))
					{
						cmd.CommandType = System.Data.CommandType.Text;
						cmd.Parameters.AddWithValue("@GAI", this.iGAI);
						cmd.Parameters.AddWithValue("@QuestionID", this.iQuestionID);
						cmd.Parameters.AddWithValue("@AnswerID", this.currentAnswer.AnswerID);
						cmd.ExecuteNonQuery();
					}
				}
			}
			
			// Product-group links are saved after the answer row has been written.
			ctlLinkedProductGroups.SaveData();

			this.bDirty = false;
			// Reloading reselects the saved answer by ID, which refreshes the fields and, through
			// the selection handler, leaves add mode.
			this.ReloadAnswers();
		}

		/// <summary>
		/// With no current answer but a selected item, the selected item becomes the answer to
		/// save.
		/// </summary>
		private void SaveAnswer()
		{
			//If there are any items in the left hand list
			if (this.currentAnswer == null && this.lstAnswers.SelectedItem != null)
			{
				//so assume that we just want to save the one.
				this.currentAnswer = (Answer) this.lstAnswers.SelectedItem;
				this.SaveCurrentAnswer();
			}
			else
			{
				this.SaveCurrentAnswer();
			}
		}

		/// <summary>
		/// Returns true only when an item is selected and the user confirms the deletion. The
		/// deletion goes through the data access layer, not the adapters here.
		/// </summary>
		private bool DeleteAnswer()
		{
			bool deleted = false;
			if (this.lstAnswers.SelectedItem != null)
			{
				Answer a = (Answer) this.lstAnswers.SelectedItem;
                if (MessageBox.Show(this, String.Format(Strings.AreYouSureYouWantToDelete, a.DisplayName), this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    _appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.GrilleAppQuestions, a.AnswerID, 0);
                    deleted = true;
                }
			}
			return deleted;
		}

		private void MakeDirty()
		{
			this.bDirty = true;

		}
		/// <summary>
		/// Returns false only when the user agrees to save but validation fails, so callers abort
		/// their action. Declining the prompt discards the edits by clearing the flag.
		/// </summary>
		private bool CheckDirty()
		{
			this.ClearAllErrors();
			if (this.bDirty)
			{
				if (MessageBox.Show(this, Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
				{
					if (ValidateBeforeSave())
					{
						this.SaveAnswer();
						this.ReloadAnswers();
					}
					else
					{
						MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, MessageBoxButtons.OK);
						return false;
					}
				}
				else
				{
					this.bDirty = false;
				}
			}
			return true;
		}

		/// <summary>
		/// Only the validated boxes carry error marks; description, image and report field have no
		/// validation.
		/// </summary>
		private void ClearAllErrors()
		{
			errorProvider.SetError(txtName, "");
			errorProvider.SetError(txtOrder, "");
			errorProvider.SetError(txtBackendName, "");
			errorProvider.SetError(txtFVal, "");
			errorProvider.SetError(txtSVal, "");
		}

		/// <summary>
		/// Runs every check even after one fails, so all invalid boxes are marked at once. The
		/// Validation methods signal failure by throwing, and the exception message becomes the
		/// error text.
		/// </summary>
		private bool ValidateBeforeSave()
		{
			bool allowCloseEvent = true;

			// The Name is Not Empty Validation
			try
			{
				Validation.ValidateTxtName(txtName.Text);
				// When no answer is current, this handler also creates one with a fresh ID and
				// initialises the product-group control for that ID; otherwise only the error is
				// cleared.
				if (this.currentAnswer == null)
				{
					// When no answer is current, this handler also starts one with a fresh ID.
					txtName_Validated(null, null);
				}
				else
				{
					this.errorProvider.SetError(this.txtName, "");
				}
			}
				
			catch (Exception eName)
			{
				errorProvider.SetError(this.txtName, eName.Message);
				allowCloseEvent = false;
			} 
		
			// The Order is Not Empty Validation
			try 
			{
				Validation.ValidateTxtOrder(txtOrder.Text);
				txtOrder_Validated(null, null);
			}
			catch (Exception eOrder)
			{
				errorProvider.SetError(this.txtOrder, eOrder.Message);
				allowCloseEvent = false;
			}

			//The Backend Name is Not Empty Validation
			try 
			{
				Validation.ValidateTxtBackendName(txtBackendName.Text);
				errorProvider.SetError(this.txtBackendName, string.Empty);
			}
			catch (Exception eBackendNameName) 
			{
				errorProvider.SetError(this.txtBackendName, eBackendNameName.Message);
				allowCloseEvent = false;
			}
	
			// The Checking of FVal is not empty
			try 
			{
				Validation.ValidateTxtFVal(txtFVal.Text);
				errorProvider.SetError(this.txtFVal, string.Empty);
			}
			catch (Exception eFValName) 
			{
				errorProvider.SetError(this.txtFVal, eFValName.Message);
				allowCloseEvent = false;
			}

			// The Checking of SVal is not empty
			try 
			{
				Validation.ValidateTxtSVal(txtSVal.Text);
				errorProvider.SetError(this.txtSVal, string.Empty);
			}
			catch (Exception eSValName) 
			{
				errorProvider.SetError(this.txtSVal, eSValName.Message);
				allowCloseEvent = false;
			}
			
			return allowCloseEvent;
			
		}
		#endregion

		#region Control Events
		/// <summary>
		/// First offers to save pending edits and stops if that save is refused for invalid data.
		/// Otherwise it loads the selected answer from dsAnswers, or restores the defaults when the
		/// selection was cleared.
		/// </summary>
		private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!this.CheckDirty())
			{
				return;
			}
			if (this.lstAnswers.SelectedItem != null)
			{
				bAddNew = false;
				Answer a = (Answer) this.lstAnswers.SelectedItem;
				this.currentAnswer = a;
				// DataTable filter expression. The Guid text is compared against the AnswerID
				// column, giving at most one row per answer.
				string sel = "AnswerID = '" + a.AnswerID.ToString() + "'";
				System.Data.DataRow[] rows = this.dsAnswers.Tables[0].Select(sel);
				if (rows.Length > 0)
				{
					this.txtName.Text = (string) rows[0]["DisplayName"];
					this.txtSVal.Text = Convert.ToString(rows[0]["StringValue"]);
					this.txtFVal.Text = Convert.ToString(rows[0]["FloatValue"]);
					this.txtOrder.Text = Convert.ToString(rows[0]["AnswerOrder"]);
					// Visible is used directly as the drop-down index, so stored values must be 0
					// or 1.
					this.drpVisible.SelectedIndex = Convert.ToInt32(rows[0]["Visible"]);

					// DataRow column lookup falls back to a case-insensitive match, so "helpimage"
					// finds the HelpImage column.
					if (!rows[0].IsNull("helpimage"))
						this.textImage.Text =  (string) rows[0]["HelpImage"];
					else
						this.textImage.Text = "";

					// report field maybe null
					if (!rows[0].IsNull("CustomReportValue"))
						this.textReportField.Text = (string)rows[0]["CustomReportValue"];
					else
						this.textReportField.Text = "";


					if (!rows[0].IsNull("HelpDescription"))
						this.textDescription.Text =  (string) rows[0]["HelpDescription"];
					else
						this.textDescription.Text = "";

					if (!rows[0].IsNull("BackendName"))
						this.txtBackendName.Text =  (string) rows[0]["BackendName"];
					else
						this.txtBackendName.Text = "";

					// Filling the boxes raised DataChanged, so the flag is reset to show the
					// loaded answer as unchanged.
					this.bDirty = false;

					// The product-group control is cleared before it is pointed at this answer's
					// ID, so the previous answer's groups do not remain.
					this.ctlLinkedProductGroups.Clear();
					this.ctlLinkedProductGroups.Initialize(_appObject, LinkedObjectsForProductGroups.GrilleAppQuestionAnswer, a.AnswerID, ProductGroupTypes.Null);
				}
			}
			else
			{
				this.RestoreDefaults();
			}
			// Also needed after RestoreDefaults, whose text changes set the flag.
			this.bDirty = false;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (!this.CheckDirty())
			{
				return;
			}
			// Clearing the selection raises the selection handler, which restores the defaults;
			// add mode is then set explicitly.
			this.lstAnswers.SelectedIndex = -1;
			this.bAddNew = true;
			this.RestoreDefaults();
		}

		private void butDelete_Click(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			// After a deletion the list is rebuilt and the first remaining answer selected. If
			// none remain, LoadAnswers has already restored the defaults.
			if (this.DeleteAnswer())
			{
				this.LoadAnswers();
				if (this.lstAnswers.Items.Count > 0)
				{
					this.lstAnswers.SelectedIndex = 0;
				}
			}
			this.Cursor = Cursors.Default;
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			// Saving happens only when every field passes validation; otherwise the error marks
			// set by validation stay visible.
			if (this.ValidateBeforeSave())
			{
				this.SaveAnswer();
				this.ReloadAnswers();
			}
			else
			{
                MessageBox.Show(this, Strings.CannotSaveInvalidData, this.Text, MessageBoxButtons.OK);
			}
			this.Cursor = Cursors.Default;
		}

		private void butClose_Click(object sender, System.EventArgs e)
		{
			// Closing is blocked only when the user wanted to save but the data was invalid.
			if (!this.CheckDirty ())
			{
				return;
			}
			// Assigning DialogResult closes the form when it is shown modally.
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Shared by all editable controls, so any text or drop-down change marks the answer
		/// unsaved.
		/// </summary>
		private void DataChanged(object sender, System.EventArgs e)
		{
			this.MakeDirty();
		}

		private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try 
			{
				Validation.ValidateTxtName(txtName.Text);
			}
			catch (Exception eName) 
			{
				// Cancelling keeps focus in the box and selects its text until the value passes.
				e.Cancel = true;
				this.txtName.Select(0, this.txtName.Text.Length);
				errorProvider.SetError(this.txtName, eName.Message);
			}
	
		}

		/// <summary>
		/// With nothing selected, each run creates a new Answer with a fresh ID, replacing any
		/// earlier one, and points the product-group control at it.
		/// </summary>
		private void txtName_Validated(object sender, System.EventArgs e)
		{
			this.errorProvider.SetError(this.txtName, "");
			if (this.lstAnswers.SelectedItem == null)
			{
				this.currentAnswer = new Answer ();
				this.currentAnswer.AnswerID = Guid.NewGuid();
				this.ctlLinkedProductGroups.Clear();
				this.ctlLinkedProductGroups.Initialize(_appObject, LinkedObjectsForProductGroups.GrilleAppQuestionAnswer, currentAnswer.AnswerID, ProductGroupTypes.Null);
			}
		}

		private void txtSVal_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try 
			{
				Validation.ValidateTxtSVal(txtSVal.Text);
			}
			catch (Exception eSVal) 
			{
				e.Cancel = true;
				this.txtSVal.Select(0, this.txtSVal.Text.Length);
				errorProvider.SetError(this.txtSVal, eSVal.Message);
			}
		}

		private void txtSVal_Validated(object sender, System.EventArgs e)
		{
			this.errorProvider.SetError(this.txtSVal, "");
		}

		private void txtFVal_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try 
			{
				Validation.ValidateTxtFVal(txtFVal.Text);
			}
			catch (Exception eFVal) 
			{
				e.Cancel = true;
				this.txtFVal.Select(0, this.txtFVal.Text.Length);
				errorProvider.SetError(this.txtFVal, eFVal.Message);
			}
		}

		private void txtFVal_Validated(object sender, System.EventArgs e)
		{
			this.errorProvider.SetError(this.txtFVal, "");
		}

		private void txtOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try 
			{
				Validation.ValidateTxtOrder(txtOrder.Text);
			}
			catch (Exception eOrder) 
			{
				e.Cancel = true;
				this.txtOrder.Select(0, this.txtOrder.Text.Length);
				errorProvider.SetError(this.txtOrder, eOrder.Message);
			}
		}

		private void txtOrder_Validated(object sender, System.EventArgs e)
		{
			this.errorProvider.SetError(this.txtOrder, "");
		}

		private void txtBackendName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try 
			{
				// Field-level check uses ValidateBackendName, while ValidateBeforeSave calls
				// ValidateTxtBackendName.
				Validation.ValidateBackendName(txtBackendName.Text);
			}
			catch (Exception eBackendName) 
			{
				e.Cancel = true;
				this.txtBackendName.Select(0, this.txtBackendName.Text.Length);
				errorProvider.SetError(this.txtBackendName, eBackendName.Message);
			}
		}

		private void txtBackendName_Validated(object sender, System.EventArgs e)
		{
			this.errorProvider.SetError(this.txtBackendName, "");
		}

		#endregion

		/// <summary>
		/// Edits in the product-group control count as unsaved changes, so the save prompt also
		/// covers them.
		/// </summary>
		private void ctlLinkedProductGroups_DirtyControl()
		{
			this.bDirty = true;
		}
	}

	
}
