/*
 * Draws and drives a custom scroll bar inside a rectangle, laid out horizontally or vertically,
 * with a reset button, two arrow buttons, two page regions and a thumb whose position and length
 * are scaled from Minimum, Maximum, Value and LargeChange. A host forwards mouse events to
 * MouseDown, MouseMove and MouseUp. MouseDown hit-tests the point against the same geometry
 * methods used for painting, marks the pressed part and changes Value, and MouseUp returns every
 * part to normal. Changes to part states, colours, visibility, LargeChange and Value raise
 * StyleChanged so the host can repaint through DrawScrollBar, while ValueChanged, IncreaseChanged,
 * DecreaseChanged and ResetChanged report the scroll itself. Every region is measured from Bound.
 */
using System;
using Valdezo.Glib;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Xml.Serialization;
namespace Valdezo.Glib.Axis.Scroll
{
	/// <summary>
	/// Summary description for ScrollBar.
	/// </summary>
	/// 
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class ScrollBar
	{
		#region Fields
		private Color backColor;
		private Color foreColor;
		private	bool visible;
		/// <summary>
		/// Thickness of the bar across its axis. GetBound, the thumb and every part rectangle use
		/// it as the height of a horizontal bar or the width of a vertical one.
		/// </summary>
		private int size;
		private RectangleF bound;
		private AxisTypes type;
		/// <summary>
		/// Only Width is read for a horizontal bar and only Height for a vertical one, giving each
		/// arrow button's length along the axis; resetSize is read the same way.
		/// </summary>
		private SizeF arrowSize;
		private SizeF resetSize;


		/// <summary>
		/// The highest value the increase methods reach is maximum - largechangedValue, so the
		/// thumb, which is LargeChange units long, then ends at maximum.
		/// </summary>
		private int smallchangedValue;
		private int largechangedValue;
		private int maximum;
		private int minimum;
		private int scrollvalue;
		/// <summary>
		/// Set by MouseDown on the thumb and cleared by MouseUp. oldMousePosition holds the mouse
		/// coordinate along the axis where the last drag step was taken.
		/// </summary>
		private bool draggingThumb;
		private int oldMousePosition;

		/// <summary>
		/// Visual state of each part. Changing one through its private property raises
		/// StyleChanged; direct field writes raise nothing.
		/// </summary>
		ThumbState thumbState;
		ResetState resetState;
		ArrowState startArrowState;
		ArrowState stopArrowState;
		ArrowState startPageState;
		ArrowState stopPageState;
		
		private Color pressColor;

		#endregion
		#region Event
		public event EventHandler	StyleChanged;
		private void OnStyleChanged(EventArgs e)
		{
			if (StyleChanged != null) 
			{
				StyleChanged(this, e);
			}
		}
		public event EventHandler	ValueChanged;
		private void OnValueChanged()
		{
			if (ValueChanged != null) 
			{	
				ValueChanged(this, EventArgs.Empty);

			}
		}
		public event EventHandler	VisibleChanged;
		public event EventHandler	ResetChanged;
		/// <summary>
		/// Raised after an increase step with the step type and the new value; Last also reports
		/// through this event and First through DecreaseChanged.
		/// </summary>
		public event ScrollEventHandler	IncreaseChanged;
		protected virtual void OnIncreaseValue(ScrollEventArgs e)
		{

			if (IncreaseChanged != null) 
				IncreaseChanged(this, e);
		}
		public event ScrollEventHandler	DecreaseChanged;
		protected virtual void OnDecreaseValue (ScrollEventArgs e)
		{

			if (DecreaseChanged != null) 
				DecreaseChanged(this, e);
		}
		#endregion
		#region Property
		/// <summary>
		/// Each part-state property raises StyleChanged only when the state really changes, so
		/// repeated presses or releases add no repaint requests.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		private ResetState ResetState
		{
			get
			{
				return resetState;
			}
			set
			{
				if (resetState != value)
				{
					resetState = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int OldMousePosition
		{
			get
			{
				return oldMousePosition;
			}
			set
			{
				oldMousePosition=value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public bool Dragging
		{
			get
			{
				return draggingThumb;
			}
			set
			{
				draggingThumb=value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		private ThumbState ThumbState
		{
			get
			{
				return thumbState;
			}
			set
			{
				if (thumbState != value)
				{
					thumbState = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		private ArrowState StartPageState
		{
			get
			{
				return startPageState;
			}
			set
			{
				if (startPageState != value)
				{
					startPageState = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		private ArrowState StopPageState
		{
			get
			{
				return stopPageState;
			}
			set
			{
				if (stopPageState != value)
				{
					stopPageState = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		private ArrowState StartArrowState
		{
			get
			{
				return startArrowState;
			}
			set
			{
				if (startArrowState != value)
				{
					startArrowState = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		private ArrowState StopArrowState
		{
			get
			{
				return stopArrowState;
			}
			set
			{
				if (stopArrowState != value)
				{
					stopArrowState = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		/// <summary>
		/// Setting Minimum, Maximum, Type, Bound or SmallChange raises no event and leaves Value as
		/// it is, even if it now falls outside the range.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int Minimum
		{
			get
			{
				return minimum;
			}
			set
			{
				if (minimum != value)
					minimum = value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int Maximum
		{
			get
			{
				return maximum;
			}
			set
			{
				if (maximum != value)
					maximum = value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public AxisTypes Type
		{
			get
			{
				return type;
			}
			set
			{
				if (type != value)
					type = value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public RectangleF Bound
		{
			get
			{
				return bound;
			}
			set
			{
				if (bound != value)
					bound = value;
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int Value
		{
			get
			{
				return scrollvalue;
			}
			set
			{
				// A new value is accepted only if it differs and lies in [minimum, maximum -
				// LargeChange + SmallChange). With 0, 100, LargeChange 10 and SmallChange 1 that
				// is 0 to 90, the top reached by Last. A rejected value is dropped with no event.
				if (scrollvalue != value && value >= minimum && value < maximum - largechangedValue + smallchangedValue )
				{
					scrollvalue = value;
					OnStyleChanged(EventArgs.Empty);
					OnValueChanged();
				}
			}
		}
		/// <summary>
		/// Also the thumb length in value units. When zero the thumb has no length and cannot be
		/// hit, so no drag can start.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int LargeChange
		{
			get
			{
				return largechangedValue;
			}
			set
			{
				if (largechangedValue != value)
				{
					largechangedValue = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),Browsable(false)]
		public int SmallChange
		{
			get
			{
				return smallchangedValue;
			}
			set
			{
				if (smallchangedValue != value)
					smallchangedValue = value;
			}
		}
		[DefaultValue(10)]
		public int Size
		{
			get
			{
				return size;
			}
		}
		[DefaultValue(false)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public bool Visible
		{
			get { return visible; }
			set 
			{ 
				if (visible != value)
				{ 
					visible = value;
					// Showing the bar clears any drag and pressed states left over, so it always
					// appears unpressed.
					if (value == true)
						ReSetProperty();
					OnStyleChanged(EventArgs.Empty);
					if (VisibleChanged != null) 
						VisibleChanged(this, EventArgs.Empty);
				}
			}
		}
		[DefaultValue(typeof(Color), "ScrollBar")]
		public Color BackColor
		{
			get { return backColor; }
			set 
			{ 
				if (backColor != value)
				{
					backColor = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		[DefaultValue(typeof(Color), "InactiveCaption")]
		public Color ForeColor
		{
			get { return foreColor; }
			set 
			{
				if (foreColor != value)
				{
					foreColor = value;
					OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		#endregion
		#region Ready to call
		public void MouseEnter(object sender, System.EventArgs e)
		{
		}
		/// <summary>
		/// Returns false for any button but the left; otherwise returns true even when the point
		/// hits no part. A thumb hit starts a drag from the current coordinate along the axis. An
		/// arrow or page hit steps by SmallChange or LargeChange once per press, and a reset hit
		/// raises ResetChanged. The pressed state is set before the step, so its StyleChanged comes
		/// first.
		/// </summary>
		public bool MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{

			if (e.Button != System.Windows.Forms.MouseButtons.Left)
				return false;

			switch (HitTest(new PointF(e.X, e.Y)))
			{
				case ScrollState.Thumb:
					
					Dragging = true;
					if (type == AxisTypes.Horizontal)
						OldMousePosition = e.X;
					else
						OldMousePosition = e.Y;
					ThumbState = ThumbState.Pressed;
					break;
				case ScrollState.IncreaseArrow:
					StopArrowState = ArrowState.Pressed;
					IncreaseSmallValue();
					break;
				case ScrollState.DecreaseArrow:
					StartArrowState = ArrowState.Pressed;
					DecreaseSmallValue();
					break;
				case ScrollState.PageIncrease:
					StopPageState = ArrowState.Pressed;
					IncreaseLargeValue();
					break;
				case ScrollState.PageDecrease:
					StartPageState = ArrowState.Pressed;
					DecreaseLargeValue();
					break;
				case ScrollState.Reset:
					ResetState = ResetState.Pressed;
					Reset();
					break;
			}

			return true;
		}
		/// <summary>
		/// Any left-button release ends a drag and returns every part to Normal, wherever the
		/// pointer is.
		/// </summary>
		public bool MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button != System.Windows.Forms.MouseButtons.Left)
				return false;

			Dragging = false;
			if (ThumbState != ThumbState.Normal)
				ThumbState = ThumbState.Normal;

			if (StopArrowState != ArrowState.Normal)
				StopArrowState = ArrowState.Normal;
			if (StartArrowState != ArrowState.Normal)
				StartArrowState = ArrowState.Normal;
			if (StopPageState != ArrowState.Normal)
				StopPageState = ArrowState.Normal;
			if (StartPageState != ArrowState.Normal)
				StartPageState = ArrowState.Normal;
			if (ResetState != ResetState.Normal)
				ResetState = ResetState.Normal;

			return true;
		}
		/// <summary>
		/// Acts only while dragging. The return value tells the caller whether the move was used.
		/// </summary>
		public bool MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (Dragging)
			{

				if (type == AxisTypes.Horizontal)
					UpdateMousePosition(e.X);
				else
					UpdateMousePosition(e.Y);

				return true;
			}
			else
				return false;
		}
		/// <summary>
		/// Turns drag distance into SmallChange steps. t is the thumb length in pixels divided by
		/// LargeChange, so it is pixels per value unit. A step is taken only when the pointer has
		/// moved strictly more than t since the last step. With a 50-pixel thumb and LargeChange
		/// 10, t is 5: moving 6 pixels steps once and re-bases OldMousePosition, while moving 5
		/// does nothing. Each call takes at most one step, however far the pointer moved.
		/// </summary>
		private void UpdateMousePosition(int newMousePoint)
		{
			float t = GetThumbBound(type).Width;			
			if (type == AxisTypes.Vertical)
				t = GetThumbBound(type).Height;
			t /= largechangedValue;

			if (type == AxisTypes.Horizontal)
			{
				if (newMousePoint > OldMousePosition)
				{
					if (newMousePoint - OldMousePosition > t)
					{
						IncreaseSmallValue();
						OldMousePosition = newMousePoint;
					}
				}
				else if (newMousePoint < OldMousePosition)
				{
					if (OldMousePosition - newMousePoint > t)
					{
						DecreaseSmallValue();
						OldMousePosition = newMousePoint;
					}
				}
			}
			else
			{
				// On a vertical bar the value grows upward, because the thumb is placed from the
				// bottom, so moving the pointer up (smaller Y) increases it.
				if (newMousePoint < OldMousePosition)
				{
					if (OldMousePosition - newMousePoint > t)
					{
						IncreaseSmallValue();
						OldMousePosition = newMousePoint;
					}
				}
				else if (newMousePoint > OldMousePosition)
				{
					if (newMousePoint - OldMousePosition > t)
					{
						DecreaseSmallValue();
						OldMousePosition = newMousePoint;
					}
				}
			}
		}
		/// <summary>
		/// Parts are tested in a fixed order: arrows, pages, thumb, then reset, and the first
		/// rectangle that contains the point wins. A page rectangle is empty at its end of the
		/// range, so no click can land in it. A point outside every part gives None.
		/// </summary>
		private ScrollState HitTest(PointF point)
		{
			if (GetSmallChangedBound(true, type).Contains(point))
			{
				return ScrollState.DecreaseArrow;
			}
			else if (GetSmallChangedBound(false, type).Contains(point))
			{
				return ScrollState.IncreaseArrow;
			}
			else if (GetPageBound(true, type).Contains(point))
			{
				return ScrollState.PageDecrease;
			}
			else if (GetPageBound(false, type).Contains(point))
			{
				return ScrollState.PageIncrease;
			}
			else if (GetThumbBound(type).Contains(point))
			{
				return ScrollState.Thumb;
			}
			else if (GetResetBound(type).Contains(point))
			{
				return ScrollState.Reset;
			}
			else
				return ScrollState.None;
		}
		#endregion
		#region Public Method
		/// <summary>
		/// Moves to minimum and reports ScrollEventType.First through DecreaseChanged with the
		/// resulting value. The event fires even when Value was already minimum and the setter
		/// ignored the assignment.
		/// </summary>
		protected virtual void First()
		{
			Value = minimum;
			ScrollEventArgs e = new ScrollEventArgs(ScrollEventType.First, scrollvalue);
			OnDecreaseValue(e);
		}
		/// <summary>
		/// Targets maximum - LargeChange, the highest value at which the whole thumb still fits.
		/// For a range of 0 to 100 with LargeChange 10 that is 90.
		/// </summary>
		protected virtual void Last()
		{
			Value = maximum - largechangedValue;
			ScrollEventArgs e = new ScrollEventArgs(ScrollEventType.Last, scrollvalue);
			OnIncreaseValue(e);
		}
		protected virtual void IncreaseSmallValue()
		{
			// Steps only if the result stays at or below maximum - LargeChange, with no clamping.
			// From 88 with SmallChange 5 and a top of 90, no step is taken, so the thumb stops
			// short of the end.
			if (scrollvalue + smallchangedValue <= maximum - largechangedValue)
			{
				Value += smallchangedValue;
				ScrollEventArgs e = new ScrollEventArgs(ScrollEventType.SmallIncrement, scrollvalue);
				OnIncreaseValue(e);
			}
		}
		protected virtual void DecreaseSmallValue()
		{
			// Steps only if the result stays at or above minimum, with no clamping. The event
			// carries the value after the step.
			if (scrollvalue - smallchangedValue >= minimum)
			{
				Value -= smallchangedValue;
				ScrollEventArgs e = new ScrollEventArgs(ScrollEventType.SmallDecrement, scrollvalue);
				OnDecreaseValue(e);
			}

		}
		protected virtual void IncreaseLargeValue()
		{
			// A full page is taken only while value + 2 × LargeChange is below maximum; otherwise
			// the value jumps to Last. For 0 to 100 with LargeChange 10, 70 goes to 80 (70 + 20 <
			// 100), but from 80 the sum equals 100, so Last sets 90.
			if (scrollvalue + largechangedValue * 2 < maximum)
			{
				Value += largechangedValue;
				ScrollEventArgs e = new ScrollEventArgs(ScrollEventType.LargeIncrement, scrollvalue);
				OnIncreaseValue(e);
			}
			else
			{
				if (scrollvalue < maximum)
					Last();
			}

		}
		protected virtual void DecreaseLargeValue()
		{
			// Mirrors the increase rule: a full page step is taken only while value -
			// LargeChange stays above minimum. Otherwise the value jumps to First.
			if (scrollvalue  - largechangedValue > minimum)
			{
				// With minimum 0 and LargeChange 10, a value of 15 steps to 5, a value of 10 jumps
				// to 0 through First, and at 0 nothing happens.
				Value -= largechangedValue;
				ScrollEventArgs e = new ScrollEventArgs(ScrollEventType.LargeDecrement, scrollvalue);
				OnDecreaseValue(e);

			}
			else if (scrollvalue > minimum)
				First();
		}
		/// <summary>
		/// Only raises ResetChanged. Value is not changed here, so subscribers decide what a reset
		/// means.
		/// </summary>
		protected virtual void Reset()
		{
			
				if (ResetChanged != null) 
					ResetChanged(this, EventArgs.Empty);
		}
		
		/// <summary>
		/// Writes the state fields directly, so only the reset state, which goes through its
		/// property, can raise StyleChanged. Visible raises StyleChanged right after in any case.
		/// </summary>
		private void ReSetProperty()
		{
			Dragging = false;
			thumbState = ThumbState.Normal;  
			stopArrowState = ArrowState.Normal;
			startArrowState = ArrowState.Normal;
			stopPageState = ArrowState.Normal;
			startPageState = ArrowState.Normal;
			ResetState = ResetState.Normal;
		}

		/// <summary>
		/// Lets a host reserve room for the bar only while it is shown.
		/// </summary>
		public int GetSize()
		{
			if (visible)
				return size;
			else
				return 0;
		}
		
		/// <summary>
		/// Does nothing while hidden. Both layout paths paint the same parts in the same order,
		/// background first and thumb last, so the thumb sits on top of a highlighted page region.
		/// </summary>
		public void DrawScrollBar(Graphics g)
		{
			if (!visible)
				return;
			if (type == AxisTypes.Horizontal)
				DrawHorizontalScrollBar(g);
			else
				DrawVerticalScrollBar(g);
		}
	

		protected void DrawHorizontalScrollBar(Graphics g)
		{
			Valdezo.Utils.Debug.MDebug.Log(" ( ScrollBar ) DrawHorizontalScrollBar " + thumbState.ToString());
			DrawScrollBackground(g);
			DrawResetButtom(g);
			DrawArrowButtom(g);
			DrawPage(g);
			DrawThumb(g, thumbState);
		}
		protected void DrawVerticalScrollBar(Graphics g)
		{
			Valdezo.Utils.Debug.MDebug.Log(" ( ScrollBar ) DrawVerticalScrollBar "+thumbState.ToString());
			DrawScrollBackground(g);
			DrawResetButtom(g);
			DrawArrowButtom(g);
			DrawPage(g);
			DrawThumb(g, thumbState);
		}
		private SolidBrush GetBrush()
		{
			return new SolidBrush(backColor);
		}
		/// <summary>
		/// The bar is a strip size thick, along the top edge of bound when horizontal and along its
		/// right edge when vertical. Every part rectangle uses the same placement.
		/// </summary>
		private RectangleF GetBound()
		{
			if (type == AxisTypes.Horizontal)
				return new RectangleF(bound.Location.X, bound.Location.Y, bound.Width, size); 
			else
				return new RectangleF(bound.Right - size, bound.Location.Y, size, bound.Height); 
		}
		private  void DrawScrollBackground(Graphics g)
		{
			SolidBrush brush  = new SolidBrush(backColor);
			Pen pen = new Pen(foreColor);
			g.FillRectangle(brush, Rectangle.Round( GetBound() ));	
			g.DrawRectangle(pen, Rectangle.Round( GetBound() ));
		
			pen.Dispose();
			brush.Dispose();
		}
		/// <summary>
		/// Paints both arrow buttons as foreColor boxes holding a triangle in the HotTrack colour,
		/// or in pressColor while that arrow is pressed. One hot brush serves both buttons, so its
		/// colour is set again before the second triangle.
		/// </summary>
		private  void DrawArrowButtom(Graphics g)
		{
			SolidBrush brush  = new SolidBrush(foreColor);
			SolidBrush hotbrush  = new SolidBrush(Color.FromKnownColor(KnownColor.HotTrack));
			Pen pen = new Pen(foreColor);
			Rectangle rect = Rectangle.Round(GetSmallChangedBound(true, type));	
			g.FillRectangle(brush, rect);	
			if (StartArrowState == ArrowState.Normal)
				g.FillPolygon(hotbrush, GetSmallChangedArrow(true, type, rect));
			else if (StartArrowState == ArrowState.Pressed)
			{
				hotbrush.Color = pressColor;
				g.FillPolygon(hotbrush, GetSmallChangedArrow(true, type, rect));
			}
			g.DrawRectangle(pen, rect);

			
			rect = Rectangle.Round(GetSmallChangedBound(false, type));	
			g.FillRectangle(brush, rect);	
			if (StopArrowState == ArrowState.Normal)
			{
				hotbrush.Color = Color.FromKnownColor(KnownColor.HotTrack);
				g.FillPolygon(hotbrush, GetSmallChangedArrow(false, type, rect));
			}
			else if (StopArrowState == ArrowState.Pressed)
			{
				hotbrush.Color = pressColor;
				g.FillPolygon(hotbrush, GetSmallChangedArrow(false, type, rect));
			}
			g.DrawRectangle(pen, rect);
			
			hotbrush.Dispose();
			pen.Dispose();
			brush.Dispose();
		}
		/// <summary>
		/// Builds a triangle inset by the value of two from the button's edges, pointing toward the
		/// end its button moves to. On a horizontal bar the start arrow points left and the stop
		/// arrow right; on a vertical bar the start arrow points down and the stop arrow up.
		/// </summary>
		private PointF[] GetSmallChangedArrow(bool start, AxisTypes type, RectangleF bound)
		{
			float two = 1f;
			if (type == AxisTypes.Horizontal)
			{
				if (start)
				{
					PointF [] points = new PointF[3];
					points[0] = new PointF(bound.Left + two, (bound.Top + bound.Bottom) / 2);
					points[1] = new PointF(bound.Right  - two, bound.Top + two);
					points[2] = new PointF(bound.Right  - two, bound.Bottom - two);
					return points;
				}
				else
				{
					PointF [] points = new PointF[3];
					points[0] = new PointF(bound.Right  - two, (bound.Top + bound.Bottom)/2);
					points[1] = new PointF(bound.Left + two, bound.Top + two);
					points[2] = new PointF(bound.Left + two, bound.Bottom - two);
					return points;
				}
			}
			else
			{
				if (start)
				{
					PointF [] points = new PointF[3];
					points[0] = new PointF((bound.Left + bound.Right) / 2, bound.Bottom - two);
					points[1] = new PointF(bound.Left + two, bound.Top + two);
					points[2] = new PointF(bound.Right - two, bound.Top + two);
					return points;
				}
				else
				{
					PointF [] points = new PointF[3];
					points[0] = new PointF((bound.Left + bound.Right) / 2, bound.Top + two);
					points[1] = new PointF(bound.Left + two, bound.Bottom - two);
					points[2] = new PointF(bound.Right - two, bound.Bottom - two);
					return points;
				}
			}
		}
		/// <summary>
		/// The fixed region at the start end holds the reset button and the decrease arrow. The
		/// start end is the left of a horizontal bar but the bottom of a vertical one, matching
		/// GetSmallChangedBound and GetResetBound.
		/// </summary>
		private SizeF GetStartBound(AxisTypes type)
		{
			if (type == AxisTypes.Horizontal)
				return new SizeF (this.arrowSize.Width + this.resetSize.Width, size);
			else
				return new SizeF (size, this.arrowSize.Height + this.resetSize.Height);
		}
		/// <summary>
		/// Only the increase arrow sits at the stop end, which is the right of a horizontal bar or
		/// the top of a vertical one.
		/// </summary>
		private SizeF GetStopBound(AxisTypes type)
		{
			if (type == AxisTypes.Horizontal)
				return new SizeF (this.arrowSize.Width, size);
			else
				return new SizeF (size, this.arrowSize.Height);
		}
		/// <summary>
		/// The start page runs from the end of the start region to the thumb, and the stop page
		/// from the thumb to the stop arrow. Example: a horizontal bound from 0 to 200 with reset
		/// and arrow widths of 20 puts the end of the start region at 40, so a thumb at left 70
		/// gives a start page from 40 to 70.
		/// </summary>
		private RectangleF GetPageBound(bool start, AxisTypes type)
		{
			if (type == AxisTypes.Horizontal)
			{
				if (start)
				{
					if (scrollvalue <= minimum)
						return Rectangle.Empty;
					else
						return new RectangleF(bound.Left + GetStartBound(this.type).Width, bound.Top, GetThumbBound(type).Left - bound.Left  - GetStartBound(this.type).Width, size);
				}
				else
				{
					if (scrollvalue >= maximum)
						return Rectangle.Empty;
					else
					{
						float width = bound.Right - GetStopBound(this.type).Width - GetThumbBound(type).Right;
						return new RectangleF(GetThumbBound(type).Right, bound.Top, width, size);
					}
				}
			}
			else
			{
				if (start)
				{
					if (scrollvalue <= minimum)
						return Rectangle.Empty;
					else
						return new RectangleF(bound.Right - size, GetThumbBound(type).Bottom, size, bound.Bottom - GetStartBound(this.type).Height - GetThumbBound(type).Bottom);
				}
				else
				{
					if (scrollvalue >= maximum)
						return Rectangle.Empty;
					else
						return new RectangleF(bound.Right - size, bound.Top + GetStopBound(this.type).Height, size, GetThumbBound(type).Top - GetStopBound(this.type).Height - bound.Top);
				}
			}
		}
		/// <summary>
		/// Horizontal: the decrease arrow sits just right of the reset button and the increase
		/// arrow at the right edge. Vertical: the decrease arrow sits just above the reset button
		/// at the bottom and the increase arrow at the top.
		/// </summary>
		private RectangleF GetSmallChangedBound(bool start, AxisTypes type)
		{

			if (type == AxisTypes.Horizontal)
			{
				if (start)
					return new RectangleF(bound.Left + resetSize.Width, bound.Top, arrowSize.Width, size); 
				else
					return new RectangleF(bound.Right - arrowSize.Width, bound.Top, arrowSize.Width, size); 
			}
			else
			{
				if (start)
					return new RectangleF(bound.Right - size, bound.Bottom - arrowSize.Height - resetSize.Height, size, arrowSize.Height); 
				else
					return new RectangleF(bound.Right - size, bound.Location.Y, size, arrowSize.Height); 
			}
		}
		/// <summary>
		/// The reset button is at the far start end: the left edge of a horizontal bar or the
		/// bottom of a vertical one.
		/// </summary>
		private RectangleF GetResetBound(AxisTypes type)
		{
			if (type == AxisTypes.Horizontal)
				return new RectangleF(bound.Left, bound.Top, resetSize.Width, size);
			else 
				return new RectangleF(bound.Right - size, bound.Bottom - resetSize.Height, size, resetSize.Height ); 
		}
		private void DrawResetButtom(Graphics g)
		{
			SolidBrush brush  = new SolidBrush(backColor);
			SolidBrush hotbrush  = new SolidBrush(Color.Red );
			RectangleF rect = GetResetBound(type);
			// Inflating by negative sizes shrinks the box by 10 percent of its width and height on
			// each side, so the red circle (pressColor while pressed) fills 80 percent of the
			// reset box.
			SizeF inde = new SizeF(- rect.Width *0.1f, - rect.Height * 0.1f);
			if (ResetState == ResetState.Normal)
			{
				g.FillRectangle(brush, rect);	
				rect.Inflate(inde);
				g.FillEllipse(hotbrush, rect);
			}
			else if (ResetState == ResetState.Pressed)
			{
				hotbrush.Color = pressColor;
				g.FillRectangle(brush, rect);	
				rect.Inflate(inde);
				g.FillEllipse(hotbrush, rect);
			}
			hotbrush.Dispose();
			brush.Dispose();
		}
		/// <summary>
		/// Only a pressed page region is painted, and only one of them, with the start page checked
		/// first. An unpressed page shows the background.
		/// </summary>
		private void DrawPage(Graphics g)
		{
			if (StartPageState == ArrowState.Pressed)
			{
				SolidBrush brush  = new SolidBrush(pressColor);
				g.FillRectangle(brush, GetPageBound(true, type));
				brush.Dispose();
				return;
			}
			else if ( StopPageState == ArrowState.Pressed)
			{
				SolidBrush brush  = new SolidBrush(pressColor);
				g.FillRectangle(brush, GetPageBound(false, type));	
				brush.Dispose();
				return;
			}
		}
		private void DrawThumb(Graphics g, ThumbState state)
		{
			Rectangle rect = Rectangle.Round(GetThumbBound(type));	
			SolidBrush brush  = new SolidBrush(foreColor);
			if ( state == ThumbState.Normal)
				g.FillRectangle(brush, rect);		
			else if (state == ThumbState.Hot)
			{
				brush.Color = Color.FromKnownColor(KnownColor.HotTrack);
				g.FillRectangle(brush, rect);
			}
			else if (state == ThumbState.Pressed)
			{
				brush.Color = pressColor ;
				g.FillRectangle(brush, rect);		
			}
			brush.Dispose();
		}
		/// <summary>
		/// factor is pixels per value unit along the free track between the start and stop regions.
		/// The thumb begins (Value - Minimum) × factor past the start region, is LargeChange ×
		/// factor long, and is inset across the axis by 20 percent of size. With width 200, a start
		/// region of 40, a stop region of 20 and a range of 0 to 100, factor is 1.4, so Value 30
		/// and LargeChange 10 put the thumb at 82, 14 pixels long. A vertical thumb is measured
		/// upward from the start region at the bottom.
		/// </summary>
		private RectangleF GetThumbBound(AxisTypes type)
		{
			float thumbSize = GetThumbSize(type);
			float width = size * 0.2f;
			float factor = maximum - minimum;
			if (type == AxisTypes.Horizontal)
			{
				factor = (bound.Width - ( GetStartBound(this.type).Width + GetStopBound(this.type).Width)) / factor;
				return new RectangleF(bound.Left + GetStartBound(this.type).Width + GetScrollValue() * factor,
					bound.Top + width, 
					thumbSize * factor, 
					size - (float)width * 2.0f); 
			}
			else
			{
				factor = (bound.Height - (GetStartBound(this.type).Height + GetStopBound(this.type).Height)) / factor;
				return new RectangleF(bound.Right - size + width,
					bound.Bottom - GetStartBound(this.type).Height - GetScrollValue() * factor - thumbSize * factor, 
					size - width * 2.0f ,
					thumbSize * factor);
			}
		}
		private float GetScrollValue()
		{
			return scrollvalue - minimum;
		}
		private float GetThumbSize(AxisTypes type)
		{
			// Yields LargeChange as the thumb length in value units, or 0 when LargeChange or the
			// range is zero.
			if (largechangedValue == 0 || (maximum - minimum) == 0)
				return 0;
			
			return largechangedValue;
		}
		/// <summary>
		/// Under the ShouldSerialize naming pattern of System.ComponentModel, these methods report
		/// LargeChange, SmallChange and Value as worth serializing only while the bar is visible.
		/// </summary>
		private bool ShouldSerializeLargeChange()
		{
			return visible;
		}
		private bool ShouldSerializeSmallChange()
		{
			return visible;
		}
		private bool ShouldSerializeValue()
		{
			return visible;
		}
		#endregion
	}
}
