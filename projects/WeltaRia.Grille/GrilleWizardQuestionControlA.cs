using System.Windows.Forms;
using ZALDETIA.Controls.PropControl;
using TormeVex;

namespace WeltaRia.Grille
{
	/// <summary>
	/// Summary description for GrilleWizardQuestionControlA.
	/// </summary>
	public class GrilleWizardQuestionControlA : System.Windows.Forms.UserControl
	{
		public delegate void OnPropertyChangeHandler();
		public event OnPropertyChangeHandler PropertyChanged;

		private Step m_oS;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private GrilleWizardQuestionControlB oGCB;


		/// <summary>
		/// Control B is created in code, so it never appears in the designer and is docked to fill
		/// in Update.
		/// </summary>
		public GrilleWizardQuestionControlA()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.oGCB = new GrilleWizardQuestionControlB();
			this.oGCB.PropertyChanged += new GrilleWizardQuestionControlB.OnPropertyChangeHandler(this.OnPropertyChanged);
			this.Controls.AddRange(new Control[]{this.oGCB});
		}

		/// <summary>
		/// Reapplying the current app and pattern to the window keeps its state in step with the
		/// selected pane before questions are shown.
		/// </summary>
		public void Initialize(Step oS)
		{
			m_oS = oS;

			if (this.m_oS.window.Grilleapp != null)
				this.m_oS.window.GrilleAppChange();

			if (this.m_oS.window.Grillepattern != null)
				this.m_oS.window.GrillePatternChange();
		}
		/// <summary>
		/// Control B is rebuilt for the stored step on every call, so Initialize must have run
		/// first.
		/// </summary>
		public void Update()
		{
			this.oGCB.Initialize(this.m_oS);
			this.oGCB.Update();
			this.oGCB.Dock = DockStyle.Fill;
			this.oGCB.Visible = true;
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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// GrilleWizardQuestionControlA
			// 
			this.Name = "GrilleWizardQuestionControlA";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Forwards B's change event without a null check; an unsubscribed event throws here.
		/// </summary>
		private void OnPropertyChanged()
		{
			PropertyChanged();
		}

	}
}
