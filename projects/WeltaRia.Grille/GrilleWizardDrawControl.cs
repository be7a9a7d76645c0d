/*
 * Wraps a render control that shows the window group's prime containers for the grille wizard.
 * Initialize stores the window group and must come before Update. Update hands the group's current
 * prime containers to the renderer and redraws. SetActiveImageItem chooses which image the
 * renderer shows as selected.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace WeltaRia.Grille
{
	/// <summary>
	/// Summary description for GrilleWizardDrawControl.
	/// </summary>
	public class GrilleWizardDrawControl : System.Windows.Forms.UserControl
	{
		private ZALDETIA.Controls.RenderControl.RenderControl drawControl1;


		// oWG is kept so that it is accessible from within the class.
		private AWindowGroup oWG;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GrilleWizardDrawControl()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Set after InitializeComponent so it overrides the designer's false value, which
			// keeps hot selection off in the wizard.
			drawControl1.DisableHotSelect = true;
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

		public void SetActiveImageItem(Guid gID)
		{
			drawControl1.SelectedImageID = gID;
		}

		public void Initialize(ref AWindowGroup oWG)
		{
			this.oWG = oWG;
		}

		public void Update()
		{
			ArrayList oPrimes = oWG.GetPrimeContainers();
			// With no prime containers the renderer keeps whatever it drew last.
			if (oPrimes.Count > 0)
			{
				this.drawControl1.PrimeContainers = oPrimes;
				this.drawControl1.Redraw();
			}			
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrilleWizardDrawControl));
			this.drawControl1 = new ZALDETIA.Controls.RenderControl.RenderControl();
			this.SuspendLayout();
			// 
			// drawControl1
			// 
			this.drawControl1.AllowRotation = true;
			this.drawControl1.BackColor = System.Drawing.SystemColors.Control;
			this.drawControl1.BlackOnWhite = false;
			this.drawControl1.CloseTolerance = 0.1F;
			this.drawControl1.CopyPrimeContainers = true;
			this.drawControl1.DisableHotSelect = false;
			resources.ApplyResources(this.drawControl1, "drawControl1");
			this.drawControl1.DragDropTempFileName = "";
			this.drawControl1.EnableDragDrop = true;
			this.drawControl1.ExportDimensionLine = true;
			this.drawControl1.ExportDXFLayerInfo = false;
			this.drawControl1.ExportPolylineAsLineArcs = false;
			this.drawControl1.HideDimensions = false;
			this.drawControl1.HideTextPrimes = false;
			this.drawControl1.HotColor = System.Drawing.Color.Red;
			this.drawControl1.HotLayerSelectable = false;
			this.drawControl1.MultiSelect = false;
			this.drawControl1.Name = "drawControl1";
			this.drawControl1.NotHotOpacity = ((System.Byte)(255));
			this.drawControl1.OffsetX = 0;
			this.drawControl1.OffsetY = 0;
			this.drawControl1.PCasLayer = false;
			this.drawControl1.PrimeContainers = null;
			this.drawControl1.RemoveLeadingSpace = false;
			this.drawControl1.SelectedImageID = new System.Guid("00000000-0000-0000-0000-000000000000");
			this.drawControl1.ShowCursorPosition = false;
			this.drawControl1.UseVectorDrawLib = false;
			this.drawControl1.WireOnly = false;
			this.drawControl1.ZeroStartPoint = true;
			this.drawControl1.Zoom = 1;
			// 
			// GrilleWizardDrawControl
			// 
			this.Controls.Add(this.drawControl1);
			this.Name = "GrilleWizardDrawControl";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);

		}
		#endregion
	}
}
