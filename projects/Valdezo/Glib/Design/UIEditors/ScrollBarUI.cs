/*
 * Provides a design-time drop-down for setting the horizontal and vertical rotation and the zoom
 * of a chart's 3D view with three track bars, above a translucent cube preview that redraws as
 * they move. ScrollBarUIEditor builds ScrollBarUI from the chart and its current Real3DView values
 * and shows it through the editor service. Dragging or Reset writes the values into the chart's
 * Real3DSetting right away, while any value change refreshes the text boxes and the preview
 * transform. OK raises ValueChanged, which closes the drop-down. XmlOpenUIEditor separately
 * returns a file name picked in a modal open dialog.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms.Design;

using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Glib.Design.UIEditors
{
	// This is the control to show in the dropdown.
	[ToolboxItem(false)]
	[DesignTimeVisibleAttribute(false)]
	internal class ScrollBarUI : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Panel previewPanel;
		private System.Windows.Forms.TrackBar horizontalTrack;
		private System.Windows.Forms.TextBox horizontalText;
		private System.Windows.Forms.TextBox verticalText;
		private System.Windows.Forms.TrackBar verticalTrack;
		private System.Windows.Forms.TextBox zoomText;
		private System.Windows.Forms.TrackBar zoomTrack;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		
		/// <summary>
		/// Created by Init3D and used by OnValueChanged and previewPanel_Paint, so Init3D must run
		/// before the first OnValueChanged call.
		/// </summary>
		private Graphics3D g3D;
		private Object3D previewBox;
		private SizeF length;
		private int zoom;
		private IValdezoChart owner;
		private System.Windows.Forms.Button resetButton;
		private System.Windows.Forms.Button okButton;

		/// <summary>
		/// True while the constructor runs, so OnTracking does not write to the owner chart during
		/// setup.
		/// </summary>
		private bool onInit;
		/// <summary>
		/// Values captured at construction that Reset restores.
		/// </summary>
		private int oldHorizontal, oldVertical, oldZoom;

		public event EventHandler ValueChanged;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ScrollBarUI(IValdezoChart mchart, int horizontal, int vertical, int zoom)
		{
			onInit = true;

			this.owner = mchart;
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Must come before OnValueChanged below, which rebuilds g3D.Transform.
			Init3D(previewPanel.ClientRectangle);

			oldHorizontal = horizontal;
			oldVertical = vertical;
			oldZoom = zoom;
			
			onInit = false;
			
			// Fills the text boxes and rebuilds the transform from the track bars' current values.
			OnValueChanged();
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.previewPanel = new System.Windows.Forms.Panel();
			this.horizontalTrack = new System.Windows.Forms.TrackBar();
			this.horizontalText = new System.Windows.Forms.TextBox();
			this.verticalText = new System.Windows.Forms.TextBox();
			this.verticalTrack = new System.Windows.Forms.TrackBar();
			this.zoomText = new System.Windows.Forms.TextBox();
			this.zoomTrack = new System.Windows.Forms.TrackBar();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.resetButton = new System.Windows.Forms.Button();
			this.okButton = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.horizontalTrack)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.verticalTrack)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.zoomTrack)).BeginInit();
			this.SuspendLayout();
			// 
			// previewPanel
			// 
			this.previewPanel.BackColor = System.Drawing.Color.Snow;
			this.previewPanel.Location = new System.Drawing.Point(8, 24);
			this.previewPanel.Name = "previewPanel";
			this.previewPanel.Size = new System.Drawing.Size(112, 112);
			this.previewPanel.TabIndex = 0;
			this.previewPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.previewPanel_Paint);
			// 
			// horizontalTrack
			// 
			this.horizontalTrack.AutoSize = false;
			this.horizontalTrack.LargeChange = 10;
			this.horizontalTrack.Location = new System.Drawing.Point(120, 24);
			this.horizontalTrack.Maximum = 180;
			this.horizontalTrack.Minimum = -180;
			this.horizontalTrack.Name = "horizontalTrack";
			this.horizontalTrack.Size = new System.Drawing.Size(128, 42);
			this.horizontalTrack.TabIndex = 1;
			this.horizontalTrack.TickFrequency = 30;
			this.horizontalTrack.ValueChanged += new System.EventHandler(this.horizontalTrack_ValueChanged);
			this.horizontalTrack.Scroll += new System.EventHandler(this.horizontalTrack_Scroll);
			// 
			// horizontalText
			// 
			this.horizontalText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.horizontalText.Location = new System.Drawing.Point(248, 24);
			this.horizontalText.Name = "horizontalText";
			this.horizontalText.Size = new System.Drawing.Size(32, 20);
			this.horizontalText.TabIndex = 2;
			this.horizontalText.Text = "";
			// 
			// verticalText
			// 
			this.verticalText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.verticalText.Location = new System.Drawing.Point(248, 64);
			this.verticalText.Name = "verticalText";
			this.verticalText.Size = new System.Drawing.Size(32, 20);
			this.verticalText.TabIndex = 4;
			this.verticalText.Text = "";
			// 
			// verticalTrack
			// 
			this.verticalTrack.AutoSize = false;
			this.verticalTrack.LargeChange = 10;
			this.verticalTrack.Location = new System.Drawing.Point(120, 64);
			this.verticalTrack.Maximum = 180;
			this.verticalTrack.Minimum = -180;
			this.verticalTrack.Name = "verticalTrack";
			this.verticalTrack.Size = new System.Drawing.Size(128, 42);
			this.verticalTrack.TabIndex = 3;
			this.verticalTrack.TickFrequency = 30;
			this.verticalTrack.ValueChanged += new System.EventHandler(this.verticalTrack_ValueChanged);
			this.verticalTrack.Scroll += new System.EventHandler(this.verticalTrack_Scroll);
			// 
			// zoomText
			// 
			this.zoomText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.zoomText.Location = new System.Drawing.Point(248, 104);
			this.zoomText.Name = "zoomText";
			this.zoomText.Size = new System.Drawing.Size(32, 20);
			this.zoomText.TabIndex = 6;
			this.zoomText.Text = "";
			// 
			// zoomTrack
			// 
			this.zoomTrack.AutoSize = false;
			this.zoomTrack.LargeChange = 2;
			this.zoomTrack.Location = new System.Drawing.Point(120, 104);
			this.zoomTrack.Maximum = 40;
			this.zoomTrack.Minimum = -20;
			this.zoomTrack.Name = "zoomTrack";
			this.zoomTrack.Size = new System.Drawing.Size(128, 42);
			this.zoomTrack.TabIndex = 5;
			this.zoomTrack.TickFrequency = 2;
			this.zoomTrack.ValueChanged += new System.EventHandler(this.zoomTrack_ValueChanged);
			this.zoomTrack.Scroll += new System.EventHandler(this.zoomTrack_Scroll);
			// 
			// label1
			// 
			this.label1.BackColor = System.Drawing.Color.Transparent;
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.label1.Location = new System.Drawing.Point(128, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(64, 16);
			this.label1.TabIndex = 7;
			this.label1.Text = "Horizontal";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label2
			// 
			this.label2.BackColor = System.Drawing.Color.Transparent;
			this.label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.label2.Location = new System.Drawing.Point(128, 56);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(55, 8);
			this.label2.TabIndex = 8;
			this.label2.Text = "Vertical";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label3
			// 
			this.label3.BackColor = System.Drawing.Color.Transparent;
			this.label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.label3.Location = new System.Drawing.Point(128, 96);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(42, 8);
			this.label3.TabIndex = 9;
			this.label3.Text = "Zoom";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(8, 8);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(45, 13);
			this.label4.TabIndex = 10;
			this.label4.Text = "Preview";
			// 
			// resetButton
			// 
			this.resetButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.resetButton.Location = new System.Drawing.Point(216, 144);
			this.resetButton.Name = "resetButton";
			this.resetButton.Size = new System.Drawing.Size(64, 24);
			this.resetButton.TabIndex = 11;
			this.resetButton.Text = "Reset";
			this.resetButton.Click += new System.EventHandler(this.resetButton_Click);
			// 
			// okButton
			// 
			this.okButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.okButton.Location = new System.Drawing.Point(144, 144);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(64, 24);
			this.okButton.TabIndex = 12;
			this.okButton.Text = "OK";
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// ScrollBarUI
			// 
			this.BackColor = System.Drawing.Color.SlateGray;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.okButton,
																		  this.resetButton,
																		  this.label4,
																		  this.label3,
																		  this.label2,
																		  this.label1,
																		  this.zoomText,
																		  this.zoomTrack,
																		  this.verticalText,
																		  this.verticalTrack,
																		  this.horizontalText,
																		  this.horizontalTrack,
																		  this.previewPanel});
			this.Name = "ScrollBarUI";
			this.Size = new System.Drawing.Size(288, 176);
			((System.ComponentModel.ISupportInitialize)(this.horizontalTrack)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.verticalTrack)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.zoomTrack)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		private void horizontalTrack_ValueChanged(object sender, System.EventArgs e)
		{
			OnValueChanged();
		}

		private void verticalTrack_ValueChanged(object sender, System.EventArgs e)
		{
			OnValueChanged();		
		}

		private void zoomTrack_ValueChanged(object sender, System.EventArgs e)
		{
			OnValueChanged();		
		}

		private void horizontalTrack_Scroll(object sender, System.EventArgs e)
		{
			OnTracking();		
		}

		private void verticalTrack_Scroll(object sender, System.EventArgs e)
		{
			OnTracking();		
		}

		private void zoomTrack_Scroll(object sender, System.EventArgs e)
		{
			OnTracking();		
		}

		private void resetButton_Click(object sender, System.EventArgs e)
		{
			// Each assignment fires the track's ValueChanged only if the value differs, and
			// OnTracking then pushes the restored values to the chart.
			Horizontal = oldHorizontal;
			Vertical = oldVertical;
			Zoom = oldZoom;

			OnTracking();
		}

		private void okButton_Click(object sender, System.EventArgs e)
		{
			// The editor listens for this to close the drop-down, so OK ends the edit.
			if(ValueChanged != null)
				ValueChanged(this, System.EventArgs.Empty);
		}

		/// <summary>
		/// Horizontal and Vertical accept -180 to 180 and Zoom -20 to 40; TrackBar throws
		/// ArgumentOutOfRangeException outside its range.
		/// </summary>
		public int Horizontal
		{
			get{return horizontalTrack.Value;}
			set{horizontalTrack.Value = value;}
		}

		public int Vertical
		{
			get{return verticalTrack.Value;}
			set{verticalTrack.Value = value;}
		}

		public int Zoom
		{
			get{return zoomTrack.Value;}
			set{zoomTrack.Value = value;}
		}
		
		/// <summary>
		/// Only stored; the preview uses it when the transform is next rebuilt.
		/// </summary>
		public int RealZoom
		{
			get{return zoom;}
			set{zoom = value;}
		}

		private void Init3D(Rectangle bound)
		{
			// Init 3D engine
			Rectangle bound_ = bound;
			// For the 112x112 panel, (0,0,112,112) shrinks to (10,10,92,92), and the shift below
			// gives (20,20,92,92).
			bound_.Inflate(-10, -10);
			bound_.X += 10;
			bound_.Y += 10;
			g3D = new Graphics3D(bound_);
			length = new SizeF(150, 150);
			// This first transform passes Vertical unchanged, but the constructor's OnValueChanged
			// call replaces it with the 180 - Vertical form.
			g3D.Transform = GraphicsUtil.ViewTransformMatrix3D(Coordinate.Spherical, GraphicsUtil.ToRadians(Horizontal),
				GraphicsUtil.ToRadians(Vertical),
				RealZoom, length, 20 + Zoom);

			// A cube from -1 to 1 on each axis, centred on the origin, filled blue at alpha 150 of
			// 255.
			previewBox = new Cube(new Box3D(new Point3DF(-1, -1, -1), 2, 2, 2));
			previewBox.FillColor = Color.FromArgb(150, Color.Blue);
		}

		private void previewPanel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			
			g3D.ComplexType = true;
			g3D.MoveToCenter = true;
			g3D.DrawObject3D(g, previewBox, true, true);
		}

		private void OnTracking()
		{
			if(!this.onInit)
			{
				// Runs on Scroll, so the chart follows the drag before OK is pressed.
				this.owner.Real3DSetting.Horizontal_Rotate = Horizontal;
				this.owner.Real3DSetting.Vertical_Rotate = Vertical;
				this.owner.Real3DSetting.Zoom = Zoom;
			}
		}

		private void OnValueChanged()
		{
			horizontalText.Text = horizontalTrack.Value.ToString();
			verticalText.Text = verticalTrack.Value.ToString();
			zoomText.Text = zoomTrack.Value.ToString();
			// Vertical 30 gives 150 degrees before conversion to radians; the last argument is 20
			// + Zoom, so Zoom -20 to 40 maps to 0 to 60.
			g3D.Transform = GraphicsUtil.ViewTransformMatrix3D(Coordinate.Spherical, 
				GraphicsUtil.ToRadians(Horizontal),
				GraphicsUtil.ToRadians(180 - Vertical),
				RealZoom, length, 20 + Zoom);

			// Queues a repaint, so previewPanel_Paint draws with the new transform.
			previewPanel.Invalidate();
		}
	}
	#region UITypeEditor 

	public class ScrollBarUIEditor: UITypeEditor
	{
		private IWindowsFormsEditorService edSvc = null;
		private IComponentChangeService changeService = null;
		private ScrollBarUI editorControl;

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (context != null && context.Instance != null && provider!=null)
			{
				edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
				if (edSvc != null)
				{
					Valdezo.Glib.Drawing.Real3DView r3d = value as Valdezo.Glib.Drawing.Real3DView;
					// Display a ScrollBarUI and retrieve the value.
					changeService = (IComponentChangeService)provider.GetService(typeof(IComponentChangeService));
					// context.Instance must be an IValdezoChart, or the cast throws
					// InvalidCastException.
					editorControl = new ScrollBarUI((IValdezoChart)context.Instance, r3d.Horizontal_Rotate, 
						r3d.Vertical_Rotate, r3d.Zoom);
					
					// OK raises this event, and the handler closes the drop-down, which lets
					// DropDownControl return.
					editorControl.ValueChanged += new EventHandler(ValueChanged);

					// In the editorControl, set up an initial value.
					editorControl.Horizontal= r3d.Horizontal_Rotate;
					editorControl.Vertical = r3d.Vertical_Rotate;
					editorControl.Zoom = r3d.Zoom;
					// Set after the track values, so it reaches the preview only on a later
					// transform rebuild.
					editorControl.RealZoom = r3d.z;
					// Blocks until the drop-down closes, whether by OK or by losing focus; values
					// written while dragging are already on the chart.
					edSvc.DropDownControl(editorControl);
					editorControl.Dispose();

					// Toggling changes Dirty on every edit; the same r3d is passed as old and new
					// value with no member descriptor.
					r3d.Dirty = !r3d.Dirty;
					changeService.OnComponentChanged(context.Instance, null, r3d, r3d);
					return r3d;
				}
				else
					return value;
			}

			return value;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if (context != null && context.Instance != null)
				return UITypeEditorEditStyle.DropDown;

			return base.GetEditStyle(context);
		}

		/// <summary>
		/// Any exception from closing is shown as its stack trace, not rethrown.
		/// </summary>
		private void ValueChanged(object sender, System.EventArgs e)
		{
			try
			{
				if (edSvc != null)
					edSvc.CloseDropDown();
			}
			catch(Exception e_)
			{
				MessageBox.Show(e_.StackTrace);
			}
		}
	}

	#endregion UITypeEditor 

	#region UITypeEditor 

	public class XmlOpenUIEditor: UITypeEditor
	{	
		private IWindowsFormsEditorService edSvc = null;
		private OpenFileDialog editorControl;
        
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (context != null && context.Instance != null && provider != null)
			{
				edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
				if (edSvc != null)
				{
					editorControl = new OpenFileDialog();
					editorControl.Filter = "Xml files|*.xml|All files|*.*";
					editorControl.Title = "Load Xml";
					// On cancel value is left as passed in.
					if(editorControl.ShowDialog() == DialogResult.OK)
					    value = editorControl.FileName;					
					editorControl.Dispose();
				}
			}

			return value;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// Without a context instance the base style applies.
			if (context != null && context.Instance != null)
				return UITypeEditorEditStyle.Modal;

			return base.GetEditStyle(context);
		}
	}

	#endregion UITypeEditor 
}
