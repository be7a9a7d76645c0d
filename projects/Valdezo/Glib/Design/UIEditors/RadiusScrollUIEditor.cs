/*
 * Lets the user pick an integer angle for a property from a drop-down by clicking one of the
 * markers spaced around a circle. RadiusScrollUIEditor creates a RadiusScrollUI that starts at the
 * property's value, shows it through the editor service, and reads the value back once the
 * drop-down closes. Each paint rebuilds the list of marker bounds that the mouse handlers test
 * against. Hovering over a marker changes only the preview value, which is drawn as a red dot and
 * centered text. Clicking a marker commits its value and closes the drop-down.
 */
namespace Valdezo.Glib.Design.UIEditors {
	using System;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Drawing;
	using System.Windows.Forms.Design;
	using System.Collections;
	using Valdezo.Glib.Drawing.Drawing2D;

	/// <summary>
	/// One clickable marker: its label, a square of side innerRadius*2 centered on its point on the
	/// circle, and the angle it stands for.
	/// </summary>
	internal struct HitPoint {
		internal string Text;
		internal RectangleF Bound;
		internal int Value;

		internal HitPoint(string text, RectangleF bound, int value) {
			this.Text = text;
			this.Bound = bound;
			this.Value = value;
		}
	}

    [ToolboxItem(false),DesignTimeVisible(false)]
	internal class RadiusScrollUI : UserControl {
		private int currentValue;
		/// <summary>
		/// Preview value under the mouse, drawn by OnPaint; currentValue changes only on a click.
		/// </summary>
		private int temp;
		private int innerRadius = 4;
		private ArrayList hitPoints;
		private int minChanged;
		private int maxChanged;
		/// <summary>
		/// Angle step between markers: with 45 the loop in DrawScroll yields 0, 45, …, 315, which
		/// is eight markers.
		/// </summary>
		private int frequency;
		private IWindowsFormsEditorService srv;
		private System.ComponentModel.Container components = null;

        public RadiusScrollUI(IWindowsFormsEditorService srv){
			InitializeComponent();

            this.srv = srv;
            // Double buffering keeps the repaint that each hover triggers through Invalidate from
            // flickering.
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);

            this.hitPoints = new ArrayList();
            this.minChanged = 45;
            this.maxChanged = 90;
            this.frequency = 45;
        }

		protected override void Dispose( bool disposing ) {
			if( disposing ){
				if (components != null) 
					components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			// 
			// RadiusScrollUI
			// 
			this.BackColor = System.Drawing.Color.SlateGray;
			this.Name = "RadiusScrollUI";
			this.Size = new System.Drawing.Size(100, 100);
		}
		#endregion

		protected override void OnPaint(PaintEventArgs pe) {
			
            // Keeps the area square so the ellipse is a circle. For a 100x100 client area, the
            // first inflate gives a 90x90 frame at (5,5) and the second gives a 70x70 circle at
            // (15,15), with center (50,50) and radius 35.
            this.Height = this.Width;
			           
            base.OnPaint (pe);

            Graphics g = pe.Graphics;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            Rectangle clientArea = this.ClientRectangle;
            clientArea.Inflate(-(innerRadius+1), -(innerRadius+1));

            Pen pen = new Pen(Color.White, 1);
            g.DrawRectangle(pen, clientArea);
            clientArea.Inflate(-10, -10);
            g.DrawEllipse(pen, clientArea);

            PointF center = new PointF( (clientArea.Left + clientArea.Right) / 2f  , (clientArea.Top + clientArea.Bottom) / 2f );

		
            DrawScroll(g, center, clientArea.Width/2f );

            Pen pen2 = new Pen(Color.Black, 1);
            SolidBrush sld = new SolidBrush(Color.Red);

            // Negated like the marker angles in DrawScroll, so the dot sits on the marker whose
            // value equals temp.
            PointF arc = Glib.Drawing.Drawing2D.Graphics2D.PointinArc(center, clientArea.Width/2f, -this.temp);
            RectangleF arcRect = new RectangleF(arc.X - innerRadius, arc.Y - innerRadius, innerRadius*2, innerRadius*2);

            g.FillEllipse(sld, arcRect);
            g.DrawEllipse(pen2, arcRect);

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Center;
            g.DrawString(this.temp.ToString(), this.Font, System.Drawing.Brushes.GhostWhite,  this.ClientRectangle, sf);

            pen.Dispose();
            pen2.Dispose();
            sld.Dispose();
            sf.Dispose();
		}

		private void DrawScroll(Graphics g, PointF center, float radius) {
            // Cleared so hit testing uses only the layout from this paint; before the first paint
            // the list is empty and clicks do nothing.
            this.hitPoints.Clear();
            Pen pen = new Pen(Color.Black);
            SolidBrush sld = new SolidBrush(Color.White);

            for(int i = 0; i < 360; i+= frequency) {
                PointF point =  Glib.Drawing.Drawing2D.Graphics2D.PointinArc(center, radius, -i);
                this.hitPoints.Add(new HitPoint(i.ToString("G"), new RectangleF(point.X - innerRadius, point.Y - innerRadius, innerRadius*2, innerRadius*2), i ));
                g.FillEllipse(sld, ((HitPoint)this.hitPoints[this.hitPoints.Count-1]).Bound);
                g.DrawEllipse(pen, ((HitPoint)this.hitPoints[this.hitPoints.Count-1]).Bound);
            }
            pen.Dispose();
            sld.Dispose();
		}

		protected override void OnMouseDown(MouseEventArgs me) {
			base.OnMouseDown (me);

            foreach(HitPoint hp in this.hitPoints) {
                RectangleF box = hp.Bound;
                // With the default sizes, neighbouring markers are about 27 pixels apart, so their
                // 8-pixel squares do not overlap and at most one marker matches.
                if(box.Contains(me.X, me.Y)) {
                    this.currentValue = hp.Value;
                    this.srv.CloseDropDown();
                }
            }
		}

		protected override void OnMouseMove(MouseEventArgs me) {
			base.OnMouseMove (me);

			foreach(HitPoint hp in this.hitPoints) {
				RectangleF box = hp.Bound;
				if(box.Contains(me.X, me.Y)) {
					this.temp = hp.Value;
					this.Invalidate();
				}
			}
		}
		internal int MinChange{
			get{return this.minChanged;}
			set{this.minChanged = value;}
		}

		internal int MaxChange{
			get{return this.maxChanged;}
			set{this.maxChanged = value;}
		}

		internal int Frequency{
			get{return this.frequency;}
			set{this.frequency = value;}
		}

		internal int CurrentValue{
			get{return this.currentValue;}
			// Also seeds the preview, so the dot and text start at the incoming value.
			set{this.currentValue = this.temp = value;}
		}
	}

	public class RadiusScrollUIEditor : UITypeEditor {
		RadiusScrollUI editorControl;

		public override object EditValue( ITypeDescriptorContext context, IServiceProvider provider, object value) {
			
			object origin = value;
            IWindowsFormsEditorService edSvc = null;
			// Without an instance, a provider or the service, the value is returned unchanged.
			if (context != null && context.Instance != null && provider != null){
				edSvc = (IWindowsFormsEditorService)
						provider.GetService(typeof(IWindowsFormsEditorService));
				if (edSvc != null) {
					editorControl = new RadiusScrollUI(edSvc);
					// The cast requires value to be a boxed int.
					editorControl.CurrentValue = (int) value;
					// This call blocks until the drop-down closes. If the user dismisses it
					// without clicking, currentValue still holds the value set above, so the
					// original value is returned.
					edSvc.DropDownControl(editorControl);
                    int result = editorControl.CurrentValue;
                    editorControl.Dispose();
                    return result;
				}
			}	
			return origin;
		}

		public override UITypeEditorEditStyle GetEditStyle( ITypeDescriptorContext context) {
			// The drop-down style is offered only when there is an instance to edit.
			if (context != null && context.Instance != null) {
				return UITypeEditorEditStyle.DropDown;
			}
			return base.GetEditStyle(context);
		}
		
		private void Control_VisibleChanged(object sender, EventArgs e) {
		}
	}
}
