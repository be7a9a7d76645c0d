/*
 * A Windows Forms dialog for editing the answers stored for one question of a mull within a window
 * set. The constructor keeps the IDs and reads the template setting, and Initialize loads the rows
 * into a cached DataSet and a list box. Selecting an item fills the fields from that cache. Edits
 * set bDirty through MakeDirty unless InLoading is set. Close, Clear and list selection all pass
 * through CheckDirty, which offers to save first. SaveAnswer writes the answer, links a newly
 * created answer to the question, and then saves its product-group links.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using WeltaRiaEditor.ProductGroups;



namespace WeltaRiaEditor {
	public class frmMullAnswers : Form {
		/// <summary>
		/// The window set, mull and question IDs are passed as parameters to the load and link
		/// stored procedures.
		/// </summary>
		int iWindowSetID;
		int iQuestionID;
		int iMullID;
		/// <summary>
		/// The answer the dialog opened on. LoadAnswers selects the list item with the same
		/// AnswerID, and an AnswerID of -1 starts with blank fields.
		/// </summary>
		MullAnswer iAnswer;
		/// <summary>
		/// Set by Clear, by saving with no list selection, or when the save procedure returns a new
		/// ID; while set, saving also runs the procedure that links the answer to the question.
		/// </summary>
		bool bAddNew;
		/// <summary>
		/// Rows from the last load; selecting an item reads its fields from this cache instead of
		/// querying again.
		/// </summary>
		DataSet dsAnswers;
		bool bDirty;
		/// <summary>
		/// The answer whose AnswerID is sent on save; SaveAnswer writes a newly returned ID back
		/// into this same object.
		/// </summary>
		MullAnswer currentAnswer;
		EditorAppObject m_AO;
		/// <summary>
		/// When true, the GC and preference combos are hidden and their values are not sent on
		/// save.
		/// </summary>
		bool bComplexGCP;
		/// <summary>
		/// Set while code fills the controls, so MakeDirty ignores the change events this raises
		/// and CheckDirty does not prompt.
		/// </summary>
		bool InLoading;
		private ProductGroups.ctlProductGroups ctlLinkedProductGroups;
		private TextBox textImage;
		private Label label8;
		private TextBox txtBackendName;
		private Label label7;
		private Label label2;
		private ListBox lstAnswers;
		private Button butClose;
		private Label label1;
		private TextBox textDescription;
		private Label label6;
		private Label label3;
		private Button butSave;
		private Button butDelete;
		private Button butClear;
		private TextBox txtOrder;
		private TextBox txtFVal;
		private System.Windows.Forms.ErrorProvider errorProvider;
		private TextBox txtSVal;
		private TextBox txtName;
		private System.Windows.Forms.ComboBox drpVisible;
		private Label label5;
		private Label label4;
		private ComboBox cboPref;
		private Label lblPref;
		private ComboBox cboGC;
		private Label lblGC;
		private System.ComponentModel.IContainer components;

		public frmMullAnswers() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public frmMullAnswers(int WindowSetID, int MullID, int QuestionID, MullAnswer oA, EditorAppObject AO) : this() {
			iMullID = MullID;
			iWindowSetID = WindowSetID;
			iQuestionID = QuestionID;
			iAnswer = oA;
			m_AO = AO;
			if (m_AO != null && m_AO.AppIcon != null)
				this.Icon = this.m_AO.AppIcon;
			// Read before Initialize, because selecting an item during the load runs the selection
			// handler, which tests this flag.
			bComplexGCP = m_AO.DataAccess.GetTemplateSettings().ComplexGCPreferences;
			//
			Initialize();
			// Filling the controls can raise change events, so the flag is cleared once loading is
			// done.
			bDirty = false;

			AdjustFormControls();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMullAnswers));
			this.ctlLinkedProductGroups = new WeltaRiaEditor.ProductGroups.ctlProductGroups();
			this.textImage = new System.Windows.Forms.TextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.txtBackendName = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.lstAnswers = new System.Windows.Forms.ListBox();
			this.butClose = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.textDescription = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.butSave = new System.Windows.Forms.Button();
			this.butDelete = new System.Windows.Forms.Button();
			this.butClear = new System.Windows.Forms.Button();
			this.txtOrder = new System.Windows.Forms.TextBox();
			this.txtFVal = new System.Windows.Forms.TextBox();
			this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
			this.txtSVal = new System.Windows.Forms.TextBox();
			this.txtName = new System.Windows.Forms.TextBox();
			this.drpVisible = new System.Windows.Forms.ComboBox();
			this.label5 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.cboGC = new System.Windows.Forms.ComboBox();
			this.lblGC = new System.Windows.Forms.Label();
			this.cboPref = new System.Windows.Forms.ComboBox();
			this.lblPref = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
			this.SuspendLayout();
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
			// label8
			// 
			resources.ApplyResources(this.label8, "label8");
			this.label8.Name = "label8";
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
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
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
			// errorProvider
			// 
			this.errorProvider.ContainerControl = this;
			this.errorProvider.DataMember = "";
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
			// cboGC
			// 
			this.cboGC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboGC.Items.AddRange(new object[] {
				resources.GetString("cboGC.Items"),
				resources.GetString("cboGC.Items1")});
			resources.ApplyResources(this.cboGC, "cboGC");
			this.cboGC.Name = "cboGC";
			this.cboGC.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
			// 
			// lblGC
			// 
			resources.ApplyResources(this.lblGC, "lblGC");
			this.lblGC.Name = "lblGC";
			// 
			// cboPref
			// 
			this.cboPref.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboPref.Items.AddRange(new object[] {
				resources.GetString("cboPref.Items"),
				resources.GetString("cboPref.Items1")});
			resources.ApplyResources(this.cboPref, "cboPref");
			this.cboPref.Name = "cboPref";
			this.cboPref.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
			// 
			// lblPref
			// 
			resources.ApplyResources(this.lblPref, "lblPref");
			this.lblPref.Name = "lblPref";
			// 
			// frmMullAnswers
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.cboPref);
			this.Controls.Add(this.lblPref);
			this.Controls.Add(this.cboGC);
			this.Controls.Add(this.lblGC);
			this.Controls.Add(this.ctlLinkedProductGroups);
			this.Controls.Add(this.textImage);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.txtBackendName);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.lstAnswers);
			this.Controls.Add(this.butClose);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.textDescription);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.label3);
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
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmMullAnswers";
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		/// <summary>
		/// Adds a typed parameter and assigns its value, which may be DBNull.Value.
		/// </summary>
		private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, Object Value) {
			Command.Parameters.Add(PropertyName, Type);
			Command.Parameters[PropertyName].Value = Value;
		}

		private void Initialize() {
			// The connection is opened for this one load and disposed right after it.
			using (SqlConnection ppConn = m_AO.GetOpenBrandPPConnection()) {
				LoadAnswers(ppConn); 
			}
			bDirty = false;
		}

		/// <summary>
		/// Reloads while keeping the list position. With no selection it aims for index 0, so after
		/// a save of a new answer the first item becomes selected. An index past the new item count
		/// throws, and the catch clears the selection; for example, an empty list makes index 0
		/// throw and ends with -1.
		/// </summary>
		private void ReloadAnswers(SqlConnection pplusConn) {
			int saveIndex;
			if (lstAnswers.SelectedItem != null) {
				saveIndex = lstAnswers.SelectedIndex;
			}
			else {
				saveIndex = 0;
			}
			LoadAnswers(pplusConn);
			try {
				lstAnswers.SelectedIndex = saveIndex;
			}
			catch {
				lstAnswers.SelectedIndex = -1;
			}
		}

		/// <summary>
		/// Rebuilds the list from the stored procedure. Each list item carries only AnswerID and
		/// DisplayName, and the full row stays in dsAnswers. The form is reset to blank fields when
		/// there are no rows, or when the opening answer has AnswerID -1.
		/// </summary>
		private void LoadAnswers(SqlConnection pplusConn) {
			InLoading = true;
			MullAnswer oA;

			using (SqlCommand cmd = new SqlCommand("LoadMullAnswersByWindowSetAndMullAndQuestion", pplusConn)) {
				cmd.CommandType = CommandType.StoredProcedure;
                //TimeoutCommand
                cmd.CommandTimeout = 900;
				CreateParams(cmd, "@WindowSetID", SqlDbType.Int, iWindowSetID);
				CreateParams(cmd, "@MullID", SqlDbType.Int, iMullID);
				CreateParams(cmd, "@QuestionID", SqlDbType.Int, iQuestionID);

				SqlDataAdapter da = new SqlDataAdapter(cmd);
				dsAnswers = new DataSet();
				da.Fill(dsAnswers, "MullAnswers");
			}

			lstAnswers.BeginUpdate();
			lstAnswers.Items.Clear();
			if (dsAnswers.Tables[0].Rows.Count > 0) {
				foreach (DataRow dr in dsAnswers.Tables[0].Rows) {
					oA = new MullAnswer();
					oA.AnswerID = Convert.ToInt32(dr["AnswerID"]);
					oA.DisplayName = (string)dr["DisplayName"];
					lstAnswers.Items.Add(oA);
					// Selecting the item here raises the selection handler while InLoading is set,
					// which fills the fields from the cache.
					if (iAnswer.AnswerID == oA.AnswerID) {
						lstAnswers.SelectedItem = oA;
					}
				}
				if (iAnswer.AnswerID == -1) {
					RestoreDefaults();
				}
			}
			else {
				RestoreDefaults();
			}
			
			lstAnswers.EndUpdate();
			InLoading = false;
		}

		/// <summary>
		/// Blanks every field and starts a fresh MullAnswer for the next save.
		/// </summary>
		private void RestoreDefaults() {
			InLoading = true;
			currentAnswer = new MullAnswer();
			txtName.Text = "";
			txtSVal.Text = "";
			txtFVal.Text = "";
			txtOrder.Text = "";
			// Index 1 is saved as Visible = true, because Convert.ToBoolean(1) is true.
			drpVisible.SelectedIndex = 1;
			textImage.Text = "";
			textDescription.Text = "";
			txtBackendName.Text = "";
			lstAnswers.SelectedItem = null;
			ctlLinkedProductGroups.Clear();
			InLoading = false;
		}

		private enum TextBoxConversionDataType {
			None, Single, Double, Boolean, Int32, Int16, Int64, Byte, DateTime
		}

		/// <summary>
		/// Returns DBNull.Value for an empty box; otherwise it returns the text converted to the
		/// requested type. A failed conversion throws, for example Int32 on "abc". Every call in
		/// this form passes None, so the raw text is sent.
		/// </summary>
		private Object TextBoxValueOrDBNull(TextBox oBox, TextBoxConversionDataType ConvertType) {
			if (oBox.Text.Length == 0) {
				return DBNull.Value;
			}
			else {
				switch (ConvertType) {
					case TextBoxConversionDataType.None:
						return oBox.Text;
					case TextBoxConversionDataType.Single:
						return Convert.ToSingle(oBox.Text);
					case TextBoxConversionDataType.Double:
						return Convert.ToDouble(oBox.Text);
					case TextBoxConversionDataType.Boolean:
						return Convert.ToBoolean(oBox.Text);
					case TextBoxConversionDataType.Int16:
						return Convert.ToInt16(oBox.Text);
					case TextBoxConversionDataType.Int32:
						return Convert.ToInt32(oBox.Text);
					case TextBoxConversionDataType.Int64:
						return Convert.ToInt64(oBox.Text);
					case TextBoxConversionDataType.Byte:
						return Convert.ToByte(oBox.Text);
					case TextBoxConversionDataType.DateTime:
						return Convert.ToDateTime(oBox.Text);
					default:
						return DBNull.Value;
				}
			}
		}

		/// <summary>
		/// Checks the fields in order: backend name, name, a string or numeric value, then order.
		/// On the first failure it shows a message, focuses that box and returns false.
		/// Whitespace-only text counts as empty, and an empty string value passes when the numeric
		/// value is filled, for example "2.5".
		/// </summary>
		private bool CheckRequired() {
			if ((txtBackendName.Text == null) || (txtBackendName.Text.Trim().Length == 0)) {
				MessageBox.Show("You must enter in a backend name for this mull answer.", "MullAnswers", MessageBoxButtons.OK);
				txtBackendName.Focus();
				return false;
			}
			if ((txtName.Text == null) || (txtName.Text.Trim().Length == 0)) {
				MessageBox.Show("You must enter in a name for this mull answer.", "MullAnswers", MessageBoxButtons.OK);
				txtName.Focus();
				return false;
			}
			if ((txtSVal.Text == null || txtSVal.Text.Trim().Length == 0)) {
				if ((txtFVal.Text == null || txtFVal.Text.Trim().Length == 0)) {
					MessageBox.Show("You must enter in either a string value or a numeric value for this mull answer.", "MullAnswers", MessageBoxButtons.OK);
					txtSVal.Focus();
					return false;
				}
			}
			if ((txtOrder.Text == null || txtOrder.Text.Trim().Length == 0)) {
				MessageBox.Show("You must enter in an order for this mull answer.", "MullAnswers", MessageBoxButtons.OK);
				txtOrder.Focus();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Returns true without writing when nothing changed, and false when required fields are
		/// missing. Callers test the result before reloading.
		/// </summary>
		private bool SaveAnswer(SqlConnection pplusConn) {
			if (!bDirty) {
				return true;
			}
			if (!CheckRequired()) {
				return false;
			}
			if (lstAnswers.SelectedItem == null) {
				bAddNew = true;
			}


			// A reference to currentAnswer, not a copy, so the ID assigned below updates the
			// form's current answer.
			MullAnswer answer = currentAnswer;
			if (bAddNew) {
				answer.DisplayName = txtName.Text;
			}

			using (SqlCommand cmd = new SqlCommand("AddEditMullAnswers", pplusConn)) {
				cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandTimeout = 900;
				CreateParams(cmd, "@AnswerID", SqlDbType.Int, answer.AnswerID);
				// Combo index 0 becomes false and 1 becomes true.
				CreateParams(cmd, "@Visible", SqlDbType.Bit, Convert.ToBoolean(drpVisible.SelectedIndex));
				CreateParams(cmd, "@DisplayName", SqlDbType.NVarChar, txtName.Text);
				CreateParams(cmd, "@BackendName", SqlDbType.NVarChar, TextBoxValueOrDBNull(txtBackendName, TextBoxConversionDataType.None));
				CreateParams(cmd, "@StringValue", SqlDbType.NVarChar, TextBoxValueOrDBNull(txtSVal, TextBoxConversionDataType.None));
				// The numeric value is sent as text, not parsed.
				CreateParams(cmd, "@FloatValue", SqlDbType.VarChar, TextBoxValueOrDBNull(txtFVal, TextBoxConversionDataType.None));
				// Parsed directly, so text that is not an integer throws here.
				CreateParams(cmd, "@AnswerOrder", SqlDbType.Int, Convert.ToInt32(txtOrder.Text));
				CreateParams(cmd, "@HelpImage", SqlDbType.NVarChar, TextBoxValueOrDBNull(textImage, TextBoxConversionDataType.None));
				CreateParams(cmd, "@HelpDescription", SqlDbType.NVarChar, TextBoxValueOrDBNull(textDescription, TextBoxConversionDataType.None));

				// Each preference bit is sent only when a choice is made; otherwise the parameter
				// is left out of the call.
				if (!bComplexGCP) {
					if (cboGC.SelectedIndex > -1) {
						CreateParams(cmd, "@IncludeInGC", SqlDbType.Bit, cboGC.SelectedIndex);
					}
					if (cboPref.SelectedIndex > -1) {
						CreateParams(cmd, "@IncludeInPref", SqlDbType.Bit, cboPref.SelectedIndex);
					}
				}

				// The procedure returns the answer's ID. A value that differs from the one sent
				// means a record was created, so the product-group control is pointed at it before
				// SaveData.
				using (SqlDataReader dr = cmd.ExecuteReader()) {
					if (dr.Read()) {
						int newAnswerID = Convert.ToInt32(dr["AnswerID"]);
						if (newAnswerID != answer.AnswerID) {
							answer.AnswerID = newAnswerID;
							ctlLinkedProductGroups.ObjectIDInt = answer.AnswerID;
							bAddNew = true;
						}
					}
				}
			}

			if (bAddNew) {
				// Links the new answer to this mull and question; an edited answer skips this.
				using (SqlCommand cmd = new SqlCommand("AddMullQuestionToMullAnswer", pplusConn)) {
					cmd.CommandType = CommandType.StoredProcedure;
					CreateParams(cmd, "@MullID", SqlDbType.Int, iMullID);
					CreateParams(cmd, "@QuestionID", SqlDbType.Int, iQuestionID);
					CreateParams(cmd, "@AnswerID", SqlDbType.Int, answer.AnswerID);
					cmd.ExecuteNonQuery();
				}

			}

			// Runs after the answer row exists, so the links refer to its saved ID.
			ctlLinkedProductGroups.SaveData();

			bAddNew = false;
			bDirty = false;
			MessageBox.Show("Answer saved", "Saved");
			return true;
		}

		/// <summary>
		/// Asks for confirmation, then deletes through the data-access layer using Guid.Empty and
		/// the answer's ID. Returns true only if the delete ran, so the caller knows to reload.
		/// </summary>
		private bool DeleteAnswer() {
			bool bDeletedAnswer = false;
			if (lstAnswers.SelectedItem != null) {
				MullAnswer answer = (MullAnswer)lstAnswers.SelectedItem;
				if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, answer.DisplayName), this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes) {
                    m_AO.DataAccess.DeleteQuestionAnswerRecord(QuestionLevel.ExtensibleMullQuestions, Guid.Empty, answer.AnswerID);

					bDeletedAnswer = true;
				}
			}
			return bDeletedAnswer;
		}

		/// <summary>
		/// Prompts only when there are unsaved edits outside loading. After Yes, a failed save
		/// leaves bDirty set, and callers test that to stop. After No, the edits are dropped by
		/// clearing the flag.
		/// </summary>
		private void CheckDirty(bool ShouldReloadAnswers) {
			if (bDirty && !InLoading) {
				if (MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo) == DialogResult.Yes) {
					using (SqlConnection ppConn = m_AO.GetOpenBrandPPConnection()) {
						if (SaveAnswer(ppConn)) {
							if (ShouldReloadAnswers) {
								ReloadAnswers(ppConn);
							}
						}
					}
				}
				else {
					bDirty = false;
				}
			}
		}

		/// <summary>
		/// With complex preferences, hides the combos and stretches the product-group control up to
		/// cboGC's top while keeping its bottom edge. For example, Y=200 with height 100 and cboGC
		/// at Y=150 gives height 200+100-150=150 at Y=150, so the bottom stays at 300. The height
		/// must be computed before the move because it reads the old Y.
		/// </summary>
		private void AdjustFormControls() {
			bool bSetGCP = bComplexGCP;

			// Only need to show Preferences/GC Preferences
			// if bComplexGCP is false
			cboGC.Visible = !bSetGCP;
			cboPref.Visible = !bSetGCP;
			lblGC.Visible = !bSetGCP;
			lblPref.Visible = !bSetGCP;

			if (bSetGCP) {
				ctlLinkedProductGroups.Size = new Size(ctlLinkedProductGroups.Size.Width, ctlLinkedProductGroups.Location.Y + ctlLinkedProductGroups.Size.Height - cboGC.Location.Y);
				ctlLinkedProductGroups.Location = new Point(ctlLinkedProductGroups.Location.X, cboGC.Location.Y);
			}
		}

		/// <summary>
		/// Closes only when no unsaved edits remain; a flag still set means the save was chosen but
		/// failed.
		/// </summary>
		private void butClose_Click(object sender, System.EventArgs e) {
			CheckDirty(false);
			if (bDirty) {
				return;
			}
			this.DialogResult = DialogResult.OK;
		}

		private void butClear_Click(object sender, System.EventArgs e) {
			CheckDirty(false);
			if (bDirty) {
				return;
			}
			// Clearing the selection runs the selection handler, which resets the fields.
			lstAnswers.SelectedIndex = -1;
			bAddNew = true;
			RestoreDefaults();
		}

		private void butDelete_Click(object sender, System.EventArgs e) {
			// After a delete, reloads the list and selects the first remaining answer, if there is
			// one.
			if (DeleteAnswer()) {
				using (SqlConnection ppConn = m_AO.GetOpenBrandPPConnection()) {
					LoadAnswers(ppConn);
				}
				bDirty = false;
				if (lstAnswers.Items.Count > 0) {
					lstAnswers.SelectedIndex = 0;
				}
				lstAnswers.Focus();
				bDirty = false;
			
			}
			
		}

		/// <summary>
		/// Reloads after a successful save so that names and the cached rows match the database.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e) {
			using (SqlConnection ppConn = m_AO.GetOpenBrandPPConnection()) {
				if (SaveAnswer(ppConn)) {
					ReloadAnswers(ppConn);
					bDirty = false;
				}
			}
		}

		/// <summary>
		/// Refills the fields for the newly selected answer. If a requested save fails, the handler
		/// returns and leaves the fields as they are.
		/// </summary>
		private void lstAnswers_SelectedIndexChanged(object sender, System.EventArgs e) {
			CheckDirty(false);
			if (bDirty && !InLoading) {
				return;
			}
			if (lstAnswers.SelectedItem != null) {
				bAddNew = false;
				butSave.Enabled = true;
				MullAnswer answer = (MullAnswer)lstAnswers.SelectedItem;
				currentAnswer = answer;

				string filter = "AnswerID = " + answer.AnswerID.ToString();
				// Looks up the full row in the cached DataSet by the item's ID.
				DataRow[] rows = dsAnswers.Tables[0].Select(filter);
				if (rows.Length > 0) {
					txtName.Text = (string)rows[0]["DisplayName"];
					txtSVal.Text = Convert.ToString(rows[0]["StringValue"]);
					txtFVal.Text = Convert.ToString(rows[0]["FloatValue"]);
					txtOrder.Text = Convert.ToString(rows[0]["AnswerOrder"]);
					// The bit is read as 0 or 1 and used directly as the combo index.
					drpVisible.SelectedIndex = Convert.ToInt32(rows[0]["Visible"]);
					if (!rows[0].IsNull("helpimage")) {
						textImage.Text = (string)rows[0]["HelpImage"];
					}
					else {
						textImage.Text = "";
					}
					if (!rows[0].IsNull("HelpDescription")) {
						textDescription.Text = (string)rows[0]["HelpDescription"];
					}
					else {
						textDescription.Text = "";
					}
					if (!rows[0].IsNull("BackendName")) {
						txtBackendName.Text = Convert.ToString(rows[0]["BackendName"]);
					}
					else {
						txtBackendName.Text = "";
					}
					if (!bComplexGCP) {
						cboGC.SelectedIndex = Convert.ToInt32(rows[0]["IncludeInGC"]);
						cboPref.SelectedIndex = Convert.ToInt32(rows[0]["IncludeInPref"]);
					}
					ctlLinkedProductGroups.Clear();
					// Reloads the product-group links for the selected answer.
					ctlLinkedProductGroups.Initialize(m_AO, TormeVex.ProductGroups.LinkedObjectsForProductGroups.MullAnswers, answer.AnswerID, TormeVex.ProductGroups.ProductGroupTypes.All);
				}
				else {
					// There is no cached row for this item, so saving is disabled.
					butSave.Enabled = false;

				}
			}
			else {
				RestoreDefaults();
			}
			// Filling the fields raised MakeDirty, so the flag is reset afterwards.
			bDirty = false;
		}

		/// <summary>
		/// Validation.ValidateTxtName reports bad input by throwing. Cancelling keeps the focus in
		/// the box, selects its text and shows the exception message. The other three validators
		/// follow the same pattern.
		/// </summary>
		private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e) {
			try {
				Validation.ValidateTxtName(txtName.Text);
			} catch (Exception ex) {
				e.Cancel = true;
				txtName.Select(0, txtName.Text.Length);
				this.errorProvider.SetError(txtName, ex.Message);
			}	
		}

		private void txtName_Validated(object sender, System.EventArgs e) {
			// Clears the error once the text passes validation.
			this.errorProvider.SetError(txtName, "");
			// a new answer needs its own product group links
			if (lstAnswers.SelectedItem == null && currentAnswer.AnswerID != -1) {
				currentAnswer = new MullAnswer();
				currentAnswer.AnswerID = -1;
				ctlLinkedProductGroups.Clear();
				ctlLinkedProductGroups.Initialize(m_AO, TormeVex.ProductGroups.LinkedObjectsForProductGroups.MullAnswers, currentAnswer.AnswerID, TormeVex.ProductGroups.ProductGroupTypes.All);
			}
		}

		private void txtSVal_Validating(object sender, System.ComponentModel.CancelEventArgs e) {
			try {
				Validation.ValidateTxtSVal(txtSVal.Text);
			} catch (Exception ex) {
				e.Cancel = true;
				txtSVal.Select(0, txtSVal.Text.Length);
				this.errorProvider.SetError(txtSVal, ex.Message);
			}		
		}

		private void txtSVal_Validated(object sender, System.EventArgs e) {
			this.errorProvider.SetError(txtSVal, "");		
		}

		private void txtFVal_Validating(object sender, System.ComponentModel.CancelEventArgs e) {
			try {
				Validation.ValidateTxtFVal(txtFVal.Text);
			} catch (Exception ex) {
				e.Cancel = true;
				txtFVal.Select(0, txtFVal.Text.Length);
				this.errorProvider.SetError(txtFVal, ex.Message);
			}		
		}

		private void txtFVal_Validated(object sender, System.EventArgs e) {
			this.errorProvider.SetError(txtFVal, "");		
		}

		private void txtOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e) {
			try {
				Validation.ValidateTxtOrder(txtOrder.Text);
			} catch (Exception ex) {
				e.Cancel = true;
				txtOrder.Select(0, txtOrder.Text.Length);
				this.errorProvider.SetError(txtOrder, ex.Message);
			}		
		}

		private void txtOrder_Validated(object sender, System.EventArgs e) {
			this.errorProvider.SetError(txtOrder, "");		
		}

		/// <summary>
		/// Shared change handler for every text box and combo on the form.
		/// </summary>
		private void MakeDirty(object sender, System.EventArgs e) {
			if (!this.InLoading) {
				this.bDirty = true;
			}
		}

		/// <summary>
		/// Lets edits inside the product-group control mark the form dirty, with the same rule
		/// about InLoading.
		/// </summary>
		private void ctlLinkedProductGroups_DirtyControl() {
			if (!this.InLoading) {
				this.bDirty = true;
			}
		}
	}
}
