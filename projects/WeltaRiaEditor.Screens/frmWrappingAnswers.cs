/*
 * A modal dialog for viewing, adding, editing and deleting the answers linked to one wrapping
 * question, identified by a wrap ID and a question GUID. LoadAnswers reads the answer rows into a
 * DataSet, which fills the list box and also supplies the field values when an answer is selected.
 * SaveAnswer writes the WrappingAnswers row and, for a new answer, also a WrapQuestionsToAnswers
 * link row. Edits to the fields and the product group control set a shared dirty flag. Adding,
 * closing and changing the selection go through CheckDirty, which offers to validate and save
 * first. A new answer gets its GUID before or during saving, and the product group control is
 * bound to that GUID so its links are saved under the same key.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using TormeVex.ProductGroups;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmWrappingAnswers.
	/// </summary>
	public class frmWrappingAnswers : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ErrorProvider errorProvider;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.Button butAdd;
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
		/// <summary>
		/// Together with iQuestionID, this selects which answers LoadAnswers reads and which keys
		/// go into a new cross-reference row.
		/// </summary>
		private int iWrapID;
		private System.Guid iQuestionID;
		private EditorAppObject _appObject;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtBackendName;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.TextBox textDescription;
		private System.Windows.Forms.TextBox textImage;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.TextBox textReportField;
		private System.Windows.Forms.Label label10;
		/// <summary>
		/// True while the fields hold an answer that has no database row yet. SaveAnswer also
		/// forces it on when nothing is selected, and clears it after a save.
		/// </summary>
		private bool bAddNew;
		/// <summary>
		/// The answer being edited. For an existing answer this is the list item itself; for a new
		/// one it is a fresh Answer whose AnswerID stays empty until a GUID is drawn.
		/// </summary>
		private Answer currentAnswer;
		/// <summary>
		/// Snapshot from the last LoadAnswers call. The selection handler reads field values from
		/// here, not from the database, so it must be reloaded after a save for the fields to show
		/// stored values.
		/// </summary>
		DataSet dsAnswers;
		/// <summary>
		/// Set by MakeDirty and by the product group control. Cleared after saving, after a
		/// declined save prompt, and after the fields are filled from a selection.
		/// </summary>
		bool bDirty;
		private WeltaRiaEditor.ProductGroups.ctlProductGroups ctlLinkedProductGroups;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// The keys must be stored before Initialize, because LoadAnswers uses them in its query.
		/// </summary>
		public frmWrappingAnswers(int WrapID, System.Guid QuestionID, EditorAppObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			iWrapID = WrapID;
			iQuestionID = QuestionID;
			_appObject = appObject;
			Initialize();

			// Setting the index raises SelectedIndexChanged, which fills the fields and binds the
			// product group control to the first answer.
			if (lstAnswers.Items.Count > 0)
			{
				lstAnswers.SelectedIndex = 0;
			}

			// Clears the flag so the form opens in a clean state, including when there are no
			// answers to select.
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWrappingAnswers));
			this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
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
			this.txtBackendName = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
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
			// errorProvider
			// 
			this.errorProvider.ContainerControl = this;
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
			this.drpVisible.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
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
			// textDescription
			// 
			resources.ApplyResources(this.textDescription, "textDescription");
			this.textDescription.Name = "textDescription";
			this.textDescription.TextChanged += new System.EventHandler(this.MakeDirty);
			// 
			// textImage
			// 
			resources.ApplyResources(this.textImage, "textImage");
			this.textImage.Name = "textImage";
			this.textImage.TextChanged += new System.EventHandler(this.MakeDirty);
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
			this.textReportField.TextChanged += new System.EventHandler(this.MakeDirty);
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
			this.ctlLinkedProductGroups.DirtyControl += new WeltaRiaEditor.ProductGroups.ctlProductGroups.DirtyControlHandler(this.ctlLinkedProductGroups_DirtyControl);
			// 
			// frmWrappingAnswers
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
			this.Name = "frmWrappingAnswers";
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void Initialize()
		{
			LoadAnswers();
		}

		/// <summary>
		/// Reloads the answers and restores the list position by index, falling back to index 0
		/// when nothing was selected. Setting the index raises the selection handler, which refills
		/// the fields from the new snapshot.
		/// </summary>
		private void ReloadAnswers()
		{
			int iCurrentItem;

			if (lstAnswers.SelectedItem != null)
			{
				iCurrentItem = lstAnswers.SelectedIndex;
			}
			else
			{
				iCurrentItem = 0;
			}
			LoadAnswers();
			lstAnswers.SelectedIndex = iCurrentItem;
		}

		/// <summary>
		/// Joins the answers to the cross-reference table for this wrap and question, ordered by
		/// DisplayName. Each list item carries only the ID and display name; the full row stays in
		/// dsAnswers for the selection handler.
		/// </summary>
		private void LoadAnswers()
		{
			string sqlSelect = "select * from WrappingAnswers inner join WrapQuestionsToAnswers on WrappingAnswers.AnswerID = WrapQuestionsToAnswers.AnswerID " +
				"where (WrapQuestionsToAnswers.WrapID = @WrapID) and (WrapQuestionsToAnswers.QuestionID = @QuestionID) order by WrappingAnswers.DisplayName";
			using (System.Data.SqlClient.SqlConnection sqlConnection = _appObject.GetOpenBrandPPConnection())
			{
				using (System.Data.SqlClient.SqlCommand sqlCommand = new
					System.Data.SqlClient.SqlCommand(sqlSelect, sqlConnection))
				{
					sqlCommand.CommandType = CommandType.Text;
					sqlCommand.Parameters.AddWithValue("@WrapID", iWrapID);
					sqlCommand.Parameters.AddWithValue("@QuestionID", iQuestionID);
					System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sqlCommand);
					dsAnswers = new DataSet();
					da.Fill(dsAnswers, "WrappingAnswers");
				}
			}

			// Suspends redrawing while the list is cleared and refilled item by item.
			lstAnswers.BeginUpdate();
			lstAnswers.Items.Clear();
			foreach (DataRow drAnswer in dsAnswers.Tables[0].Rows)
			{
				Answer answer = new Answer();
				answer.AnswerID = (System.Guid)drAnswer["AnswerID"];
				// This cast requires DisplayName to be non-null; a DBNull value would throw
				// InvalidCastException.
				answer.DisplayName = (string)drAnswer["DisplayName"];
				lstAnswers.Items.Add(answer);
			}
			lstAnswers.EndUpdate();
		}

		/// <summary>
		/// Resets the editor for a new answer. The fresh Answer has an empty AnswerID, so a GUID is
		/// drawn later by txtName_Validated or SaveAnswer.
		/// </summary>
		private void RestoreDefaults()
		{
			currentAnswer = new Answer();
			txtName.Text = "";
			txtSVal.Text = "";
			txtFVal.Text = "";
			txtOrder.Text = "";
			txtBackendName.Text = "";
			// The Visible column stores the dropdown index directly (see SaveAnswer and the
			// selection handler). Index 1 is the starting value for a new answer.
			drpVisible.SelectedIndex = 1;
			textImage.Text = "";
			textDescription.Text = "";
			textReportField.Text = "";
			lstAnswers.SelectedItem = null;
			ctlLinkedProductGroups.Clear();
		}

		/// <summary>
		/// Inserts or updates one answer through a SqlDataAdapter with a SqlCommandBuilder, which
		/// generates the INSERT or UPDATE from the SELECT text.
		/// </summary>
		private void SaveAnswer()
		{
			// With no selection, the fields can only describe a new answer, even if bAddNew was
			// not set, for example when the list is empty.
			if (lstAnswers.SelectedItem == null)
			{
				bAddNew = true;
			}

			string sqlSelect;
			DataRow drAnswer;
			Answer answer = currentAnswer;
			if (bAddNew)
			{
				// The condition 1=0 returns the table's columns with no rows, giving an empty
				// schema into which the new row is added and inserted.
				sqlSelect = "select * from WrappingAnswers where 1=0";
				// txtName_Validated may already have drawn an ID and bound the product group
				// control to it. A new GUID is drawn only when none exists, so that binding is
				// kept.
				if (answer.AnswerID == System.Guid.Empty)
				{
					answer.AnswerID = System.Guid.NewGuid();
					ctlLinkedProductGroups.ObjectIDGuid = answer.AnswerID;
				}
				answer.DisplayName = txtName.Text;
			}
			else
			{
				// Updating assumes the selected answer's row still exists, because Rows[0] is read
				// without a count check.
				sqlSelect = "select * from WrappingAnswers where AnswerID = @AnswerID";
			}
			
			using (System.Data.SqlClient.SqlConnection sqlConnection = _appObject.GetOpenBrandPPConnection())
			{
				using (System.Data.SqlClient.SqlCommand sqlCommand = new
					System.Data.SqlClient.SqlCommand(sqlSelect, sqlConnection))
				{
					sqlCommand.CommandType = CommandType.Text;
					if (!bAddNew)
					{
						sqlCommand.Parameters.AddWithValue("@AnswerID", answer.AnswerID);
					}
					System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sqlCommand);
					System.Data.SqlClient.SqlCommandBuilder cb = new System.Data.SqlClient.SqlCommandBuilder(da);
					DataSet ds = new DataSet();
					da.Fill(ds, "WrappingAnswers");

					if (bAddNew)
					{
						drAnswer = ds.Tables[0].NewRow();
					}
					else
					{
						drAnswer = ds.Tables[0].Rows[0];
					}

					// The same guard covers both paths, so no row is written with an empty key.
					if (answer.AnswerID == System.Guid.Empty)
					{
						answer.AnswerID = System.Guid.NewGuid();
						ctlLinkedProductGroups.ObjectIDGuid = answer.AnswerID;
					}
					drAnswer["AnswerID"] = answer.AnswerID;
					// The dropdown index is stored as the value, so the order of the dropdown
					// items defines what each stored number means.
					drAnswer["Visible"] = drpVisible.SelectedIndex;
					drAnswer["DisplayName"] = txtName.Text;
					drAnswer["StringValue"] = txtSVal.Text;
					// Text is assigned as a string and is converted to the column's type by the
					// DataRow.
					drAnswer["FloatValue"] = txtFVal.Text;
					drAnswer["AnswerOrder"] = txtOrder.Text;
					// Each optional text field is stored as NULL when empty rather than as an
					// empty string. The selection handler maps NULL back to an empty text box.
					if (textImage.Text.Length > 0)
					{
						drAnswer["HelpImage"] = textImage.Text;
					}
					else
					{
						drAnswer["HelpImage"] = System.DBNull.Value;
					}
					if (textDescription.Text.Length > 0)
					{
						drAnswer["HelpDescription"] = textDescription.Text;
					}
					else
					{
						drAnswer["HelpDescription"] = System.DBNull.Value;
					}
					if (textReportField.Text.Length > 0)
					{
						drAnswer["CustomReportValue"] = textReportField.Text;
					}
					else
					{
						drAnswer["CustomReportValue"] = System.DBNull.Value;
					}
					if (txtBackendName.Text.Length > 0)
					{
						drAnswer["BackendName"] = txtBackendName.Text;
					}
					else
					{
						drAnswer["BackendName"] = System.DBNull.Value;
					}

					if (bAddNew)
					{
						ds.Tables[0].Rows.Add(drAnswer);
					}
					da.Update(ds, "WrappingAnswers");
				}

				// Only a new answer needs a link row tying it to this wrap and question. The full
				// table is loaded so the builder has a schema for the INSERT, and LeadTime starts
				// at 0.
				if (bAddNew)
				{
					// need to populate the xref table
					sqlSelect = "select * from WrapQuestionsToAnswers";
					using (System.Data.SqlClient.SqlCommand sqlCommand = new
						System.Data.SqlClient.SqlCommand(sqlSelect, sqlConnection))
					{
						sqlCommand.CommandType = CommandType.Text;
						System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(sqlCommand);
						System.Data.SqlClient.SqlCommandBuilder cb = new
							System.Data.SqlClient.SqlCommandBuilder(da);
						DataSet ds = new DataSet();
						da.Fill(ds, "WrapQuestionsToAnswers");

						drAnswer = ds.Tables[0].NewRow();
						drAnswer["WrapID"] = iWrapID;
						drAnswer["QuestionID"] = iQuestionID;
						drAnswer["AnswerID"] = answer.AnswerID;
						drAnswer["LeadTime"] = 0;
						ds.Tables[0].Rows.Add(drAnswer);
						da.Update(ds, "WrapQuestionsToAnswers");
					}
				}
			}

			// Saved after the answer rows are written, using the AnswerID the control was bound to
			// earlier.
			this.ctlLinkedProductGroups.SaveData();

			bAddNew = false;
			bDirty = false;
			MessageBox.Show(this, WeltaRiaEditor.Strings.SaveSucceeded, this.Text);
		}

		/// <summary>
		/// Returns true only when an answer is selected and the user confirms. The caller reloads
		/// the list only in that case.
		/// </summary>
		private bool DeleteAnswer()
		{
			bool bRetVal = false;
			DialogResult confirm;

			if (lstAnswers.SelectedItem != null)
			{
				Answer answer = (Answer)lstAnswers.SelectedItem;
				confirm = MessageBox.Show(this, System.String.Format(WeltaRiaEditor.Strings.AreYouSureYouWantToDelete,answer.DisplayName), this.Text, MessageBoxButtons.YesNo);
				if (confirm == DialogResult.Yes)
				{
					_appObject.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.WrappingQuestions, answer.AnswerID, 0);
					bRetVal = true;
				}
			}
			return bRetVal;
		}

		/// <summary>
		/// Returns false only when the user chose to save but validation failed, so the caller
		/// stays on the current record. Choosing No discards the edits by clearing the flag, and a
		/// successful save reloads the list.
		/// </summary>
		private bool CheckDirty()
		{
			DialogResult selection;

			// Clears earlier error icons so that only errors from this check remain.
			ClearAllErrors();

			if (bDirty)
			{
				selection = MessageBox.Show(this, WeltaRiaEditor.Strings.DoYouWantToSave, this.Text, MessageBoxButtons.YesNo);
				if (selection == DialogResult.Yes)
				{
					if (ValidateBeforeSave())
					{
						SaveAnswer();
						ReloadAnswers();
					}
					else
					{
						MessageBox.Show(this, WeltaRiaEditor.Strings.CannotSaveInvalidData, this.Text, MessageBoxButtons.OK);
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

		private void ClearAllErrors()
		{
			errorProvider.SetError(txtName,"");
			errorProvider.SetError(txtOrder,"");
			errorProvider.SetError(txtFVal,"");
			errorProvider.SetError(txtSVal,"");
		}

		/// <summary>
		/// Runs all four validators without stopping at the first failure, so each invalid field
		/// shows its own error icon. The Validation methods signal failure by throwing, and the
		/// exception message becomes the error text.
		/// </summary>
		private bool ValidateBeforeSave()
		{
			bool bValid = true;

			try
			{
				Validation.ValidateTxtName(txtName.Text);
				// Called directly so its new-answer ID assignment runs here too, not only when
				// focus leaves the name box.
				txtName_Validated(null, null);
			}
			catch (Exception vx)
			{
				errorProvider.SetError(txtName, vx.Message);
				bValid = false;
			}

			try
			{
				Validation.ValidateTxtOrder(txtOrder.Text);
				txtOrder_Validated(null, null);
			}
			catch (Exception vx)
			{
				errorProvider.SetError(txtOrder, vx.Message);
				bValid = false;
			}
			try
			{
				Validation.ValidateTxtFVal(txtFVal.Text);
				errorProvider.SetError(txtFVal, string.Empty);
			}
			catch (Exception vx)
			{
				errorProvider.SetError(txtFVal, vx.Message);
				bValid = false;
			}

			try
			{
				Validation.ValidateTxtSVal(txtSVal.Text);
				errorProvider.SetError(txtSVal, string.Empty);
			}
			catch (Exception vx)
			{
				errorProvider.SetError(txtSVal, vx.Message);
				bValid = false;
			}

			return bValid;
		}

		/// <summary>
		/// The pending-changes check runs first. Setting the index to -1 then raises the selection
		/// handler, which finds the form clean and resets the fields.
		/// </summary>
		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if (!CheckDirty())
			{
				return;
			}
			lstAnswers.SelectedIndex = -1;
			bAddNew = true;
			RestoreDefaults();
		}

		/// <summary>
		/// After a confirmed delete the list is reloaded and the first remaining answer, if any, is
		/// selected.
		/// </summary>
		private void butDelete_Click(object sender, System.EventArgs e)
		{
			if (DeleteAnswer())
			{
				LoadAnswers();
				if (lstAnswers.Items.Count != 0)
				{
					lstAnswers.SelectedIndex = 0;
				}
			}
		}

		/// <summary>
		/// Saves, then reloads so both the list and dsAnswers include the saved row. The selection
		/// is kept by index.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveAnswer();
			ReloadAnswers();
		}

		/// <summary>
		/// Setting DialogResult closes the modal form; this happens only after pending edits are
		/// saved or discarded.
		/// </summary>
		private void butClose_Click(object sender, System.EventArgs e)
		{
			if (!CheckDirty())
			{
				return;
			}
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Fills the editor from dsAnswers for the chosen answer. The product group control is
		/// rebound to that answer's ID.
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
				butSave.Enabled = true;
				Answer answer = (Answer)lstAnswers.SelectedItem;
				currentAnswer = answer;
				// Builds a DataTable filter that matches the GUID written as a quoted string.
				string rowFilter = "AnswerID = '" + answer.AnswerID + "'";
				DataRow[] drAnswer = dsAnswers.Tables[0].Select(rowFilter);
				// No matching row means the list and the snapshot disagree. Save is disabled so
				// the fields cannot be written over the selected answer.
				if (drAnswer.Length != 0)
				{
					txtName.Text = (string)drAnswer[0]["DisplayName"];
					txtSVal.Text = System.Convert.ToString(drAnswer[0]["StringValue"]);
					txtFVal.Text = System.Convert.ToString(drAnswer[0]["FloatValue"]);
					txtOrder.Text = System.Convert.ToString(drAnswer[0]["AnswerOrder"]);
					drpVisible.SelectedIndex = System.Convert.ToInt32(drAnswer[0]["Visible"]);
					if (!drAnswer[0].IsNull("backendname"))
					{
						txtBackendName.Text = (string)drAnswer[0]["BackendName"];
					}
					else
					{
						txtBackendName.Text = "";
					}
					if (!drAnswer[0].IsNull("CustomReportValue"))
					{
						textReportField.Text = (string)drAnswer[0]["CustomReportValue"];
					}
					else
					{
						textReportField.Text = "";
					}
					if (!drAnswer[0].IsNull("helpimage"))
					{
						textImage.Text = (string)drAnswer[0]["HelpImage"];
					}
					else
					{
						textImage.Text = "";
					}
					if (!drAnswer[0].IsNull("HelpDescription"))
					{
						textDescription.Text = System.Convert.ToString(drAnswer[0]["HelpDescription"]);
					}
					else
					{
						textDescription.Text = "";
					}
					if (!drAnswer[0].IsNull("BackendName"))
					{
						txtBackendName.Text = System.Convert.ToString(drAnswer[0]["BackendName"]);
					}
					else
					{
						txtBackendName.Text = "";
					}

					this.ctlLinkedProductGroups.Clear();
					this.ctlLinkedProductGroups.Initialize(this._appObject, LinkedObjectsForProductGroups.WrapQuestionLaneProducts, answer.AnswerID, ProductGroupTypes.QuestionLanes);
				}
				else
				{
					butSave.Enabled = false;
				}
			}
			else // it's brand new
			{
				RestoreDefaults();
			}
			// Reset last because filling the text boxes raises TextChanged, which calls MakeDirty.
			bDirty = false;
		}

		/// <summary>
		/// Setting e.Cancel keeps focus in the box, with the text selected for retyping and an
		/// error icon showing the validator's message.
		/// </summary>
		private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				Validation.ValidateTxtName(txtName.Text);
			}
			catch (System.Exception vx)
			{
				e.Cancel = true;
				txtName.Select(0, txtName.Text.Length);
				errorProvider.SetError(txtName, vx.Message);
			}
		}

		private void txtName_Validated(object sender, System.EventArgs e)
		{
			errorProvider.SetError(txtName, "");

			// This runs each time the name passes validation while nothing is selected, including
			// from ValidateBeforeSave. The first run for a new answer draws its AnswerID and binds
			// the product group control to it.
			if (this.lstAnswers.SelectedItem == null && (this.currentAnswer == null || this.currentAnswer.AnswerID == Guid.Empty))
			{
				this.currentAnswer = new Answer();
				this.currentAnswer.AnswerID = Guid.NewGuid();

				this.ctlLinkedProductGroups.Clear();
				this.ctlLinkedProductGroups.Initialize(this._appObject, LinkedObjectsForProductGroups.WrapQuestionLaneProducts, this.currentAnswer.AnswerID, ProductGroupTypes.QuestionLanes);
			}
		}

		/// <summary>
		/// Same pattern as txtName_Validating, applied to the string value.
		/// </summary>
		private void txtSVal_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				Validation.ValidateTxtSVal(txtSVal.Text);
			}
			catch (System.Exception vx)
			{
				e.Cancel = true;
				txtSVal.Select(0, txtSVal.Text.Length);
				errorProvider.SetError(txtSVal, vx.Message);
			}
		}

		private void txtSVal_Validated(object sender, System.EventArgs e)
		{
			errorProvider.SetError(txtSVal, "");
		}

		/// <summary>
		/// Same pattern as txtName_Validating, applied to the float value.
		/// </summary>
		private void txtFVal_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				Validation.ValidateTxtFVal(txtFVal.Text);
			}
			catch (System.Exception vx)
			{
				e.Cancel = true;
				txtFVal.Select(0, txtFVal.Text.Length);
				errorProvider.SetError(txtFVal, vx.Message);
			}
		}

		private void txtFVal_Validated(object sender, System.EventArgs e)
		{
			errorProvider.SetError(txtFVal, "");		
		}

		/// <summary>
		/// Same pattern as txtName_Validating, applied to the answer order.
		/// </summary>
		private void txtOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				Validation.ValidateTxtOrder(txtOrder.Text);
			}
			catch (System.Exception vx)
			{
				e.Cancel = true;
				txtOrder.Select(0, txtOrder.Text.Length);
				errorProvider.SetError(txtOrder, vx.Message);
			}
		}

		/// <summary>
		/// ValidateBeforeSave also calls this directly with null arguments; it only clears the
		/// error icon.
		/// </summary>
		private void txtOrder_Validated(object sender, System.EventArgs e)
		{
			errorProvider.SetError(txtOrder, "");
		}

		/// <summary>
		/// Shared by every editable text box and the dropdown, so any change, including one made in
		/// code, marks the form dirty.
		/// </summary>
		private void MakeDirty(object sender, System.EventArgs e)
		{
			bDirty = true;
		}

		/// <summary>
		/// Raised by the product group control when its links change, so those changes also trigger
		/// the save prompt.
		/// </summary>
		private void ctlLinkedProductGroups_DirtyControl()
		{
			this.bDirty = true;
		}
	}
}
