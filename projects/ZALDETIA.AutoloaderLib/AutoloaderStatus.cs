/*
 * Shows a fixed-size progress dialog for an update download, with setters that a driving component
 * calls to move two progress bars, fill status labels and close the window with a result. The
 * Setup methods configure the per-file and overall bars and reset a call counter, so the Update
 * methods step a bar only once every nSmallStep calls, and IncrementProgressBar stops at the bar's
 * maximum. On load, branding from the BrandingConfiguration and the image directory sets the icon,
 * side image and title text, the alternate header panel and Cancel button visibility are applied,
 * and UICreated is raised last. Cancelling, from the button or a file system event, sets Canceled
 * and exit code 6, raises the static then the instance event and closes with Cancel, while
 * CloseFormByDelegateOnly closes with OK or Abort instead.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Diagnostics;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Progress window shown while the Autoloader downloads updates.
	/// </summary>
	public partial class AutoloaderStatus : Form, IAutoloaderThread
	{
		/// <summary>
		/// Signature shared by both cancel events: no arguments and no return value.
		/// </summary>
		public delegate void OnCancelAutoloader();
		public event OnCancelAutoloader AutoloaderCanceled;
		/// <summary>
		/// Static, so a cancel on any instance raises it and subscribers need no reference to the
		/// form; it fires before the instance event AutoloaderCanceled.
		/// </summary>
		public static event OnCancelAutoloader CancelingAutoloader;

		/// <summary>
		/// 0x200 is the Win32 CS_NOCLOSE class style. It greys out Close on the window menu and
		/// disables the title-bar close button, so the user ends the download through Cancel.
		/// </summary>
		const int iNoClose = 0x200;
		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;
				// This assignment replaces the base class styles instead of adding to them.
				cp.ClassStyle = iNoClose;
				return cp;
			}
		}

		/// <summary>
		/// Both flags are read and written only through the locked Canceled and UICreated
		/// properties.
		/// </summary>
		bool m_bCanceling;
		bool m_bUICreated;
		private System.Windows.Forms.Label lblTotalFile;
        private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.GroupBox gbxDetails;
        private System.Windows.Forms.Label lblSingleFile;
        private System.Windows.Forms.Panel pnlPardigmPlus;
        private System.Windows.Forms.Panel pnlProgress;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Label lblProgressHdr;
        private System.Windows.Forms.Label lblProgress;
        private System.Windows.Forms.PictureBox picParadigmPlus;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblFileTypeHdr;
		private System.Windows.Forms.Label lblStatusHdr;
		private System.Windows.Forms.Label lblFileNameHdr;
		private System.Windows.Forms.Label lblFileName;
		private System.Windows.Forms.Label lblStatus;
		private System.Windows.Forms.Label lblFileType;
		private System.Windows.Forms.ProgressBar pbrSingleFile;
		private System.Windows.Forms.ProgressBar pbrTotalFile;
		private System.Windows.Forms.Label lblPct;
		private System.Windows.Forms.Label lblPctCompleted;
        private System.Windows.Forms.Label lblTransferRate;
		private System.Windows.Forms.Label lblEstTimeLeft;
        private System.Windows.Forms.Label lblTimeLeft;
		/// <summary>
		/// Call counters for throttled stepping: the Current fields count calls since the last
		/// step, starting at 1, and the Counter fields hold nSmallStep from setup. Both stay 0
		/// until setup, so before then every update call steps the bar.
		/// </summary>
		int m_nCurrentTotalFile;
		int m_nCurrentSingleFile;
		int m_nCounterTotalFile;
		int m_nCounterSingleFile;
		/// <summary>
		/// Folder in which branding file names are looked up; the ImageDirectory setter can replace
		/// the constructor value before the form loads.
		/// </summary>
		string m_sImageDirectory;
		string[] m_arParameters;
		/// <summary>
		/// None until a close path sets it; the Closing handler turns a remaining None into Cancel.
		/// </summary>
		DialogResult m_dlgResult;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Panel pnlBaseCamp;
        private System.Windows.Forms.Label lblBCHeader;
        private System.Windows.Forms.PictureBox picFENMEROIcon;
        private LinkLabel lblBCSubtext;
        /// <summary>
        /// When true, Load swaps the progress header for the promotional panel; false by default.
        /// </summary>
        bool m_bShowBaseCampLink;

        BrandingConfiguration m_oBrandingConfiguration;
        /// <summary>
        /// True unless the three-argument constructor or ShowCancelButton turns it off; it is
        /// applied to the button only in Load.
        /// </summary>
        private bool m_bShowCancelButton = true;

		/// <summary>
		/// The branding configuration is only stored here and is dereferenced in UpdateBranding
		/// during Load, so it must be non-null by then.
		/// </summary>
		public AutoloaderStatus(BrandingConfiguration brandingConfiguration, string imageDirectory)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            m_oBrandingConfiguration = brandingConfiguration;
			m_arParameters = null;
			m_sImageDirectory = imageDirectory;
			m_dlgResult = DialogResult.None;
			m_nCurrentTotalFile = 0;
			m_nCurrentSingleFile = 0;
			m_nCounterTotalFile = 0;
			m_nCounterSingleFile = 0;

            m_bShowBaseCampLink = false;
            picFENMEROIcon.Cursor = Cursors.Hand;
		}

        public AutoloaderStatus(BrandingConfiguration brandingConfiguration, string imageDirectory, bool showCancelButton)
            : this(brandingConfiguration, imageDirectory)
        {
            m_bShowCancelButton = showCancelButton;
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

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AutoloaderStatus));
			this.pbrSingleFile = new System.Windows.Forms.ProgressBar();
			this.lblTotalFile = new System.Windows.Forms.Label();
			this.pbrTotalFile = new System.Windows.Forms.ProgressBar();
			this.pnlPardigmPlus = new System.Windows.Forms.Panel();
			this.picParadigmPlus = new System.Windows.Forms.PictureBox();
			this.btnCancel = new System.Windows.Forms.Button();
			this.gbxDetails = new System.Windows.Forms.GroupBox();
			this.lblFileName = new System.Windows.Forms.Label();
			this.lblStatus = new System.Windows.Forms.Label();
			this.lblFileType = new System.Windows.Forms.Label();
			this.lblFileNameHdr = new System.Windows.Forms.Label();
			this.lblStatusHdr = new System.Windows.Forms.Label();
			this.lblFileTypeHdr = new System.Windows.Forms.Label();
            this.picFENMEROIcon = new System.Windows.Forms.PictureBox();
            this.pnlProgress = new System.Windows.Forms.Panel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblProgressHdr = new System.Windows.Forms.Label();
            this.lblProgress = new System.Windows.Forms.Label();
            this.lblSingleFile = new System.Windows.Forms.Label();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.lblPct = new System.Windows.Forms.Label();
            this.lblEstTimeLeft = new System.Windows.Forms.Label();
            this.lblPctCompleted = new System.Windows.Forms.Label();
            this.lblTimeLeft = new System.Windows.Forms.Label();
            this.lblTransferRate = new System.Windows.Forms.Label();
            this.pnlBaseCamp = new System.Windows.Forms.Panel();
            this.lblBCSubtext = new System.Windows.Forms.LinkLabel();
            this.lblBCHeader = new System.Windows.Forms.Label();
            this.pnlPardigmPlus.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picParadigmPlus)).BeginInit();
            this.gbxDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picFENMEROIcon)).BeginInit();
            this.pnlProgress.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.pnlBaseCamp.SuspendLayout();
            this.SuspendLayout();
            // 
            // pbrSingleFile
            // 
            this.pbrSingleFile.Location = new System.Drawing.Point(16, 116);
            this.pbrSingleFile.Name = "pbrSingleFile";
            this.pbrSingleFile.Size = new System.Drawing.Size(384, 16);
            this.pbrSingleFile.TabIndex = 0;
            // 
            // lblTotalFile
            // 
            this.lblTotalFile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblTotalFile.Location = new System.Drawing.Point(222, 272);
            this.lblTotalFile.Name = "lblTotalFile";
            this.lblTotalFile.Size = new System.Drawing.Size(104, 16);
            this.lblTotalFile.TabIndex = 2;
            this.lblTotalFile.Text = "Overall Progress : ";
            // 
            // pbrTotalFile
            // 
            this.pbrTotalFile.Location = new System.Drawing.Point(222, 320);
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
            this.pnlPardigmPlus.Size = new System.Drawing.Size(216, 384);
            this.pnlPardigmPlus.TabIndex = 4;
            // 
            // picParadigmPlus
            // 
            this.picParadigmPlus.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picParadigmPlus.Image = ((System.Drawing.Image)(resources.GetObject("picParadigmPlus.Image")));
            this.picParadigmPlus.Location = new System.Drawing.Point(0, 0);
            this.picParadigmPlus.Name = "picParadigmPlus";
            this.picParadigmPlus.Size = new System.Drawing.Size(216, 384);
            this.picParadigmPlus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picParadigmPlus.TabIndex = 10;
            this.picParadigmPlus.TabStop = false;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(550, 352);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(88, 24);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "&Cancel";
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
            this.gbxDetails.Location = new System.Drawing.Point(222, 119);
            this.gbxDetails.Name = "gbxDetails";
            this.gbxDetails.Size = new System.Drawing.Size(416, 143);
            this.gbxDetails.TabIndex = 6;
            this.gbxDetails.TabStop = false;
            this.gbxDetails.Text = "Details";
            // 
            // lblFileName
            // 
            this.lblFileName.Location = new System.Drawing.Point(88, 84);
            this.lblFileName.Name = "lblFileName";
            this.lblFileName.Size = new System.Drawing.Size(304, 24);
            this.lblFileName.TabIndex = 5;
            // 
            // lblStatus
            // 
            this.lblStatus.Location = new System.Drawing.Point(88, 54);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(304, 24);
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
            this.lblFileNameHdr.Location = new System.Drawing.Point(8, 84);
            this.lblFileNameHdr.Name = "lblFileNameHdr";
            this.lblFileNameHdr.Size = new System.Drawing.Size(72, 16);
            this.lblFileNameHdr.TabIndex = 2;
            this.lblFileNameHdr.Text = "Filename :";
            // 
            // lblStatusHdr
            // 
            this.lblStatusHdr.Location = new System.Drawing.Point(8, 54);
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
            // picFENMEROIcon
            // 
            this.picFENMEROIcon.BackColor = System.Drawing.Color.White;
            this.picFENMEROIcon.Cursor = System.Windows.Forms.Cursors.Hand;
            this.picFENMEROIcon.Image = ((System.Drawing.Image)(resources.GetObject("picFENMEROIcon.Image")));
            this.picFENMEROIcon.Location = new System.Drawing.Point(289, 44);
            this.picFENMEROIcon.Name = "picFENMEROIcon";
            this.picFENMEROIcon.Size = new System.Drawing.Size(133, 63);
            this.picFENMEROIcon.TabIndex = 16;
            this.picFENMEROIcon.TabStop = false;
            this.picFENMEROIcon.Click += new System.EventHandler(this.pnlBaseCamp_Click);
            // 
            // pnlProgress
            // 
            this.pnlProgress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlProgress.BackColor = System.Drawing.Color.White;
            this.pnlProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlProgress.Controls.Add(this.pictureBox1);
            this.pnlProgress.Controls.Add(this.lblProgressHdr);
            this.pnlProgress.Controls.Add(this.lblProgress);
            this.pnlProgress.Location = new System.Drawing.Point(216, 0);
            this.pnlProgress.Name = "pnlProgress";
            this.pnlProgress.Size = new System.Drawing.Size(431, 80);
            this.pnlProgress.TabIndex = 8;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
            this.pictureBox1.Location = new System.Drawing.Point(288, 8);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(133, 63);
            this.pictureBox1.TabIndex = 15;
            this.pictureBox1.TabStop = false;
            this.pictureBox1.Click += new System.EventHandler(this.Logo_Click);
            // 
            // lblProgressHdr
            // 
            this.lblProgressHdr.AutoSize = true;
            this.lblProgressHdr.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblProgressHdr.Location = new System.Drawing.Point(16, 8);
            this.lblProgressHdr.Name = "lblProgressHdr";
            this.lblProgressHdr.Size = new System.Drawing.Size(106, 25);
            this.lblProgressHdr.TabIndex = 0;
            this.lblProgressHdr.Text = "Progress";
            // 
            // lblProgress
            // 
            this.lblProgress.Location = new System.Drawing.Point(21, 42);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.Size = new System.Drawing.Size(261, 29);
            this.lblProgress.TabIndex = 1;
            this.lblProgress.Text = "Please wait while Autoloader updates ";
            // 
            // lblSingleFile
            // 
            this.lblSingleFile.Location = new System.Drawing.Point(310, 91);
            this.lblSingleFile.Name = "lblSingleFile";
            this.lblSingleFile.Size = new System.Drawing.Size(112, 16);
            this.lblSingleFile.TabIndex = 9;
            this.lblSingleFile.Text = "Progress Single File";
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // lblPct
            // 
            this.lblPct.Location = new System.Drawing.Point(358, 272);
            this.lblPct.Name = "lblPct";
            this.lblPct.Size = new System.Drawing.Size(72, 16);
            this.lblPct.TabIndex = 10;
            this.lblPct.Text = "% Completed";
            // 
            // lblEstTimeLeft
            // 
            this.lblEstTimeLeft.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblEstTimeLeft.Location = new System.Drawing.Point(222, 296);
            this.lblEstTimeLeft.Name = "lblEstTimeLeft";
            this.lblEstTimeLeft.Size = new System.Drawing.Size(152, 16);
            this.lblEstTimeLeft.TabIndex = 11;
            this.lblEstTimeLeft.Text = "Download Time Remaining :";
            // 
            // lblPctCompleted
            // 
            this.lblPctCompleted.Location = new System.Drawing.Point(334, 272);
            this.lblPctCompleted.Name = "lblPctCompleted";
            this.lblPctCompleted.Size = new System.Drawing.Size(24, 16);
            this.lblPctCompleted.TabIndex = 12;
            this.lblPctCompleted.Text = "0";
            // 
            // lblTimeLeft
            // 
            this.lblTimeLeft.Location = new System.Drawing.Point(382, 296);
            this.lblTimeLeft.Name = "lblTimeLeft";
            this.lblTimeLeft.Size = new System.Drawing.Size(96, 16);
            this.lblTimeLeft.TabIndex = 13;
            this.lblTimeLeft.Text = "0 sec";
            // 
            // lblTransferRate
            // 
            this.lblTransferRate.Location = new System.Drawing.Point(478, 296);
            this.lblTransferRate.Name = "lblTransferRate";
            this.lblTransferRate.Size = new System.Drawing.Size(144, 21);
            this.lblTransferRate.TabIndex = 14;
            this.lblTransferRate.Text = "( 0 Kb/sec )";
            // 
            // pnlBaseCamp
            // 
            this.pnlBaseCamp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlBaseCamp.BackColor = System.Drawing.Color.White;
            this.pnlBaseCamp.Controls.Add(this.lblBCSubtext);
            this.pnlBaseCamp.Controls.Add(this.lblBCHeader);
            this.pnlBaseCamp.Controls.Add(this.picFENMEROIcon);
            this.pnlBaseCamp.Location = new System.Drawing.Point(216, 0);
            this.pnlBaseCamp.Name = "pnlBaseCamp";
            this.pnlBaseCamp.Size = new System.Drawing.Size(431, 113);
            this.pnlBaseCamp.TabIndex = 15;
            this.pnlBaseCamp.Visible = false;
            // 
            // lblBCSubtext
            // 
            this.lblBCSubtext.AutoSize = true;
            this.lblBCSubtext.Location = new System.Drawing.Point(19, 34);
            this.lblBCSubtext.Name = "lblBCSubtext";
            this.lblBCSubtext.Size = new System.Drawing.Size(298, 13);
            this.lblBCSubtext.TabIndex = 17;
            this.lblBCSubtext.TabStop = true;
            this.lblBCSubtext.Text = "Click to download Base Camp, a free tool that saves you time.";
            this.lblBCSubtext.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lblBCSubtext_LinkClicked);
            // 
            // lblBCHeader
            // 
            this.lblBCHeader.AutoSize = true;
            this.lblBCHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBCHeader.Location = new System.Drawing.Point(17, 4);
            this.lblBCHeader.Name = "lblBCHeader";
            this.lblBCHeader.Size = new System.Drawing.Size(313, 25);
            this.lblBCHeader.TabIndex = 16;
            this.lblBCHeader.Text = "Tired of waiting for updates?";
            // 
            // AutoloaderStatus
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(644, 380);
            this.Controls.Add(this.pnlProgress);
            this.Controls.Add(this.gbxDetails);
            this.Controls.Add(this.lblTransferRate);
            this.Controls.Add(this.lblTimeLeft);
            this.Controls.Add(this.lblPctCompleted);
            this.Controls.Add(this.lblEstTimeLeft);
            this.Controls.Add(this.lblPct);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.pnlPardigmPlus);
            this.Controls.Add(this.pbrTotalFile);
            this.Controls.Add(this.lblTotalFile);
            this.Controls.Add(this.lblSingleFile);
            this.Controls.Add(this.pnlBaseCamp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "AutoloaderStatus";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "AutoLoader";
            this.Load += new System.EventHandler(this.AutoloaderStatus_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.AutoloaderStatus_Closing);
            this.pnlPardigmPlus.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picParadigmPlus)).EndInit();
            this.gbxDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picFENMEROIcon)).EndInit();
            this.pnlProgress.ResumeLayout(false);
            this.pnlProgress.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.pnlBaseCamp.ResumeLayout(false);
            this.pnlBaseCamp.PerformLayout();
            this.ResumeLayout(false);

		}
		#region public event

		/// <summary>
		/// Signature matches FileSystemEventHandler, so it can be attached to a FileSystemWatcher
		/// event; the event arguments are ignored and the full cancel path runs.
		/// </summary>
		public void CancelAutoloader(object source, FileSystemEventArgs e)
		{
			CancelAutoloader();
		}

		#endregion

		#region IAutoloaderThread Members

		public void InitializeThread()
		{
		}

		public void AbortThread()
		{
		}

		public bool UICreated
		{
			get
			{
				// These flags are read and written from more than one thread, so access is locked
				// on the form.
				lock(this)
				{
					return m_bUICreated;
				}
			}
			set
			{
				lock(this)
				{
					m_bUICreated = value;
				}
			}
		
		}

		public bool Canceled
		{
			get
			{
				lock(this)
				{
					return m_bCanceling;
				}
			}
			set
			{
				lock(this)
				{
					m_bCanceling = value;
				}
			}
		}

		/// <summary>
		/// True maps to OK and false to Abort; the result is stored before the form's DialogResult
		/// is set, so StatusResult already holds it.
		/// </summary>
		public void CloseFormByDelegateOnly(bool bDownloadSuccess)
		{
			if(bDownloadSuccess == true)
			{
				m_dlgResult = DialogResult.OK;
			}
			else
			{
				m_dlgResult = DialogResult.Abort;
			}
			// Assigning DialogResult closes a modally shown form. StatusResult keeps OK or Abort
			// for the caller.
			DialogResult = m_dlgResult;
		}

		/// <summary>
		/// With nMin 0, nMax 40 and nSmallStep 2, the bar is emptied and every second update call
		/// advances it by 1.
		/// </summary>
		public void SetupProgressBarByDelegateOnly(int nMin, int nMax, int nSmallStep)
		{
			m_nCurrentSingleFile = 1;
			m_nCounterSingleFile = nSmallStep;
			// The bar's own step is always 1. The slowdown comes from the call counter, not from a
			// larger Step.
			SetupProgressBar(pbrSingleFile, nMin, nMax, 1);
		}
		public void SetupTotalProgressBarByDelegateOnly(int nMin, int nMax, int nSmallStep)
		{
			m_nCurrentTotalFile = 1;
			m_nCounterTotalFile = nSmallStep;
			SetupProgressBar(pbrTotalFile, nMin, nMax, 1);
		}

		/// <summary>
		/// Steps the bar only once every nSmallStep calls. With nSmallStep 3, calls 1 and 2 only
		/// count and call 3 steps the bar and resets the count to 1. With nSmallStep 0 or 1, every
		/// call steps.
		/// </summary>
		public void UpdateProgressBarByDelegateOnly()
		{
			if(m_nCurrentSingleFile < m_nCounterSingleFile)
			{
				m_nCurrentSingleFile++;
			}
			else
			{	
				IncrementProgressBar(pbrSingleFile);
				m_nCurrentSingleFile = 1;
			}
		}
        public void UpdateProgressBarByDelegateOnly(int nStep)
        {
            // Step keeps this value afterwards, so later parameterless calls also advance by nStep
            // instead of 1.
            pbrSingleFile.Step = nStep;
            IncrementProgressBar(pbrSingleFile);
        }

		public void UpdateTotalProgressBarByDelegateOnly()
		{
			if(m_nCurrentTotalFile < m_nCounterTotalFile)
			{
				m_nCurrentTotalFile++;
			}
			else
			{
				IncrementProgressBar(pbrTotalFile);
				m_nCurrentTotalFile = 1;
			}
		}

		/// <summary>
		/// Fixed constants that do not read the bars; setup may give a bar a different Maximum.
		/// </summary>
		public int MaxProgressBarValue
		{
			get
			{
                return 40;
			}
		}

		public int MaxTotalProgressBarValue
		{
			get
			{
                return 20;
			}
		}

		/// <summary>
		/// Reads the control directly, without the lock used by the flag properties.
		/// </summary>
		public int GetCurrentProcessBarValue()
		{
			return pbrSingleFile.Value;
		}
		/// <summary>
		/// Returns the int value boxed as object, matching NoParameterDelegateReturnsObject.
		/// </summary>
		public object GetCurrentTotalProgressBarValue()
		{
			return pbrTotalFile.Value;
		}

		/// <summary>
		/// These label setters write the text as given; only SetTransferRate adds text of its own.
		/// </summary>
		public void SetFileType(string value)
		{
			lblFileType.Text = value;
		}

		public void SetFileName(string value)
		{
			lblFileName.Text = value;
		}

		public void SetStatus(string value)
		{
			lblStatus.Text = value;
		}

		public void SetEstTimeLeft(string value)
		{
			lblTimeLeft.Text = value;
		}

		public void SetTransferRate(string value)
		{
			// Callers pass the bare number; the brackets and units are added here.
			lblTransferRate.Text = "( " + value + " KB/sec )";
		}

		public void SetPercentCompleted(string value)
		{
			lblPctCompleted.Text = value;
		}

		/// <summary>
		/// Stored and returned as given; nothing in this form reads it.
		/// </summary>
		public string[] ExtraParameters
		{
			get
			{
				return m_arParameters;

			}
			set
			{
				m_arParameters = value;
			}
		}

		public void SetApplicationName(string value)
		{
            // Appends to the designer text, which ends in a space. Each call adds the name again.
            lblProgress.Text += value + "...";
		}

        public void SetApplicationLogo(string value)
		{
			
			// A missing file leaves the built-in image in place. Image.FromFile keeps the file
			// locked while the image is in use.
			string sFullPath = m_sImageDirectory + "\\" + value;
			if(File.Exists(sFullPath))
			{
                picParadigmPlus.Image = Image.FromFile(AutoloaderLib.ToLocalPath(sFullPath));
			}
		}

        /// <summary>
        /// Like SetApplicationLogo, a missing file keeps the current icon; here the built path is
        /// passed on without ToLocalPath.
        /// </summary>
        public void SetApplicationIcon(string value)
        {
            string sFullPath = m_sImageDirectory + "\\" + value;
            if (File.Exists(sFullPath))
            {
                Icon = new Icon(sFullPath);
            }
        }

        public void SetFenmeroLogoVisibility(bool visible)
        {
            this.pictureBox1.Visible = visible;
        }

        public void DisableCancelButton()
        {
            btnCancel.Enabled = false;
        }

        public void EnableCancelButton()
        {
            btnCancel.Enabled = true;
        }

		/// <summary>
		/// Write-only; changing it after Load does not reapply branding, because the path is only
		/// read when the Set methods run.
		/// </summary>
		public string ImageDirectory
		{
			set
			{
				m_sImageDirectory = value;
			}
		}

		/// <summary>
		/// Returns the stored result, so the caller can read it after the window has closed.
		/// </summary>
		public DialogResult StatusResult
		{
			get
			{
				return m_dlgResult;
			}
		}

        /// <summary>
        /// 0 until CancelAutoloader sets 6 or UpdateExitCode writes a value; the last write wins.
        /// </summary>
        public int ExitCode { get; private set; }

        public bool ShowBaseCampLink
        {
            get { return m_bShowBaseCampLink; }
            set { m_bShowBaseCampLink = value;  }
        }

        public bool ShowCancelButton { get { return m_bShowCancelButton; } set { m_bShowCancelButton = value; } }

        /// <summary>
        /// Delegate types whose signatures match the public members, for example
        /// UpdateControlDelegateString for SetStatus and NoParameterDelegate for the parameterless
        /// update methods.
        /// </summary>
        public delegate void UpdateControlDelegateInt(int value);
        public delegate void UpdateControlDelegateString(string value);
        public delegate void UpdateControlDelegateBool(bool value);
        public delegate object NoParameterDelegateReturnsObject();
        public delegate void NoParameterDelegate();
        public delegate void SetupSingleProgressBarDelegate(int nMin, int nMax, int nStep);
        public delegate void SetupTotalProgressBarDelegate(int nMin, int nMax, int nStep);
        public delegate void UpdateSingleProgressBarDelegate();
        public delegate void UpdateTotalProgressBarDelegate();

        public void UpdateExitCode(int ExitCode)
        {
            this.ExitCode = ExitCode;
        }

		#endregion

		#region Private

		/// <summary>
		/// nBigStep becomes the bar's Step, so every later PerformStep adds it until
		/// UpdateProgressBarByDelegateOnly(int) changes it.
		/// </summary>
		private void SetupProgressBar(ProgressBar pbr, int nMin, int nMax, int nBigStep)
		{
			// Value is reset to the start of the new range once it is applied, so each new range
			// starts empty.
			pbr.Step = nBigStep;
			pbr.Minimum = nMin;
			pbr.Maximum = nMax;
			pbr.Value = nMin;
			// Forces an immediate repaint so progress shows even while the message loop is busy.
			Update();

		}

		/// <summary>
		/// PerformStep clamps at Maximum, so a step of 3 at value 39 of 40 ends at 40.
		/// </summary>
		private void IncrementProgressBar(ProgressBar pbr)
		{
			// Once the bar is full, further calls do nothing and skip the repaint.
			if(pbr.Value < pbr.Maximum)
			{
				pbr.PerformStep();
				Update();
			}

		}

		#endregion

		#region Event Handlers
		
		/// <summary>
		/// Runs the same path as a cancel raised from outside the form.
		/// </summary>
		private void btnCancel_Click(object sender, EventArgs e)
		{
		    CancelAutoloader();
		}

		/// <summary>
		/// Canceled is set before the events fire so handlers already see it. The static event
		/// reaches every instance's subscribers. Assigning DialogResult last closes the form when
		/// it is shown modally.
		/// </summary>
		public void CancelAutoloader()
		{
			Canceled = true;
			// 6 is the exit code reported after a cancel.
			ExitCode = 6;
			
			if(CancelingAutoloader != null)
			{
				CancelingAutoloader();
			}

			if(AutoloaderCanceled != null)
			{
				AutoloaderCanceled();
			}
			m_dlgResult = DialogResult.Cancel;
			DialogResult = m_dlgResult;
		}

        private void AutoloaderStatus_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// A close without a result set is recorded as Cancel. Only the result changes:
			// Canceled stays as it is and no cancel events are raised.
			if(m_dlgResult == DialogResult.None)
			{
				m_dlgResult = DialogResult.Cancel;
			}
			DialogResult = m_dlgResult;
		}

		private void AutoloaderStatus_Load(object sender, System.EventArgs e)
		{
            // Update company branding information on the activity window
            UpdateBranding();

            // Both panels sit at the same spot, so the Base Camp panel replaces the progress
            // header rather than adding to it.
            if(this.ShowBaseCampLink)
            {   // Hide common content and show Base Camp-specific content
                pnlProgress.Visible = false;
                pnlBaseCamp.Visible = true;
                // The label overlaps the Base Camp panel, so its background is matched to hide the
                // seam.
                lblSingleFile.BackColor = pnlBaseCamp.BackColor;
            }



            // Visibility is fixed here, so later ShowCancelButton changes have no effect, while
            // DisableCancelButton and EnableCancelButton still change whether the button can be
            // clicked.
            this.btnCancel.Visible = this.ShowCancelButton;
			// Set last, after branding and visibility are applied, so anything checking UICreated
			// sees a finished window.
			UICreated = true;
		}

        /// <summary>
        /// Update the activity window with company-specific branding configuration
        /// information, if that information is provided.
        /// </summary>
        private void UpdateBranding()
        {
            this.SetApplicationIcon(m_oBrandingConfiguration.ApplicationIcon);
            this.SetApplicationLogo(m_oBrandingConfiguration.ApplicationLogo);
            this.SetApplicationName(m_oBrandingConfiguration.ApplicationName);
            // The logo is shown unless the branding asks to hide it.
            this.SetFenmeroLogoVisibility(!m_oBrandingConfiguration.HideFenmeroLogo);
        }

        /// <summary>
        /// Each click starts a new thread that only launches the page, so the form's thread does
        /// not wait on Process.Start.
        /// </summary>
        private void Logo_Click(object sender, EventArgs e)
        {
            // Start up a seperate thread to open a Web browser at the Paradigm Online Web site
            Thread t = new Thread(new ParameterizedThreadStart(LaunchWebBrowser));
            t.Start("http://www.vendor.example");
        }

        /// <summary>
        /// Also wired to the icon inside the promotional panel.
        /// </summary>
        private void pnlBaseCamp_Click(object sender, EventArgs e)
        {
            // Start up a seperate thread to open a Web browser at the Base Camp Web page
            // from which it can be downloaded
            Thread t = new Thread(new ParameterizedThreadStart(LaunchWebBrowser));
            t.Start("http://www.vendor.example/BaseCampDownload.aspx");
        }

        /// <summary>
        /// Thread method for spawning a Web browser.
        /// </summary>
        /// <param name="oURL">The Web page to open the browser at</param>
        private void LaunchWebBrowser(object oURL)
        {
            string sURL = oURL as string;
            // A null, empty or non-string argument is ignored.
            if (false == string.IsNullOrEmpty(sURL))
            {
                Process.Start(sURL);
            }
        }
        #endregion

        /// <summary>
        /// Opens the same page as the promotional icon, launched the same way.
        /// </summary>
        private void lblBCSubtext_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Thread t = new Thread(new ParameterizedThreadStart(LaunchWebBrowser));
            t.Start("http://www.vendor.example/BaseCampDownload.aspx");
        }
    }
}
