/*
 * A Windows Forms progress dialog that a worker thread drives through Invoke. It shows the current
 * file, the status, two progress bars, the time left and the transfer rate. InitializeThread
 * records the worker thread under a lock on the form, and the same lock guards the Canceled and
 * UICreated flags that both threads read. The Load handler sets UICreated once the window exists.
 * Each progress bar counts update calls and moves one step every nSmallStep calls. The final
 * result is OK or Abort from CloseFormByDelegateOnly, or Cancel from the Cancel button or any
 * other close, and StatusResult reports it.
 */
using System;
using System.Drawing;
using System.Threading;
using System.ComponentModel;
using System.Windows.Forms;


namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Progress dialog driven from another thread. Methods ending in ByDelegateOnly touch controls,
	/// so call them on the UI thread through Invoke with the matching delegate type declared here.
	/// </summary>
	public class AutoloaderStatus : System.Windows.Forms.Form, ZALDETIA.AutoloaderLib.IAutoloaderThread
	{


		private System.Windows.Forms.Label lblTotalFile;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.GroupBox gbxDetails;
		private System.Windows.Forms.Label lblSingleFile;
		private System.Windows.Forms.Panel pnlPardigmPlus;
		private System.Windows.Forms.PictureBox picSpinIcon;
		private System.Windows.Forms.Panel pnlProgress;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.Panel pnlZALDETIA;
		private System.Windows.Forms.Label lblProgressHdr;
		private System.Windows.Forms.Label lblProgress;
		private System.Windows.Forms.PictureBox picParadigmPlus;
        private System.Windows.Forms.ProgressBar pbrSingleFile;
        private System.Windows.Forms.ProgressBar pbrTotalFile;
        private System.Windows.Forms.Label lblPct;
        private System.Windows.Forms.Label lblPctCompleted;
        private System.Windows.Forms.Label lblTransferRate;
        private System.Windows.Forms.Label lblEstTimeLeft;
        private System.Windows.Forms.Label lblTimeLeft;
        
		private System.ComponentModel.IContainer components;
        /// <summary>
        /// Counts calls since the overall bar last stepped, running from 1 up to
        /// m_nCounterTotalFile; setup and each step reset it to 1.
        /// </summary>
        private int m_nCurrentTotalFile;
		private int m_nCurrentSingleFile;
        /// <summary>
        /// Calls needed per step of the overall bar, taken from nSmallStep. Before setup both
        /// counters are 0, and 0 &lt; 0 is false, so every update call steps.
        /// </summary>
        private int m_nCounterTotalFile;
        private int m_nCounterSingleFile;
        private System.Windows.Forms.Label lblFileTypeHdr;
        private System.Windows.Forms.Label lblStatusHdr;
        private System.Windows.Forms.Label lblFileNameHdr;
        private System.Windows.Forms.Label lblFileName;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblFileType;
		private string m_sImageDirectory;
		private string[] m_arParameters;
        /// <summary>
        /// Kept apart from Form.DialogResult so StatusResult can report it. It stays None until
        /// success, failure, Cancel or a close picks a value.
        /// </summary>
        private DialogResult m_dlgResult;
		
		/// <summary>
		/// Read and written only through the locked Canceled property, since both the UI thread and
		/// the worker touch it.
		/// </summary>
		private bool m_bCanceling = false;
		private bool m_bUICreated = false;
		private Thread m_oThread;

		public AutoloaderStatus()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_oThread = null;
			m_arParameters = null;
			m_sImageDirectory = "";
			m_dlgResult = DialogResult.None;
			m_nCurrentTotalFile = 0;
            m_nCurrentSingleFile = 0;
            m_nCounterTotalFile = 0;
            m_nCounterSingleFile = 0;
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(AutoloaderStatus));
            this.pbrSingleFile = new System.Windows.Forms.ProgressBar();
            this.lblTotalFile = new System.Windows.Forms.Label();
            this.pbrTotalFile = new System.Windows.Forms.ProgressBar();
            this.pnlPardigmPlus = new System.Windows.Forms.Panel();
            this.picParadigmPlus = new System.Windows.Forms.PictureBox();
            this.pnlZALDETIA = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.gbxDetails = new System.Windows.Forms.GroupBox();
            this.lblFileName = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.lblFileType = new System.Windows.Forms.Label();
            this.lblFileNameHdr = new System.Windows.Forms.Label();
            this.lblStatusHdr = new System.Windows.Forms.Label();
            this.lblFileTypeHdr = new System.Windows.Forms.Label();
            this.picSpinIcon = new System.Windows.Forms.PictureBox();
            this.pnlProgress = new System.Windows.Forms.Panel();
            this.lblProgressHdr = new System.Windows.Forms.Label();
            this.lblProgress = new System.Windows.Forms.Label();
            this.lblSingleFile = new System.Windows.Forms.Label();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.lblPct = new System.Windows.Forms.Label();
            this.lblEstTimeLeft = new System.Windows.Forms.Label();
            this.lblPctCompleted = new System.Windows.Forms.Label();
            this.lblTimeLeft = new System.Windows.Forms.Label();
            this.lblTransferRate = new System.Windows.Forms.Label();
            this.pnlPardigmPlus.SuspendLayout();
            this.gbxDetails.SuspendLayout();
            this.pnlProgress.SuspendLayout();
            this.SuspendLayout();
            // 
            // pbrSingleFile
            // 
            this.pbrSingleFile.Location = new System.Drawing.Point(16, 104);
            this.pbrSingleFile.Name = "pbrSingleFile";
            this.pbrSingleFile.Size = new System.Drawing.Size(384, 16);
            this.pbrSingleFile.TabIndex = 0;
            // 
            // lblTotalFile
            // 
            this.lblTotalFile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblTotalFile.Location = new System.Drawing.Point(232, 288);
            this.lblTotalFile.Name = "lblTotalFile";
            this.lblTotalFile.Size = new System.Drawing.Size(104, 16);
            this.lblTotalFile.TabIndex = 2;
            this.lblTotalFile.Text = "Overall Progress : ";
            // 
            // pbrTotalFile
            // 
            this.pbrTotalFile.Location = new System.Drawing.Point(232, 336);
            this.pbrTotalFile.Name = "pbrTotalFile";
            this.pbrTotalFile.Size = new System.Drawing.Size(416, 24);
            this.pbrTotalFile.TabIndex = 3;
            // 
            // pnlPardigmPlus
            // 
            this.pnlPardigmPlus.BackColor = System.Drawing.SystemColors.HighlightText;
            this.pnlPardigmPlus.Controls.Add(this.picParadigmPlus);
            this.pnlPardigmPlus.Location = new System.Drawing.Point(0, 0);
            this.pnlPardigmPlus.Name = "pnlPardigmPlus";
            this.pnlPardigmPlus.Size = new System.Drawing.Size(216, 128);
            this.pnlPardigmPlus.TabIndex = 4;
            // 
            // picParadigmPlus
            // 
            this.picParadigmPlus.Image = ((System.Drawing.Image)(resources.GetObject("picParadigmPlus.Image")));
            this.picParadigmPlus.Location = new System.Drawing.Point(8, 8);
            this.picParadigmPlus.Name = "picParadigmPlus";
            this.picParadigmPlus.Size = new System.Drawing.Size(200, 112);
            this.picParadigmPlus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picParadigmPlus.TabIndex = 10;
            this.picParadigmPlus.TabStop = false;
            // 
            // pnlZALDETIA
            // 
            this.pnlZALDETIA.BackColor = System.Drawing.Color.Chartreuse;
            this.pnlZALDETIA.Location = new System.Drawing.Point(0, 128);
            this.pnlZALDETIA.Name = "pnlZALDETIA";
            this.pnlZALDETIA.Size = new System.Drawing.Size(216, 248);
            this.pnlZALDETIA.TabIndex = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(552, 384);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(88, 24);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // gbxDetails
            // 
            this.gbxDetails.Controls.Add(this.lblFileName);
            this.gbxDetails.Controls.Add(this.lblStatus);
            this.gbxDetails.Controls.Add(this.lblFileType);
            this.gbxDetails.Controls.Add(this.lblFileNameHdr);
            this.gbxDetails.Controls.Add(this.lblStatusHdr);
            this.gbxDetails.Controls.Add(this.lblFileTypeHdr);
            this.gbxDetails.Controls.Add(this.pbrSingleFile);
            this.gbxDetails.Location = new System.Drawing.Point(232, 144);
            this.gbxDetails.Name = "gbxDetails";
            this.gbxDetails.Size = new System.Drawing.Size(416, 128);
            this.gbxDetails.TabIndex = 6;
            this.gbxDetails.TabStop = false;
            this.gbxDetails.Text = "Details";
            // 
            // lblFileName
            // 
            this.lblFileName.Location = new System.Drawing.Point(88, 72);
            this.lblFileName.Name = "lblFileName";
            this.lblFileName.Size = new System.Drawing.Size(304, 24);
            this.lblFileName.TabIndex = 5;
            // 
            // lblStatus
            // 
            this.lblStatus.Location = new System.Drawing.Point(88, 48);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(304, 16);
            this.lblStatus.TabIndex = 4;
            // 
            // lblFileType
            // 
            this.lblFileType.Location = new System.Drawing.Point(88, 24);
            this.lblFileType.Name = "lblFileType";
            this.lblFileType.Size = new System.Drawing.Size(304, 16);
            this.lblFileType.TabIndex = 3;
            // 
            // lblFileNameHdr
            // 
            this.lblFileNameHdr.Location = new System.Drawing.Point(8, 72);
            this.lblFileNameHdr.Name = "lblFileNameHdr";
            this.lblFileNameHdr.Size = new System.Drawing.Size(72, 16);
            this.lblFileNameHdr.TabIndex = 2;
            this.lblFileNameHdr.Text = "File name :";
            // 
            // lblStatusHdr
            // 
            this.lblStatusHdr.Location = new System.Drawing.Point(8, 48);
            this.lblStatusHdr.Name = "lblStatusHdr";
            this.lblStatusHdr.Size = new System.Drawing.Size(72, 16);
            this.lblStatusHdr.TabIndex = 1;
            this.lblStatusHdr.Text = "Status :";
            // 
            // lblFileTypeHdr
            // 
            this.lblFileTypeHdr.Location = new System.Drawing.Point(8, 24);
            this.lblFileTypeHdr.Name = "lblFileTypeHdr";
            this.lblFileTypeHdr.Size = new System.Drawing.Size(72, 16);
            this.lblFileTypeHdr.TabIndex = 0;
            this.lblFileTypeHdr.Text = "Downloading ";
            // 
            // picSpinIcon
            // 
            this.picSpinIcon.Location = new System.Drawing.Point(240, 88);
            this.picSpinIcon.Name = "picSpinIcon";
            this.picSpinIcon.Size = new System.Drawing.Size(64, 48);
            this.picSpinIcon.TabIndex = 7;
            this.picSpinIcon.TabStop = false;
            // 
            // pnlProgress
            // 
            this.pnlProgress.BackColor = System.Drawing.Color.White;
            this.pnlProgress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnlProgress.Controls.Add(this.lblProgressHdr);
            this.pnlProgress.Controls.Add(this.lblProgress);
            this.pnlProgress.Location = new System.Drawing.Point(216, 0);
            this.pnlProgress.Name = "pnlProgress";
            this.pnlProgress.Size = new System.Drawing.Size(440, 80);
            this.pnlProgress.TabIndex = 8;
            // 
            // lblProgressHdr
            // 
            this.lblProgressHdr.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblProgressHdr.Location = new System.Drawing.Point(16, 8);
            this.lblProgressHdr.Name = "lblProgressHdr";
            this.lblProgressHdr.Size = new System.Drawing.Size(104, 32);
            this.lblProgressHdr.TabIndex = 0;
            this.lblProgressHdr.Text = "Progress";
            // 
            // lblProgress
            // 
            this.lblProgress.Location = new System.Drawing.Point(32, 48);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.Size = new System.Drawing.Size(408, 23);
            this.lblProgress.TabIndex = 1;
            this.lblProgress.Text = "Please wait while Autoloader updates ";
            // 
            // lblSingleFile
            // 
            this.lblSingleFile.Location = new System.Drawing.Point(320, 96);
            this.lblSingleFile.Name = "lblSingleFile";
            this.lblSingleFile.Size = new System.Drawing.Size(112, 16);
            this.lblSingleFile.TabIndex = 9;
            this.lblSingleFile.Text = "Progress Single File";
            // 
            // imageList1
            // 
            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // lblPct
            // 
            this.lblPct.Location = new System.Drawing.Point(368, 288);
            this.lblPct.Name = "lblPct";
            this.lblPct.Size = new System.Drawing.Size(72, 16);
            this.lblPct.TabIndex = 10;
            this.lblPct.Text = "% Completed";
            // 
            // lblEstTimeLeft
            // 
            this.lblEstTimeLeft.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblEstTimeLeft.Location = new System.Drawing.Point(232, 312);
            this.lblEstTimeLeft.Name = "lblEstTimeLeft";
            this.lblEstTimeLeft.Size = new System.Drawing.Size(152, 16);
            this.lblEstTimeLeft.TabIndex = 11;
            this.lblEstTimeLeft.Text = "Download Time Remaining :";
            // 
            // lblPctCompleted
            // 
            this.lblPctCompleted.Location = new System.Drawing.Point(344, 288);
            this.lblPctCompleted.Name = "lblPctCompleted";
            this.lblPctCompleted.Size = new System.Drawing.Size(24, 16);
            this.lblPctCompleted.TabIndex = 12;
            this.lblPctCompleted.Text = "0";
            // 
            // lblTimeLeft
            // 
            this.lblTimeLeft.Location = new System.Drawing.Point(392, 312);
            this.lblTimeLeft.Name = "lblTimeLeft";
            this.lblTimeLeft.Size = new System.Drawing.Size(96, 16);
            this.lblTimeLeft.TabIndex = 13;
            this.lblTimeLeft.Text = "0 sec";
            // 
            // lblTransferRate
            // 
            this.lblTransferRate.Location = new System.Drawing.Point(488, 312);
            this.lblTransferRate.Name = "lblTransferRate";
            this.lblTransferRate.Size = new System.Drawing.Size(96, 16);
            this.lblTransferRate.TabIndex = 14;
            this.lblTransferRate.Text = "( 0 Kb/sec )";
            // 
            // AutoloaderStatus
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(658, 423);
            this.Controls.Add(this.lblTransferRate);
            this.Controls.Add(this.lblTimeLeft);
            this.Controls.Add(this.lblPctCompleted);
            this.Controls.Add(this.lblEstTimeLeft);
            this.Controls.Add(this.lblPct);
            this.Controls.Add(this.lblSingleFile);
            this.Controls.Add(this.pnlProgress);
            this.Controls.Add(this.picSpinIcon);
            this.Controls.Add(this.gbxDetails);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.pnlPardigmPlus);
            this.Controls.Add(this.pbrTotalFile);
            this.Controls.Add(this.lblTotalFile);
            this.Controls.Add(this.pnlZALDETIA);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "AutoloaderStatus";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "AutoLoader";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.AutoloaderStatus_Closing);
            this.Load += new System.EventHandler(this.AutoloaderStatus_Load);
            this.pnlPardigmPlus.ResumeLayout(false);
            this.gbxDetails.ResumeLayout(false);
            this.pnlProgress.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion


        #region IAutoloaderThread implementation

        public void InitializeThread()
		{
			// The same lock on this also guards UICreated and Canceled, so they can be read and
			// written from more than one thread.
			lock (this) 
			{
				m_oThread = Thread.CurrentThread; 
			}

		}


		public void AbortThread()
		{
			; // cannot abort this thread because we may create a deadlock
		}


		/// <summary>
		/// Becomes true only in the Load handler, so a worker can check it before calling Invoke,
		/// which needs the window handle to exist.
		/// </summary>
		public bool UICreated
		{
			get
			{
				lock (this) 
				{
					return m_bUICreated;
				}
				
			}
			set
			{
				lock (this) 
				{
					m_bUICreated = value;
				}
				
			}
		}


		/// <summary>
		/// Set to true by the Cancel button. Closing the window by other means leaves it false.
		/// </summary>
		public bool Canceled
		{
			get
			{
				lock (this) 
				{
					return m_bCanceling;
				}
				
			}
			set
			{
				lock (this) 
				{
					m_bCanceling = value;
				}
				
			}
		}


		/// <summary>
		/// Signatures for Invoke calls to the one-string setters, such as SetStatus, SetFileName or
		/// SetApplicationName.
		/// </summary>
		public delegate void UpdateControlDelegateString(string value);

		public delegate void UpdateControlDelegateInt(int value);

		/// <summary>
		/// Matches CloseFormByDelegateOnly.
		/// </summary>
		public delegate void UpdateControlDelegateBool(bool value);


        /// <summary>
        /// Setting DialogResult on a modal form closes it. Success gives OK, anything else gives
        /// Abort.
        /// </summary>
        public void CloseFormByDelegateOnly(bool bDownloadSuccess)
        {
            if (bDownloadSuccess)
                m_dlgResult = DialogResult.OK;
            else
                m_dlgResult = DialogResult.Abort;

            // m_dlgResult is set first, so the Closing handler finds a result other than None and
            // keeps OK or Abort instead of turning it into Cancel.
            this.DialogResult = m_dlgResult;

        }


        public delegate void NoParameterDelegate();

        public delegate object NoParameterDelegateReturnsObject();

        public delegate void SetupSingleProgressBarDelegate(int nMin, int nMax, int nStep);
        /// <summary>
        /// The bar itself moves by 1, but only once every nSmallStep calls. With nSmallStep 4,
        /// calls 1 to 3 only count and call 4 steps the bar. A value of 1 or less steps on every
        /// call.
        /// </summary>
        public void SetupProgressBarByDelegateOnly(int nMin, int nMax, int nSmallStep)
        {
            m_nCurrentSingleFile = 1;
            m_nCounterSingleFile = nSmallStep;
            // The bar's own step is fixed at 1, and nSmallStep sets only how many calls each step
            // takes. For example, with range 0 to 100 and nSmallStep 4, the bar fills after about
            // 400 update calls.
            SetupProgressBar(this.pbrSingleFile, nMin, nMax, 1);
        }


        public delegate void SetupTotalProgressBarDelegate(int nMin, int nMax, int nStep);
        /// <summary>
        /// Mirrors SetupProgressBarByDelegateOnly for the overall bar. It has its own pair of
        /// counters, so the two bars count independently.
        /// </summary>
        public void SetupTotalProgressBarByDelegateOnly(int nMin, int nMax, int nSmallStep)
        {
            m_nCurrentTotalFile = 1;
            m_nCounterTotalFile = nSmallStep;
            SetupProgressBar(this.pbrTotalFile, nMin, nMax, 1);
        }


        public delegate void UpdateSingleProgressBarDelegate();
        public void UpdateProgressBarByDelegateOnly()
        {            
            // PerformStep stops at Maximum, so extra calls after the bar is full change nothing on
            // screen.
            if (m_nCurrentSingleFile < m_nCounterSingleFile)
                m_nCurrentSingleFile++;
            else
            {
                IncrementProgressBar(this.pbrSingleFile);
                m_nCurrentSingleFile = 1;
            }
        }

        /// <summary>
        /// This changes Step for good, so later calls to the parameterless overload move by nStep
        /// instead of 1. It does not touch the call counter.
        /// </summary>
        public void UpdateProgressBarByDelegateOnly(int nStep)
        {
            this.pbrSingleFile.Step = nStep;
            // The setup methods set Step back to 1.
            IncrementProgressBar(this.pbrSingleFile);
        }


        public delegate void UpdateTotalProgressBarDelegate();
        /// <summary>
        /// Same counting as the single-file bar: one step every nSmallStep calls.
        /// </summary>
        public void UpdateTotalProgressBarByDelegateOnly()
        {
            if (m_nCurrentTotalFile < m_nCounterTotalFile)
                m_nCurrentTotalFile++;
            else
            {
                IncrementProgressBar(this.pbrTotalFile);
                m_nCurrentTotalFile = 1;
            }
        }


        /// <summary>
        /// This property is now deprecated. 
        /// This is here for backwards compatibility only.
        /// </summary>
        public int MaxProgressBarValue
        {
            // Fixed value that does not follow the Maximum passed to the setup methods.
            get { return 40; }
        }

        /// <summary>
        /// This property is now deprecated. 
        /// This is here for backwards compatibility only.
        /// </summary>
        public int MaxTotalProgressBarValue
        {
            // Fixed number that does not follow the Maximum passed to
            // SetupTotalProgressBarByDelegateOnly.
            get { return 20; }
        }

        /// <summary>
        /// This method is now deprecated. 
        /// This is here for backwards compatibility only.
        /// </summary>
        public int GetCurrentProcessBarValue()
        {
            // Reads the control directly, so it belongs on the UI thread like the setters.
            // NoParameterDelegateReturnsObject fits the object-returning total-bar variant.
            return this.pbrSingleFile.Value;
        }

        /// <summary>
        /// This method is now deprecated. 
        /// This is here for backwards compatibility only.
        /// </summary>
        public object GetCurrentTotalProgressBarValue()
        {
            // Returns the int boxed as object.
            return this.pbrTotalFile.Value;
        }

		
		/// <summary>
		/// These label setters touch controls, so a worker calls them through Invoke with
		/// UpdateControlDelegateString.
		/// </summary>
		public void SetFileType(string value)
		{
			this.lblFileType.Text = value;
		}


		public void SetFileName(string value)
		{
			this.lblFileName.Text = value;
		}


		public void SetStatus(string value)
		{
			this.lblStatus.Text = value;
		}


		public string[] ExtraParameters
		{
		get {
				return m_arParameters;
			}
			set {
				m_arParameters = value;
			}

		}

		//update text on the label
		public void SetApplicationName(string value)
		{
			// Appends to the current text, so each call adds another name after the earlier ones.
			this.lblProgress.Text += (value + "...");
		}

		
		//load picture dynamically
		public void SetApplicationLogo(string value)
		{
			// If ImageDirectory was never set, this becomes "\" plus the name, which is the root
			// of the current drive. A missing file leaves the current image unchanged.
			string sImageFilename = m_sImageDirectory +"\\" + value;
			if (System.IO.File.Exists(sImageFilename))
			{
				this.picParadigmPlus.Image = Bitmap.FromFile(sImageFilename);
			}
		}


		//load icon dynamically
		public void SetApplicationIcon(string value)
		{
			string sIconFileName = m_sImageDirectory +"\\" + value;
			if (System.IO.File.Exists(sIconFileName))
			{
				// As with the logo, a missing file keeps the current icon.
				this.Icon = new Icon(sIconFileName);
			}
		
		}

		public string ImageDirectory
		{
         // Write-only. Set it before SetApplicationLogo or SetApplicationIcon, because each of
         // those reads it at the time of the call.
         set { m_sImageDirectory = value; }
		}


		/// <summary>
		/// None while the dialog runs. After it closes, this is OK or Abort from
		/// CloseFormByDelegateOnly, or Cancel from the button or any other close.
		/// </summary>
		public DialogResult StatusResult
		{
			get { return m_dlgResult; }
		}
#endregion // IAutoloaderThread Implementation
		

		private void SetupProgressBar(ProgressBar pbr, int nMin, int nMax, int nBigStep)
		{
			// Value is reset to the start of the new range once it is applied.
			pbr.Step = nBigStep;
			pbr.Minimum = nMin;
			pbr.Maximum = nMax;
			// Minimum and Maximum are set before Value so that Value falls inside the new range. A
			// Value outside Minimum..Maximum throws ArgumentOutOfRangeException.
			pbr.Value = nMin;
			// Repaints right away instead of waiting for the message loop, so progress shows even
			// while the UI thread stays busy.
			this.Update();
		}

		private void IncrementProgressBar(ProgressBar pbr)
		{
			pbr.PerformStep();
			this.Update();
		}


		public void SetEstTimeLeft(string value)
		{
			this.lblTimeLeft.Text = value;
		}

		public void SetTransferRate(string value)
		{
			// For example, "12" is shown as "( 12 KB/sec )".
			this.lblTransferRate.Text = "( " + value + " KB/sec )";
		}

		public void SetPercentCompleted(string value)
		{
			this.lblPctCompleted.Text = value;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Canceled is set before DialogResult so the worker can see the flag. Assigning
			// DialogResult then closes the modal form, and the Closing handler keeps Cancel.
			this.Canceled = true;
			m_dlgResult = DialogResult.Cancel;
			this.DialogResult = m_dlgResult;
		}
		
		private void AutoloaderStatus_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
            // A close without an earlier result counts as Cancel. OK and Abort set earlier are
            // kept.
            if (m_dlgResult == DialogResult.None)
                m_dlgResult = DialogResult.Cancel;

			// Writing the value back makes ShowDialog return the same result that StatusResult
			// reports.
			this.DialogResult = m_dlgResult;		
		}

		private void AutoloaderStatus_Load(object sender, System.EventArgs e)
		{
			// Load runs once the window exists. Until then UICreated stays false.
			UICreated = true;
		}




	}

}
