/*
 * Draws a chart label as a Windows Forms control whose text, font, colors, background, border,
 * dock position, location, size and visibility are held in a ValdezoLabelStyle. The style's change
 * events are wired to handlers that copy its values onto the control, while OnLocationChanged and
 * OnSizeChanged write the control's actual bounds back into the style. Painting fills the
 * background, draws the border, then draws the text, turning it vertical when the label is docked
 * left or right. Setting DockPosition either docks the control to an edge of its parent or frees
 * it as a floating label anchored bottom-left.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;

using Valdezo.Glib.Drawing;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Container.Layout;


namespace Valdezo.Elements.Label
{
	[System.ComponentModel.ToolboxItem(false),System.ComponentModel.DesignTimeVisible(false)]
	public sealed class ValdezoLabel : System.Windows.Forms.Control, IValdezoLabel, IElement, IDrawable
	{
		private System.ComponentModel.Container components = null;
		private Valdezo.Glib.Container.Layout.Position dockPosition;

		// custom style for label
		private Valdezo.Glib.Styles.ElementStyle labelStyle;
		public event System.EventHandler ElementStyleChanged;

		#region Constructor
		public ValdezoLabel()
		{
			// UserPaint, AllPaintingInWmPaint and DoubleBuffer together make all drawing happen in
			// OnPaint into a buffer, without a separate background erase, which avoids flicker;
			// ResizeRedraw repaints the whole control on every resize.
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			// This style must be set before BackColor is made Transparent below, because a control
			// without it rejects a transparent back color.
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.ResizeRedraw, true);
			
			labelStyle = new ValdezoLabelStyle();
			// The handlers here and in BindStyle are attached to this constructed style only;
			// assigning another style through LabelStyle or IElement.Style does not move them.
			LabelStyle.StyleChanged += new System.EventHandler(this.LabelStyleChanged);

			this.BindStyle();
			this.BackColor = Color.Transparent;
			LabelStyle.Text = "Chart Label";
			LabelStyle.TextAlignment = StringAlignment.Center;

		}

		/// <summary>
		/// Each call adds one more subscription to every one of these four events, so calling it
		/// twice makes each handler run twice per change.
		/// </summary>
		internal void BindStyle()
		{
			LabelStyle.DockPositionChanged += new System.EventHandler(this.LabelDockPositionChanged);
			LabelStyle.LocationChanged += new System.EventHandler(this.LabelLocationChanged);
			LabelStyle.SizeChanged += new System.EventHandler(this.LabelSizeChanged);
			LabelStyle.VisibleChanged += new System.EventHandler(this.LabelVisibleChanged);
		}
		#endregion


		#region IValdezoLabel Impl
		/// <summary>
		/// Both this property and LabelStyle read and write the same field, so the two views always
		/// share one style object.
		/// </summary>
		Valdezo.Glib.Styles.ElementStyle IElement.Style
		{
			get
			{
				return labelStyle;
			}
			set
			{
				labelStyle = value;
			}
		}

		[Category("Appearance"),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
		Bindable(true)]
		public Valdezo.Glib.Styles.ValdezoLabelStyle LabelStyle
		{
			get
			{				
				// This cast throws if IElement.Style was given an ElementStyle that is not a
				// ValdezoLabelStyle.
				return ((Valdezo.Glib.Styles.ValdezoLabelStyle)labelStyle);
			}
			set
			{
				labelStyle = value;
			}
		}
		#endregion

		
		#region IDrawable Impl
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			Graphics g = e.Graphics;
			g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;

			((IDrawable)this).Draw(g);
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		void Valdezo.Glib.Drawing.IDrawable.Draw(Graphics g)
		{			
			// ClientRectangle converts implicitly to RectangleF for the fill, and Rectangle.Round
			// turns it back into whole pixels for the border, which is drawn after the fill so it
			// stays on top.
			RectangleF labelBounds = this.ClientRectangle;
			labelStyle.BackgroundObject.FillObject.ApplyBackground(g, labelStyle.BackgroundObject.Alpha, labelBounds);
			labelStyle.BackgroundObject.BorderObject.ApplyBorder(g,labelStyle.BackgroundObject.Alpha, Rectangle.Round(labelBounds));
			
			// draw text
			SolidBrush sb = new SolidBrush(labelStyle.ForeColor);
			StringFormat sf = new StringFormat();
			sf.Alignment = LabelStyle.TextAlignment;
			sf.LineAlignment = StringAlignment.Center;
			// Any other dock position keeps the text horizontal.
			if(LabelStyle.DockPosition == Valdezo.Glib.Container.Layout.Position.Left ||
				LabelStyle.DockPosition == Valdezo.Glib.Container.Layout.Position.Right)
				sf.FormatFlags = StringFormatFlags.DirectionVertical;
			// Without a style font, an 8-point Tahoma font is created for this draw only and
			// disposed right after it.
			if(LabelStyle.Font != null)
				g.DrawString(LabelStyle.Text, LabelStyle.Font, sb, labelBounds , sf);
			else
				using(Font f = new Font("Tahoma",8))
					g.DrawString(LabelStyle.Text, f, sb, labelBounds , sf);
			sb.Dispose();
			sf.Dispose();
		}
		#endregion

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

		private void UpdateDockPosition(Valdezo.Glib.Container.Layout.Position position, Valdezo.Glib.Container.Layout.Position oldPosition)
		{
			this.SuspendLayout();
			// A non-Custom position is turned into a DockStyle by matching member names through
			// Enum.Parse, which throws ArgumentException if the Position member has no DockStyle
			// member of the same name.
			if (position != Valdezo.Glib.Container.Layout.Position.Custom)
			{
				this.Anchor = AnchorStyles.None;
				this.SendToBack();
				// Leaving Custom resets the floating label's size to 50 by 50 before docking.
				if (oldPosition == Valdezo.Glib.Container.Layout.Position.Custom)
					this.Size = new Size(50,50);
				this.Dock = (DockStyle)Enum.Parse(typeof(DockStyle),position.ToString());
			}
			else
			{
				// Custom undocks the label and raises it above its siblings as a floating label.
				this.Dock = DockStyle.None;
				this.BringToFront();
				// An empty size (0 by 0) or a location at (0,0) counts as unplaced; the label is
				// then put at 20% of the parent's width and height, so a 400 by 300 parent gives
				// (80, 60), and sized to its measured text, rounded up to whole pixels. This
				// branch needs a non-null Parent.
				if ((Size.IsEmpty == true) || (Location.IsEmpty == true))
				{
					this.LabelStyle.Location = new Point((int)(this.Parent.Size.Width * 0.2f), (int)(this.Parent.Size.Height * 0.2f));
					
					Graphics g = this.CreateGraphics();
					if(LabelStyle.Font != null)
						this.LabelStyle.Size = Size.Ceiling(g.MeasureString(LabelStyle.Text, LabelStyle.Font));
					else
						using(Font f = new Font("Tahoma",8))
							this.LabelStyle.Size = Size.Ceiling(g.MeasureString(LabelStyle.Text, f));
					g.Dispose();
				}
				// The bottom-left anchor keeps the floating label's distance to the parent's
				// bottom and left edges when the parent resizes.
				this.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Left);
			}
			// Passing true performs the layout held back since SuspendLayout, so the new Dock,
			// Size and Location are applied together.
			this.ResumeLayout(true);
		}

		public Valdezo.Glib.Container.Layout.Position DockPosition
		{
			get
			{
				return this.dockPosition;
			}
			set
			{
				if (this.dockPosition != value)
				{
					// UpdateDockPosition runs before the field is assigned, so it still receives
					// the previous position and can tell when the label is leaving Custom.
					this.UpdateDockPosition(value, this.dockPosition);
					this.dockPosition = value;
					this.Refresh();
				}
			}
		}

		protected override void OnLocationChanged(EventArgs e)
		{
			base.OnLocationChanged(e);
			// Copying back keeps the style in step with bounds set by docking or layout, not only
			// with bounds set through the style.
			this.LabelStyle.Location = this.Location;
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			this.LabelStyle.Size = this.Size;
		}

		private void LabelStyleChanged(object sender, EventArgs e)
		{
			// The sender is taken as the new style, so any style raising StyleChanged to this
			// handler must be a ValdezoLabelStyle.
			this.LabelStyle = (ValdezoLabelStyle)sender;
			if (ElementStyleChanged != null)
			{
				ElementStyleChanged(this, e);
			}
		}

		private void LabelDockPositionChanged(object sender, System.EventArgs e)
		{
			this.DockPosition = LabelStyle.DockPosition;
		}

		private void LabelLocationChanged(object sender, System.EventArgs e)
		{
			this.Location = this.LabelStyle.Location;
		}

		private void LabelSizeChanged(object sender, System.EventArgs e)
		{
			this.Size = this.LabelStyle.Size;
		}

		private void LabelVisibleChanged(object sender, System.EventArgs e)
		{
			// When the label becomes visible, its current bounds are written into the style first,
			// so the style holds them before Visible is applied.
			if(this.LabelStyle.Visible)
			{
				Rectangle bounds = this.Bounds;
				LabelStyle.Location = bounds.Location;
				LabelStyle.Size = bounds.Size;
			}
			this.Visible = LabelStyle.Visible;
		}
	}
}
