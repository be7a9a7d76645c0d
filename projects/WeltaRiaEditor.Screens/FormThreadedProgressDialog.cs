using System;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using System.Data.SqlClient;

namespace WeltaRiaEditor
{
	public partial class FormThreadedProgressDialog : Form
	{
		private bool m_bCancelled = false;
		private bool m_bFinished = false;

		public object Result { get; set; }
		public object Arguments { get; set; }
		public bool KeepVisibleWhenFinished { get; set; }
		private int CurrentProgress { get; set; }
		private int MaxProgress { get; set; }

		public FormThreadedProgressDialog(System.ComponentModel.DoWorkEventHandler DoWork, IWin32Window DialogOwner)
		{
			this.InitializeComponent();
			this.StartPosition = DialogOwner == null ? FormStartPosition.CenterScreen : FormStartPosition.CenterParent;
			backgroundWorker.DoWork += DoWork;
		}

		private void ThreadedProgressDialog_Load(object sender, EventArgs e)
		{
			// Arguments must be set before the form is shown, because loading starts the worker.
			this.backgroundWorker.RunWorkerAsync(this.Arguments);
			this.cmdCancelOrClose.Enabled = true;
		}

		private void m_oBackgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			this.progressBar.Value = e.ProgressPercentage;
		}

		private void backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			this.m_bFinished = true;
			// ProgrammaticCancel sets only m_bCancelled, so e.Cancelled alone would miss it. A
			// cancelled run never stores Result.
			if (e.Cancelled || this.m_bCancelled)
			{
				this.m_bCancelled = true;
				this.Close();
			}
			else if (e.Error != null)
			{
				this.DisplayMessageBox(e.Error.Message, false);
				this.Close();
			}
			else
			{
				this.Result = e.Result;

				if (this.KeepVisibleWhenFinished)
				{
					this.cmdCancelOrClose.Text = "Close";
				}
				else
				{
					this.Close();
				}
			}
		}

		/// <summary>
		/// Used to marshal the private two-argument overloads onto the UI thread.
		/// </summary>
		private delegate void delegatestringandboolparameters(string StringParam, bool BoolParam);

		private void cmdCancelOrClose_Click(object sender, EventArgs e)
		{
			// Before the work finishes, the button only requests cancellation. The DoWork handler
			// has to poll for it. Disabling the button stops repeated requests.
			if (this.m_bFinished)
			{
				this.Close();
			}
			else
			{
				this.m_bCancelled = true;
				cmdCancelOrClose.Enabled = false;
				backgroundWorker.CancelAsync();
			}
		}

		public void DataAdapter_RowUpdated(object sender, SqlRowUpdatedEventArgs e)
		{
			this.CurrentProgress++;
			// Runs on the worker thread for each row the adapter sends. The ProgressBar throws if
			// the value leaves its range. Example: 250 of 1000 rows gives 25.
			this.ReportProgress((100 * this.CurrentProgress) / this.MaxProgress);
			//If we cancel, exit the thread gracefully
			if (this.WasCancelled)
			{
				// Stops the rest of the current Update call. DoProgressBarForDataTableUpdate then
				// sends no further blocks.
				e.Status = UpdateStatus.SkipAllRemainingRows;
			}
		}

		public void ProgrammaticCancel(string Message)
		{
			this.m_bCancelled = true;
			if (!(string.IsNullOrEmpty(Message)))
			{
				this.DisplayMessageBox(Message, true);
			}
		}
		public void SetMessageLabel(string Message)
		{
			this.SetMessageLabel(Message, true);
		}

		public void ReportProgress(int Progress)
		{
			backgroundWorker.ReportProgress(Progress);
		}

		public bool WasCancelled
		{
			get
			{
				return this.m_bCancelled;
			}
		}

		public string ButtonText
		{
			set
			{
				this.cmdCancelOrClose.Text = value;
			}
		}
		public string TitleText
		{
			set
			{
				this.Text = value;
				this.ControlBox = !(string.IsNullOrEmpty(value));
			}
		}

		public void DoProgressBarForDataTableUpdate(DataTable DataTable, int ModifiedRowCount, SqlDataAdapter Adapter)
		{
			this.ReportProgress(0);
			Adapter.RowUpdated += new SqlRowUpdatedEventHandler(this.DataAdapter_RowUpdated);
			this.CurrentProgress = 0;
			this.MaxProgress = ModifiedRowCount;

			//We wrap this entire loop in a try/finally so that we can turn off the event handler
			//This event is for the progress bar
			try
			{
				//Create the DataRow array ahead of time.
				//Basically, create the largest chunk (or an array whose size is the whole dataset, if it's small)
				int iRowBlockArraySize = 1000;
				// Example: 2500 changed rows are sent as blocks of 1000, 1000 and 500. The last
				// block gets its own smaller array.
				if (ModifiedRowCount <= iRowBlockArraySize)
				{
					iRowBlockArraySize = ModifiedRowCount;
				}
				DataRow[] oRowBlockArray = new DataRow[iRowBlockArraySize];

				int iRowBlockArrayIndex = 0;
				int iModifiedRowCounter = 0;
				//This counter counts only the rows we're updating.  We can get to the remainder of the last chunk
				//by using ModifiedRowCount - iModifiedRowCounter
				//iRowBlockArrayIndex is the current index in the current row block.  We use it to know when this row block is full

				//for each Row in DataTable
				foreach (DataRow Row in DataTable.Rows)
				{
					if (this.WasCancelled)
					{
						break;
					}
					//If this row has a state we're going to deal with, add it to the array
					if (Row.RowState == DataRowState.Modified ||
						Row.RowState == DataRowState.Added ||
						Row.RowState == DataRowState.Deleted)
					{
						//If we're about to put the first row in the final block, replace the array with a smaller last one.
						//In other words, when the iModifiedRowCounter is at the index of the first row of the final block....
						//and the size of the final block is smaller than our block size...
						if (iRowBlockArrayIndex == 0 &&
							ModifiedRowCount - iModifiedRowCounter < iRowBlockArraySize)
						{
							//throw the old block away
							oRowBlockArray = null;
							//get the size of the last block
							iRowBlockArraySize = ModifiedRowCount - iModifiedRowCounter;
							//allocate the new array
							oRowBlockArray = new DataRow[iRowBlockArraySize];
						}

						//save the row in the array
						oRowBlockArray[iRowBlockArrayIndex++] = Row;
						iModifiedRowCounter++;
					}
					//If the array is full...
					if (iRowBlockArrayIndex == oRowBlockArray.Length)
					{
						//Run the updates on the chunk of rows
						Adapter.Update(oRowBlockArray);
						//Reset the array index to 0
						iRowBlockArrayIndex = 0;
					}
				}
			}
			finally
			{
				// A new delegate for the same method and target still removes the earlier handler.
				Adapter.RowUpdated -= new SqlRowUpdatedEventHandler(this.DataAdapter_RowUpdated);
				this.CurrentProgress = 0;
				this.MaxProgress = 0;
			}
			this.ReportProgress(100);
		}

		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams CP = base.CreateParams;
				// Read when the window handle is created. While a title is set, the system menu
				// style is cleared.
				if (!(string.IsNullOrEmpty(this.Text)))
				{
					const uint WS_SYSMENU = 0x80000;
					CP.Style &= ~((int)WS_SYSMENU);
				}
				return CP;
			}
		}

		private void DisplayMessageBox(string Message, bool InBackground)
		{
			if (InBackground)
			{
				//If we're in another thread, call this function on the UI thread.
				this.Invoke(new delegatestringandboolparameters(this.DisplayMessageBox), new object[] {Message, false});
			}
			else
			{
				MessageBox.Show(Message);
			}
		}
		private void SetMessageLabel(string Message, bool InBackground)
		{
			if (InBackground)
			{
				//If we're in another thread, call this function on the UI thread.
				this.Invoke(new delegatestringandboolparameters(this.SetMessageLabel), new object[] {Message, false});
			}
			else
			{
				this.lblMessage.Text = Message;
			}
		}
    }
}
