/*
 * Hosts the grille wizard as a modal dialog, with a question panel and a drawing panel split
 * inside one panel and the Previous, Next, Cancel and Align buttons in another. Every button click
 * becomes a WizardAction raised through OnButtonClick, so the owner decides what each step does.
 * Update(Step) loads a step into the question control and selects that step's window in the
 * drawing. When the question control reports an edited property, the drawing is redrawn.
 * Initialize must be called with the window group before the first Update, because the drawing
 * control reads from that group.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;


namespace WeltaRia.Grille
{
	/// <summary>
	/// Summary description for GrilleForm.
	/// </summary>
	public class GrilleForm : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "BrabeRen.chm";
		private const string HELP_FILE_TOPIC = @"BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";

		private System.Windows.Forms.HelpProvider hpHelpProvider;

		public delegate void OnButtonClickHandler(WizardAction action);

		public event OnButtonClickHandler OnButtonClick;

		private GrilleWizardDrawControl grilleWizardDrawControl1;
		private GrilleWizardQuestionControlA grilleWizardQuestionControlA1;
		private System.Windows.Forms.Button butNext;
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butPrev;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Button butAlign;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;


		public GrilleForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// The help provider is set up after InitializeComponent, so F1 or the title-bar help
			// button opens the given topic of the compiled help file for the whole form.
			hpHelpProvider = new HelpProvider(); 
			HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME; 
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC); 
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic); 
			hpHelpProvider.SetShowHelp(this, true); 

			// Answer edits reach this form only through this subscription; without it the drawing
			// would not follow changes made in the question grid.
			grilleWizardQuestionControlA1.PropertyChanged += new GrilleWizardQuestionControlA.OnPropertyChangeHandler(OnPropertyChange);
		}
		public void Initialize(ref AWindowGroup oWG)
		{
			grilleWizardDrawControl1.Initialize(ref oWG);
		}

		public Button NextButton
		{
			get{ return butNext;}
		}

		public Button PreviousButton
		{
			get{return butPrev;}
		}

		public Button AlignButton
		{
			get{return butAlign;}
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
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrilleForm));
			this.butNext = new System.Windows.Forms.Button();
			this.butCancel = new System.Windows.Forms.Button();
			this.butPrev = new System.Windows.Forms.Button();
			this.grilleWizardQuestionControlA1 = new WeltaRia.Grille.GrilleWizardQuestionControlA();
			this.panel1 = new System.Windows.Forms.Panel();
			this.butAlign = new System.Windows.Forms.Button();
			this.grilleWizardDrawControl1 = new WeltaRia.Grille.GrilleWizardDrawControl();
			this.panel2 = new System.Windows.Forms.Panel();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// butNext
			// 
			resources.ApplyResources(this.butNext, "butNext");
			this.butNext.Name = "butNext";
			this.butNext.Click += new System.EventHandler(this.butNext_Click);
			// 
			// butCancel
			// 
			resources.ApplyResources(this.butCancel, "butCancel");
			this.butCancel.Name = "butCancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// butPrev
			// 
			resources.ApplyResources(this.butPrev, "butPrev");
			this.butPrev.Name = "butPrev";
			this.butPrev.Click += new System.EventHandler(this.butPrev_Click);
			// 
			// grilleWizardQuestionControlA1
			// 
			resources.ApplyResources(this.grilleWizardQuestionControlA1, "grilleWizardQuestionControlA1");
			this.grilleWizardQuestionControlA1.Name = "grilleWizardQuestionControlA1";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.butAlign);
			this.panel1.Controls.Add(this.butNext);
			this.panel1.Controls.Add(this.butPrev);
			this.panel1.Controls.Add(this.butCancel);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// butAlign
			// 
			resources.ApplyResources(this.butAlign, "butAlign");
			this.butAlign.Name = "butAlign";
			this.butAlign.Click += new System.EventHandler(this.butAlign_Click);
			// 
			// grilleWizardDrawControl1
			// 
			resources.ApplyResources(this.grilleWizardDrawControl1, "grilleWizardDrawControl1");
			this.grilleWizardDrawControl1.Name = "grilleWizardDrawControl1";
			// 
			// panel2
			// 
			resources.ApplyResources(this.panel2, "panel2");
			this.panel2.Controls.Add(this.splitter1);
			this.panel2.Controls.Add(this.grilleWizardQuestionControlA1);
			this.panel2.Controls.Add(this.grilleWizardDrawControl1);
			this.panel2.Name = "panel2";
			// 
			// splitter1
			// 
			this.splitter1.Cursor = System.Windows.Forms.Cursors.HSplit;
			resources.ApplyResources(this.splitter1, "splitter1");
			this.splitter1.Name = "splitter1";
			this.splitter1.TabStop = false;
			// 
			// GrilleForm
			// 
			resources.ApplyResources(this, "$this");
			this.ControlBox = false;
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.panel1);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "GrilleForm";
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		private void OnPropertyChange()
		{
			grilleWizardDrawControl1.Update();
		}

		/// <summary>
		/// Questions are rebuilt before the drawing is redrawn, and the drawing highlights the
		/// image whose ID matches the step window's ID.
		/// </summary>
		public void Update(Step oS)
		{
			grilleWizardQuestionControlA1.Initialize(oS);
			grilleWizardQuestionControlA1.Update();
			grilleWizardDrawControl1.SetActiveImageItem(oS.window.ID);
			grilleWizardDrawControl1.Update();
		}

		private void butPrev_Click(object sender, System.EventArgs e)
		{
			OnButtonClick(WizardAction.Previous);
		}

		private void butNext_Click(object sender, System.EventArgs e)
		{
			OnButtonClick(WizardAction.Next);
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			OnButtonClick(WizardAction.Cancel);
		}

		private void butAlign_Click(object sender, System.EventArgs e)
		{
			this.OnButtonClick(WizardAction.Align);
		}

	}
}
