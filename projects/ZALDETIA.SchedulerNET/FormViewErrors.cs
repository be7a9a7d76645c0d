/*
 * Shows error rows from a DataTable in a list and opens a selected error in the ErrorHandler
 * dialog. Initialize stores the table and fills the list once. The Details button and a
 * double-click both go to ViewDetails. ViewDetails reads the selected row's message and its
 * zero-width stack column into a ViewErrorException, throws it and catches it at once. The caught
 * exception is handed to the dialog. The constructor sets up F1 help for the form as a topic page
 * in a .chm file.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for FormViewErrors.
	/// </summary>
    public class FormViewErrors : Form
    {
        #region Member Variables
        HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/The_Tools_Menu/Monitor_Complete_Queue_Form.htm";
        private DataTable m_dtErrors;
		private System.Windows.Forms.GroupBox grpErrors;
		private System.Windows.Forms.ListView lvErrors;
		private System.Windows.Forms.Button btnViewError;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ColumnHeader chErrorName;
		private System.Windows.Forms.ColumnHeader chErrorDate;
		private System.Windows.Forms.ColumnHeader chErrorMsg;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
        /// <summary>
        /// Designer width is 0, so this column is hidden but still holds the stack text that
        /// ViewDetails reads at sub-item index 3.
        /// </summary>
        private ColumnHeader chErrorStack;
        #endregion

		public FormViewErrors()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Must be called after construction for the list to show anything; each call appends rows
        /// without clearing, so a second call duplicates them.
        /// </summary>
        public void Initialize(DataTable dtErrors)
        {
            m_dtErrors = dtErrors;
            this.PopulateListView();
        }
			#region Event Handlers

		private void btnViewError_Click(object sender, System.EventArgs e)
		{
			ViewDetails();
		}

		private void lvErrors_DoubleClick(object sender, System.EventArgs e)
		{
			ViewDetails();
		}
		#endregion

		private void PopulateListView()
		{
			string strID;
			string strErrorName;
			string strErrorMsg;
			string stackTrace;
			DataRow row;

			// A null table or one with no rows leaves the list empty without error.
			if(this.m_dtErrors != null && this.m_dtErrors.Rows != null && this.m_dtErrors.Rows.Count > 0)
			{
				for(int nIndex = 0; nIndex < this.m_dtErrors.Rows.Count; nIndex++)
				{
					strID = "";
					strErrorName = "";
					strErrorMsg = "";
					stackTrace = "";

					row = this.m_dtErrors.Rows[nIndex];
					// Each column is optional: a missing column or a DBNull value leaves that
					// field as an empty string.
					if(m_dtErrors.Columns.Contains("ID") && row["ID"] != System.DBNull.Value)
					{
						strID = row["ID"].ToString();
					}

					if(m_dtErrors.Columns.Contains("ErrorDate") && row["ErrorDate"] != System.DBNull.Value)
					{
						strErrorName = row["ErrorDate"].ToString();
					}
                    if (m_dtErrors.Columns.Contains("ErrorStack") && row["ErrorStack"] != System.DBNull.Value)
                    {
                        stackTrace = row["ErrorStack"].ToString();
                    }

					if(m_dtErrors.Columns.Contains("ErrorMsg") && row["ErrorMsg"] != System.DBNull.Value)
					{
						strErrorMsg = row["ErrorMsg"].ToString();
					}

					// A row is shown only if ID, date and message are all non-empty; stack may be
					// empty. Example: ID 7 with a date but a DBNull ErrorMsg is skipped.
					if(strID.Length > 0 && strErrorName.Length > 0 && strErrorMsg.Length > 0)
					{
						// Sub-item order must match the column order, since ViewDetails reads
						// indices 2 and 3.
						ListViewItem lvi = new ListViewItem(new string[] {strID, strErrorName, strErrorMsg, stackTrace});
						this.lvErrors.Items.Add(lvi);
					}
				}
			}
		}

		private void ViewDetails()
		{
			ViewErrorException oViewException;
			ListViewItem lvi;
			string strErrorMsg;
			string stackTrace;

			try
			{
				if(this.lvErrors.SelectedItems != null && this.lvErrors.SelectedItems.Count > 0)
				{
					// MultiSelect is off, so index 0 is the only selected row.
					lvi = this.lvErrors.SelectedItems[0];

					strErrorMsg = lvi.SubItems[2].Text;
					stackTrace = lvi.SubItems[3].Text;
					oViewException = new ViewErrorException(strErrorMsg);
					// Replaces the exception's trace with the stored row text, which the
					// StackTrace override then returns.
					oViewException.SetStackTrace(stackTrace);

					// Thrown and caught in this same method, so only this type reaches the catch;
					// other exceptions pass up to the caller.
					throw(oViewException);
				}
				else
				{
					MessageBox.Show("Please select a row to display.", "View Details", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
			}
            catch (ViewErrorException oVEE)
            {
                ZALDETIA.Errorhandler.ErrorHandler oHandler = new ZALDETIA.Errorhandler.ErrorHandler(oVEE);
                oHandler.ShowDialog();
                // ShowDialog does not dispose the form when it closes, so it is disposed here.
                oHandler.Dispose();
            }
		}

        /// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing)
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormViewErrors));
            this.grpErrors = new System.Windows.Forms.GroupBox();
            this.lvErrors = new System.Windows.Forms.ListView();
            this.chErrorName = new System.Windows.Forms.ColumnHeader();
            this.chErrorDate = new System.Windows.Forms.ColumnHeader();
            this.chErrorMsg = new System.Windows.Forms.ColumnHeader();
            this.chErrorStack = new System.Windows.Forms.ColumnHeader();
            this.btnViewError = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.grpErrors.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpErrors
            // 
            this.grpErrors.Controls.Add(this.lvErrors);
            this.grpErrors.Location = new System.Drawing.Point(4, 8);
            this.grpErrors.Name = "grpErrors";
            this.grpErrors.Size = new System.Drawing.Size(716, 312);
            this.grpErrors.TabIndex = 0;
            this.grpErrors.TabStop = false;
            this.grpErrors.Text = "Errors";
            // 
            // lvErrors
            // 
            this.lvErrors.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chErrorName,
            this.chErrorDate,
            this.chErrorMsg,
            this.chErrorStack});
            this.lvErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvErrors.FullRowSelect = true;
            this.lvErrors.Location = new System.Drawing.Point(3, 16);
            this.lvErrors.MultiSelect = false;
            this.lvErrors.Name = "lvErrors";
            this.lvErrors.Size = new System.Drawing.Size(710, 293);
            this.lvErrors.TabIndex = 0;
            this.lvErrors.UseCompatibleStateImageBehavior = false;
            this.lvErrors.View = System.Windows.Forms.View.Details;
            this.lvErrors.DoubleClick += new System.EventHandler(this.lvErrors_DoubleClick);
            // 
            // chErrorName
            // 
            this.chErrorName.Text = "ID";
            this.chErrorName.Width = 80;
            // 
            // chErrorDate
            // 
            this.chErrorDate.Text = "Error Date";
            this.chErrorDate.Width = 80;
            // 
            // chErrorMsg
            // 
            this.chErrorMsg.Text = "Error Message";
            this.chErrorMsg.Width = 500;
            // 
            // chErrorStack
            // 
            this.chErrorStack.Text = "ErrorStack";
            this.chErrorStack.Width = 0;
            // 
            // btnViewError
            // 
            this.btnViewError.Location = new System.Drawing.Point(564, 324);
            this.btnViewError.Name = "btnViewError";
            this.btnViewError.Size = new System.Drawing.Size(75, 23);
            this.btnViewError.TabIndex = 1;
            this.btnViewError.Text = "&Details";
            this.btnViewError.UseVisualStyleBackColor = true;
            this.btnViewError.Click += new System.EventHandler(this.btnViewError_Click);
            // 
            // btnClose
            // 
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(644, 324);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 3;
            this.btnClose.Text = "&Close";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // FormViewErrors
            // 
            this.AcceptButton = this.btnViewError;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(725, 354);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnViewError);
            this.Controls.Add(this.grpErrors);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormViewErrors";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "View Errors";
            this.grpErrors.ResumeLayout(false);
            this.ResumeLayout(false);
		}
		#endregion
    }

	/// <summary>
	/// Exception whose reported StackTrace is a stored string that callers can set, not the runtime
	/// trace.
	/// </summary>
	public class ViewErrorException : System.ApplicationException
	{
		private string m_sStackTrace;

		public ViewErrorException() : base("Exception to be viewed from the ViewErrors form.")
		{
			// Before a throw the base trace is null, so the field starts null until SetStackTrace
			// is called.
			m_sStackTrace = base.StackTrace;
		}

		public ViewErrorException(string message) : base(message)
		{
			m_sStackTrace = base.StackTrace;
		}
	
		public ViewErrorException(string message, System.Exception inner) : base(message, inner)
		{
			m_sStackTrace = base.StackTrace;
		}

		/// <summary>
		/// Returns the stored string even after the exception is thrown, hiding the runtime trace.
		/// </summary>
		public override string StackTrace
		{
			get
			{
				return this.m_sStackTrace;
			}
		}

		public void SetStackTrace(string stack)
		{
			m_sStackTrace = stack;
		}
	}
}
