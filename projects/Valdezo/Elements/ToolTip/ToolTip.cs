/*
 * Keeps a list of hit-test items for a control and, as the mouse moves or clicks, finds the first
 * item under the pointer, then can fill and border that item's path as a highlight and draw a
 * balloon holding its text. MouseAction is the handler that feeds pointer positions to
 * DetectToolTip, which needs Control to be set first, because it refreshes, measures and paints on
 * that control. Drawing goes into a bitmap the size of the control, where ClipBound clips only the
 * highlight, and the bitmap is then drawn onto the control. Changes to the list or to a setting
 * raise Changed.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Valdezo.Utils;
using Valdezo.Utils.HitTest;
using Valdezo.Elements.Background;
using Valdezo.Glib.Drawing;

namespace Valdezo.Elements.ToolTip
{
	/// <summary>
	/// Summary description for ToolTip.
	/// </summary>
	public class ToolTip
	{

		#region Data Members

		/// <summary>
		/// Items are expected to be HitTestInfo objects: Add and AddRange accept any object, but
		/// the indexer, DetectToolTip, IsHit and GetHitInfo cast each item to HitTestInfo.
		/// </summary>
		ArrayList toolTipItem = null;
		System.Windows.Forms.Control control = null;
		MouseEvent mouseevent = MouseEvent.MouseMove;
		bool active = false;
		int autopopDelay = 0;
		BackgroundStyle backgroundObject = null;
		Color foreColor = Color.Black;
		Font  font	 = null;
		/// <summary>
		/// Optional clip region. When it is set and not empty it limits the highlight drawing, and
		/// it also lets the balloon open to the right when the balloon's right edge lies inside the
		/// region's bounds.
		/// </summary>
		Region graphicsBound = null;
		/// <summary>
		/// The item last drawn. DetectToolTip compares each new hit against it so the same item is
		/// not repainted, and clears it when the pointer leaves every item.
		/// </summary>
		HitTestInfo currentHitObjects	= null;
		BackgroundStyle highlightObject = null;
		bool highlightDataPoint			= false;

		#endregion

		#region Events

		public event EventHandler Changed;

		#endregion

		#region Constructors
		public ToolTip()
		{
			toolTipItem = new ArrayList();
			highlightObject = new BackgroundStyle(false);
			backgroundObject = new  BackgroundStyle(false);
			foreColor = Color.Black;
			// Same font as the default tested in ShouldSerializeToolTipFont, so an unchanged font
			// is not serialized.
			font = new  Font("Tahoma", 8.0F);
		}
		#endregion

		#region Accessors

		/// <summary>
		/// The setter rejects null and any index outside 0 to Count-1, and raises Changed after it
		/// replaces the item.
		/// </summary>
		public HitTestInfo this[int index]
		{
			get
			{
				if ((index < 0) || (index >= toolTipItem.Count))
					throw new ArgumentOutOfRangeException("index", index, " Invalid Argumnet index");
				return (HitTestInfo) toolTipItem[index];
			}
			set
			{
				if (value == null)
					throw new ArgumentNullException("value");
				if ((index < 0) || (index >= toolTipItem.Count))
					throw new ArgumentOutOfRangeException("index", index, " Invalid Argumnet index");
				toolTipItem[index] = value;
				OnChanged();
			}
		}

		public int Count 
		{
			get 
			{
				if (toolTipItem != null) 
				{
					return toolTipItem.Count;
				}
				else 
				{
					return 0;
				}
			}
		}


		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(false)]
		internal System.Drawing.Region ClipBound
		{
			get{return graphicsBound;}
			set{graphicsBound = value;}
		}

		[DefaultValue(typeof(Color), "Black")]
		public Color ToolTipForeColor
		{
			get{return foreColor;}
			set
			{
				if (foreColor != value)
				{
					foreColor = value;
					OnChanged();
				}
			}
		}

		public Font ToolTipFont
		{
			get{return font; }
			set 
			{
				// Font has no equality operator, so this compares references: assigning an equal
				// but separate Font instance still raises Changed.
				if (font != value)
				{
					font = value;
					OnChanged();
				}
			}

		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BackgroundStyle HighLightObject
		{
			get{return highlightObject;}
			// Unlike the other settings this raises no Changed event; DetectToolTip skips the
			// highlight when this style is null.
			set{highlightObject = value;}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BackgroundStyle BackgroundObject
		{
			get{return backgroundObject;}
			set{backgroundObject = value;}
		}

		public bool HighLightDataPoint
		{
			get{return highlightDataPoint;}
			set
			{
				if (highlightDataPoint != value)
				{
					highlightDataPoint = value;
					// Defaults are applied only when the highlight style is not already set to
					// draw, so a style the caller prepared is kept; turning the flag off leaves
					// the style unchanged.
					if (!highlightObject.IsDraw)
					{
						if (value)
						{
							highlightObject.FillStyle = FillStyle.Gradient;
							highlightObject.FillObject.GradientStyle.GradientType = GradientType.Linear;
							highlightObject.BorderObject.Visible = true;
							highlightObject.BorderObject.Color = System.Drawing.Color.Black;
						}
					}
					OnChanged();
				}
			}
		}

		public bool Active 
		{
			get {return active;}
			set 
			{
				if (active != value)
				{
					active = value;
					// The WhiteSmoke fill is set only on activation and only when the background
					// style is not already set to draw.
					if (value && !backgroundObject.IsDraw)
						backgroundObject.FillObject.BackColor = System.Drawing.Color.WhiteSmoke;
					OnChanged();
				}
			}
		}

		public MouseEvent MouseEvent
		{
			get {return mouseevent;}
			set 
			{
				if (mouseevent != value)
				{
					mouseevent = value;
					OnChanged();
				}
			}
		}


		/// <summary>
		/// Write-only. It must be set before DetectToolTip or TimerTick runs, because both call
		/// into it.
		/// </summary>
		public System.Windows.Forms.Control Control
		{
						set 
			{
				if (control != value)
				{
					control = value;
					OnChanged();
				}
			}
		}

		public int AutoPopDelay 
		{
			get {return autopopDelay;}
			set 
			{
				if (autopopDelay != value)
				{
					autopopDelay = value;
					OnChanged();
				}
			}
		}

		public HitTestInfo CurrentHitObjects
		{
			get{return currentHitObjects;}
		}

		#endregion

		#region Public Methods

		public void AddRange( object[] items )
		{
			toolTipItem.AddRange( items );
			OnChanged();
		}
		public void Add(object item)
		{
			toolTipItem.Add(item);
			OnChanged();
		}
		public void Remove(object item)
		{
			// ArrayList.Remove does nothing for an item that is not in the list, but Changed is
			// still raised.
			toolTipItem.Remove(item);
			OnChanged();
		}
		public void RemoveAt(int index)
		{
			// An index out of range throws here, before Changed is raised.
			toolTipItem.RemoveAt(index);
			OnChanged();
		}
		public void Clear()
		{
			toolTipItem.Clear();
			OnChanged();
		}
		#endregion

		#region Private Methods

		private SizeF GetBoundSize(Graphics g, Font font, ArrayList hitInfos)
		{
			float width  = 0.0F;
			float height = 0.0F;
			SizeF txtBound;
			foreach (HitTestInfo hi in hitInfos)
			{
				txtBound = g.MeasureString(hi.ToString(), font);
				if (width < txtBound.Width)
					width = txtBound.Width;
				height+=txtBound.Height;
			}
			return new SizeF(width, height);
		}
	
		/// <summary>
		/// Sizes a balloon around the item's text, 10 px down and right of the pointer with a 5 px
		/// margin, and flips it when it would pass the right edge. It fills and borders the balloon
		/// with the background style, then draws the text in black.
		/// </summary>
		private void DrawToolTips(Graphics g, Font font, HitTestInfo hitInfo, PointF hitpoint)
		{
			float textMargin = 5.0F;
			float balloonDistance = 10.0F;
			float offsetBalloon  = 0.0F;

			SizeF txtBound = g.MeasureString(hitInfo.ToString(), this.font);

			RectangleF highlightRect = hitInfo.Path.GetBounds();
			PointF offsetpoint = hitpoint;
			SolidBrush brush     = new SolidBrush(Color.Black);
			//compare  Tooltip size with control bound, if it exceed the control bound,it will immigrated to left side
			RectangleF txtRegion = new RectangleF(offsetpoint, txtBound);
			// Example: pointer (100,50) and text 60x14 give (100,50,60,14), then (95,45,70,24)
			// after the margin and (105,55,70,24) after the offset, so the right edge is 175.
			txtRegion.Inflate(textMargin, textMargin);
			txtRegion.Offset(balloonDistance, balloonDistance);

			System.Drawing.Drawing2D.GraphicsPath ballonPath;
			// The right-opening balloon is kept when its right edge fits inside the control's
			// client area or inside the clip region's bounds; otherwise GetBalloon is called with
			// false.
			if ((txtRegion.Right < control.ClientRectangle.Right) || ((graphicsBound != null) && (txtRegion.Right < graphicsBound.GetBounds(g).Right)))
			{
				ballonPath = DrawingUtils.GetBalloon(offsetpoint, txtRegion, 10, 10, true);
			}
			else
			{
				ballonPath = DrawingUtils.GetBalloon(offsetpoint, txtRegion, 10, 10, false);
				// Records how far the flipped balloon's left edge moved from the text rectangle;
				// this shift is added to the horizontal shrink of the text area below.
				offsetBalloon = ballonPath.GetBounds().Left - txtRegion.Left;
			}

			//Draw balloon background with Ccolor and Border
			backgroundObject.FillObject.ApplyBackground(g,backgroundObject.Alpha,
				ballonPath);
			backgroundObject.BorderObject.ApplyBorder(g, backgroundObject.Alpha,
				ballonPath);
			//Draw the text on the balloon background
			txtRegion.Inflate(-(textMargin + offsetBalloon) ,-textMargin);
			g.DrawString(hitInfo.ToString(),font, 
				brush, txtRegion);
				
			ballonPath.Dispose();
			brush.Dispose();
		}

		private void DrawToolTip(Graphics g, string txt , Font font, PointF location)
		{
			float textMargin = 5.0F;
			float balloonDistance = 10.0F;
			float offsetBalloon  = 0.0F;

			SizeF textSize = g.MeasureString(txt, font);

			SolidBrush brush = new SolidBrush(Color.DodgerBlue);
			SolidBrush foreBrush = new SolidBrush(foreColor);

			//Calculate the simple Tooltip size based on aggregate size and text size
			RectangleF toolTipRegion = new RectangleF(location, textSize);
			toolTipRegion.Inflate(textMargin, textMargin);
			toolTipRegion.Offset(balloonDistance, balloonDistance);

			System.Drawing.Drawing2D.GraphicsPath ballonPath;

			if (toolTipRegion.Right < control.Bounds.Right)
			{
				ballonPath = DrawingUtils.GetBalloon(location, toolTipRegion, 10, 10, true);
			}
			else
			{
				ballonPath = DrawingUtils.GetBalloon(location, toolTipRegion, 10, 10, false);
				offsetBalloon = ballonPath.GetBounds().Left - toolTipRegion.Left;
			}
			backgroundObject.FillObject.ApplyBackground( g, backgroundObject.Alpha,
				ballonPath);
			backgroundObject.BorderObject.ApplyBorder( g,backgroundObject.Alpha,
				ballonPath);

			//Draw the text on the balloon background
			toolTipRegion.Inflate(-(textMargin + offsetBalloon), -textMargin );
			g.DrawString(txt, font, foreBrush, toolTipRegion);

			ballonPath.Dispose();
			brush.Dispose();
			foreBrush.Dispose();
		}
		/// <summary>
		/// Takes the first item whose HitTest accepts the point, so list order decides overlaps. A
		/// hit on the current item, matched by Value, ColumnNumber and RowNumber, returns at once.
		/// A new hit refreshes the control and then paints. A miss clears the current item and
		/// invalidates the control.
		/// </summary>
		public virtual void DetectToolTip(PointF hitpoint)
		{
			HitTestInfo hitInfo = null;
			for(int i=0; i<toolTipItem.Count; i++)
			{
				if (this[i].HitTest(hitpoint))
				{
					hitInfo =this[i];
					break;
				}
				else
					hitInfo = null;
			}
			if (hitInfo!= null)
			{
				if (currentHitObjects == null)
				{
					// Refresh repaints at once, which wipes an earlier highlight or balloon before
					// the new one is painted over it.
					control.Refresh();
					currentHitObjects = hitInfo;
				}
				else
				{
					//Invalidate the control if the two hitobject is not identical
					if ((currentHitObjects.Value == hitInfo.Value) && (currentHitObjects.ColumnNumber == hitInfo.ColumnNumber)
						&&(currentHitObjects.RowNumber == hitInfo.RowNumber))
						return;
					else
					{
						control.Refresh();
						currentHitObjects = hitInfo;
					}
				}
				// Drawing goes to an off-screen bitmap that is then copied onto the control.
				Bitmap snapShot = new Bitmap(control.Width, control.Height);
				Graphics g = Graphics.FromImage(snapShot); 
				System.Drawing.Drawing2D.GraphicsContainer container=null;
				// The clip is set inside a container, so EndContainer below removes it and the
				// balloon is not limited by the region.
				if( (graphicsBound != null) &&(!graphicsBound.IsEmpty(g) ))
				{
					container = g.BeginContainer();
					g.SetClip(ClipBound, System.Drawing.Drawing2D.CombineMode.Replace);
				}
				g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
				g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit;
				 if ((highlightObject != null) && highlightDataPoint )
				 {
					 highlightObject.FillObject.ApplyBackground(g, highlightObject.Alpha, hitInfo.Path);
					 highlightObject.BorderObject.ApplyBorder(g, highlightObject.Alpha, hitInfo.Path);
				 }

				 if (container != null)
				 g.EndContainer(container);
				 // The balloon is drawn only when Active; with only HighLightDataPoint on, the
				 // item is highlighted without text.
				 if (active)
					DrawToolTips(g, font, hitInfo, hitpoint);

				// The finished bitmap is drawn over the image that Refresh just painted.
				using (Graphics cg = control.CreateGraphics())
					cg.DrawImage(snapShot, 0, 0);
				g.Dispose();
				snapShot.Dispose();

			}
			else
			{
				currentHitObjects = null;
				control.Invalidate();
			}
		}


		/// <summary>
		/// Same first-match scan as GetHitInfo, returning whether any item accepts the point.
		/// </summary>
		public virtual bool IsHit(PointF hitpoint)
		{
			foreach(HitTestInfo hitInfo in toolTipItem)
				if ( hitInfo.HitTest(hitpoint))
					return true;

			return false;
		}

		public virtual string GetHitInfo(PointF hitpoint)
		{
			foreach(HitTestInfo hitInfo in toolTipItem)
				if ( hitInfo.HitTest(hitpoint))
					return hitInfo.ToString();
			// Returned when no item accepts the point, including when the list is empty.
			return "";
		}

		/// <summary>
		/// Meant to be attached to a control's mouse event. It does nothing unless Active or
		/// HighLightDataPoint is on. In MouseClick mode it reacts only to the left button; in
		/// MouseMove mode it reacts to every call; other modes do nothing.
		/// </summary>
		public void MouseAction(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (active || highlightDataPoint)
			{
				if (mouseevent == MouseEvent.MouseClick && e.Button == System.Windows.Forms.MouseButtons.Left)
					DetectToolTip(new PointF(e.X, e.Y));
				if (mouseevent == MouseEvent.MouseMove)
					DetectToolTip(new PointF(e.X, e.Y));
			}
		}

		protected void OnChanged()
		{
			if (Changed != null)
			{
				Changed(this, EventArgs.Empty);
			}
		}


		#endregion

		/// <summary>
		/// Timer handler. Invalidating the control makes it repaint, which paints over the
		/// highlight and balloon that DetectToolTip drew outside the paint cycle.
		/// </summary>
		internal void TimerTick(object sender, EventArgs e)
		{
			control.ResumeLayout();
			control.Invalidate();
		}
		/// <summary>
		/// Found by the designer serializer through the ShouldSerialize naming pattern for
		/// ToolTipFont. The temporary default font is disposed after the comparison.
		/// </summary>
		private bool ShouldSerializeToolTipFont()
		{
			Font dFont = new Font("Tahoma", 8.0F);
			// Fonts are compared by value, so only a font differing from Tahoma 8 is serialized.
			bool retValue = !dFont.Equals(font);
			dFont.Dispose();
			return retValue;
		}
	}

}
