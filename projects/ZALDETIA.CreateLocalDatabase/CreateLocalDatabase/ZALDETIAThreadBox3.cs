/*
 * A progress dialog that a worker thread drives through setters, each of which returns silently
 * once the form is disposed, re-runs itself on the UI thread through Invoke when called from
 * another thread, and otherwise updates a label or the list box and repaints. Initialize records
 * the calling thread, and any close of the form runs OnClosing, which aborts that thread if it is
 * still alive. The constructor flag chooses between a "Record n Of m" counter layout and one wide
 * status label that mirrors each message. SetWorkCompleted switches the buttons when the work
 * ends.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;

namespace ZALDETIA.CreateLocalDatabase {
    /// <summary>
    /// Summary description for ThreadBox.
    /// </summary>
    public class ZALDETIAThreadBox3 : System.Windows.Forms.Form, IASIProgressCallback3 {

        private System.Windows.Forms.Button btnCancel;
        /// <summary>
        /// Stays null until Initialize runs; while null, or once the thread has ended, closing the
        /// form aborts nothing.
        /// </summary>
        private Thread targetThread = null;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.ListBox listBox1;
        private System.Windows.Forms.Label lblCurrentRecord;
        private System.Windows.Forms.Label lblRecordCount;
        private System.Windows.Forms.Label lblRecord;
        private System.Windows.Forms.Label lblOf;
        /// <summary>
        /// Set before the first abort so that a second close does not abort again.
        /// </summary>
        private bool aborting = false;
        private System.Windows.Forms.Button btnRetry;
        private System.Windows.Forms.Label lblDatabase;
        private bool m_NewMethod = false;

        /// <summary>
        /// Cleared when closing starts, so a later Terminate does not call Close a second time.
        /// </summary>
        private bool requiresClose = true;

        public ZALDETIAThreadBox3(string sMessage, string sCaption, bool NewMethod) {

            this.m_NewMethod = NewMethod;

            InitializeComponent();
            this.Text = sCaption;
            using (Graphics objGraphic = this.CreateGraphics()) {
                // Widths are scaled from the 96 DPI design size; at 144 DPI the counter label gets
                // 48 * 1.5 = 72 pixels and the wide label 488 * 1.5 = 732.
                if (NewMethod == false) {
                    lblRecordCount.Visible = true;
                    lblOf.Visible = true;
                    lblCurrentRecord.Visible = true;
                    lblRecord.Width = Convert.ToInt32((float)48 * ((float)objGraphic.DpiY / 96.0F));
                }
                else {
                    // The counter labels are hidden here, so the widened record label takes the
                    // whole row and shows the latest SetText message.
                    lblRecordCount.Visible = false;
                    lblOf.Visible = false;
                    lblCurrentRecord.Visible = false;
                    lblRecord.Width = Convert.ToInt32((float)488 * ((float)objGraphic.DpiY / 96.0F));
                }
            }
        }

        protected override void OnClosing(System.ComponentModel.CancelEventArgs e) {
            this.requiresClose = false;
            // Shares the lock with SetTargetThread, so the target thread cannot be replaced while
            // the abort check runs.
            lock (this) {
                if (aborting == false)
                    AbortWork();
            }
            base.OnClosing(e);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.btnCancel = new System.Windows.Forms.Button();
            this.butOK = new System.Windows.Forms.Button();
            this.listBox1 = new System.Windows.Forms.ListBox();
            this.lblCurrentRecord = new System.Windows.Forms.Label();
            this.lblRecord = new System.Windows.Forms.Label();
            this.lblOf = new System.Windows.Forms.Label();
            this.lblRecordCount = new System.Windows.Forms.Label();
            this.btnRetry = new System.Windows.Forms.Button();
            this.lblDatabase = new System.Windows.Forms.Label();
            SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(461, 296);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 24);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "&Cancel";
            // 
            // butOK
            // 
            this.butOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.butOK.DialogResult = DialogResult.OK;
            this.butOK.Enabled = false;
            this.butOK.Location = new System.Drawing.Point(383, 296);
            this.butOK.Name = "butOK";
            this.butOK.Size = new System.Drawing.Size(72, 24);
            this.butOK.TabIndex = 7;
            this.butOK.Text = "&OK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // listBox1
            // 
            this.listBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.listBox1.HorizontalScrollbar = true;
            this.listBox1.Location = new System.Drawing.Point(12, 62);
            this.listBox1.Name = "listBox1";
            this.listBox1.Size = new System.Drawing.Size(524, 225);
            this.listBox1.TabIndex = 5;
            // 
            // lblCurrentRecord
            // 
            this.lblCurrentRecord.Location = new System.Drawing.Point(64, 34);
            this.lblCurrentRecord.Name = "lblCurrentRecord";
            this.lblCurrentRecord.Size = new System.Drawing.Size(64, 16);
            this.lblCurrentRecord.TabIndex = 1;
            this.lblCurrentRecord.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lblRecord
            // 
            this.lblRecord.Location = new System.Drawing.Point(12, 34);
            this.lblRecord.Name = "lblRecord";
            this.lblRecord.RightToLeft = RightToLeft.Yes;
            this.lblRecord.Size = new System.Drawing.Size(48, 16);
            this.lblRecord.TabIndex = 0;
            this.lblRecord.Text = "Record";
            this.lblRecord.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lblOf
            // 
            this.lblOf.Location = new System.Drawing.Point(132, 34);
            this.lblOf.Name = "lblOf";
            this.lblOf.Size = new System.Drawing.Size(27, 16);
            this.lblOf.TabIndex = 2;
            this.lblOf.Text = "Of";
            this.lblOf.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lblRecordCount
            // 
            this.lblRecordCount.Location = new System.Drawing.Point(163, 34);
            this.lblRecordCount.Name = "lblRecordCount";
            this.lblRecordCount.Size = new System.Drawing.Size(64, 16);
            this.lblRecordCount.TabIndex = 3;
            this.lblRecordCount.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // btnRetry
            // 
            this.btnRetry.Anchor = AnchorStyles.Bottom | AnchorStyles.Right; 
            this.btnRetry.DialogResult = DialogResult.Retry;
            this.btnRetry.Enabled = false;
            this.btnRetry.Location = new System.Drawing.Point(302, 296);
            this.btnRetry.Name = "btnRetry";
            this.btnRetry.Size = new System.Drawing.Size(75, 24);
            this.btnRetry.TabIndex = 6;
            this.btnRetry.Text = "&Retry Table";
            this.btnRetry.UseVisualStyleBackColor = true;
            // 
            // lblDatabase
            // 
            this.lblDatabase.Location = new System.Drawing.Point(12, 9);
            this.lblDatabase.Name = "lblDatabase";
            this.lblDatabase.Size = new System.Drawing.Size(524, 20);
            this.lblDatabase.TabIndex = 4;
            // 
            // ZALDETIAThreadBox3
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.FormBorderStyle = FormBorderStyle.SizableToolWindow;
            this.CancelButton = btnCancel;
            this.ClientSize = new System.Drawing.Size(548, 332);
            this.Controls.Add(this.lblDatabase);
            this.Controls.Add(this.btnRetry);
            this.Controls.Add(this.lblRecordCount);
            this.Controls.Add(this.lblOf);
            this.Controls.Add(this.lblRecord);
            this.Controls.Add(this.lblCurrentRecord);
            this.Controls.Add(this.listBox1);
            this.Controls.Add(this.butOK);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(556, 358);
            this.Name = "ZALDETIAThreadBox3";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "ASITBox";
            ResumeLayout(false);
        }

        /// <summary>
        /// Must be called on the worker thread before it reports progress, because closing the form
        /// aborts whichever thread made this call.
        /// </summary>
        public void Initialize() {
            Thread thisThread = Thread.CurrentThread;
            this.SetTargetThread(thisThread);
        }

        private delegate void SetRecordCountCallback(int count);
        public void SetRecordCount(int count) {
            if (this.IsDisposed == false) {
                if (this.lblRecordCount.InvokeRequired == true) {
                    SetRecordCountCallback d = new SetRecordCountCallback(this.SetRecordCount);
                    // Invoke blocks the worker until the UI thread has run the update.
                    this.Invoke(d, new object[] { count });
                }
                else {
                    lblRecordCount.Text = count.ToString();
                    this.Refresh();
                }
            }
        }

        private delegate void SetCurrentRecordNumberCallback(int number);
        public void SetCurrentRecordNumber(int number) {
            if (this.IsDisposed == false) {
                if (this.lblCurrentRecord.InvokeRequired == true) {
                    SetCurrentRecordNumberCallback d = new SetCurrentRecordNumberCallback(this.SetCurrentRecordNumber);
                    this.Invoke(d, new object[] { number });
                }
                else {
                    lblCurrentRecord.Text = number.ToString();
                    this.Refresh();
                }
            }
        }

        private delegate void SetTextCallback(string text);
        public void SetText(string text) {
            if (this.IsDisposed == false) {
                if (this.listBox1.InvokeRequired == true) {
                    SetTextCallback d = new SetTextCallback(this.SetText);
                    this.Invoke(d, new object[] { text });
                }
                else {
                    // Under the flag's layout the message also replaces the record label text,
                    // while the list box keeps the full history.
                    if (this.m_NewMethod == true) {
                        lblRecord.Text = text;
                    }
                    listBox1.Items.Add(text);
                    // Selecting the newest entry scrolls the list so that the latest message stays
                    // in view.
                    listBox1.SelectedIndex = listBox1.Items.Count - 1;
                    this.Refresh();
                }
            }
        }

        private delegate void SetWorkCompletedCallback(bool Completed, bool EnableRetry);
        public void SetWorkCompleted(bool Completed, bool EnableRetry) {
            if (this.IsDisposed == false) {
                if (this.butOK.InvokeRequired == true) {
                    SetWorkCompletedCallback d = new SetWorkCompletedCallback(this.SetWorkCompleted);
                    this.Invoke(d, new object[] { Completed, EnableRetry });
                }
                else {
                    // Completed work enables OK and disables Cancel. EnableRetry is applied on its
                    // own, so Retry can be offered together with either state.
                    this.butOK.Enabled = Completed;
                    this.btnCancel.Enabled = !Completed;
                    this.btnRetry.Enabled = EnableRetry;
                }
            }
        }

        private delegate void SetDatabaseCallback(string text);
        public void SetDatabaseName(string DatabaseText) {
            if (this.IsDisposed == false) {
                // Any control of the form answers InvokeRequired for the same UI thread, so
                // checking a different label still marshals this update correctly.
                if (this.lblCurrentRecord.InvokeRequired == true) {
                    SetDatabaseCallback d = new SetDatabaseCallback(this.SetDatabaseName);
                    this.Invoke(d, new object[] { DatabaseText });
                }
                else {
                    lblDatabase.Text = DatabaseText;
                    this.Refresh();
                }
            }
        }

        /// <summary>
        /// Main thread call this to terminate the progress box
        /// </summary>
        public void Terminate() {
            if (requiresClose == true) {
                Close();
            }
        }

        private void SetTargetThread(Thread target) {
            lock (this) {
                targetThread = target;
            }
        }

        /// <summary>
        /// Runs inside the lock taken by OnClosing; it is skipped when the target thread has
        /// already finished.
        /// </summary>
        private void AbortWork() {
            aborting = true;
            if (targetThread != null) {
                if (targetThread.IsAlive) {
                    targetThread.Abort();
                }
            }
        }

        private void butOK_Click(object sender, System.EventArgs e) {
            // Leads to Close and then OnClosing, which still aborts the worker if it has not yet
            // exited.
            this.Terminate();
        }
    }
}
