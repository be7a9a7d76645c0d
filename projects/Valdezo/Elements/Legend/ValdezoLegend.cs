/*
 * A Windows Forms control that paints a chart legend, either as a grid of symbol-and-text items or
 * as one large HLOC, candle or surface symbol. Its settings live in a ValdezoLegendStyle.
 * BindStyle's handlers copy the style's dock position, location, size, visibility and tooltip flag
 * onto the control, and OnLocationChanged and OnSizeChanged copy the control's values back. On
 * each paint, Draw runs a Layout method that picks a cell size and count and sets downFirst, then
 * a start-position helper, then DrawItems or DrawSingleItem. DrawItem registers each symbol's
 * bounds with the LegendToolTip, which the mouse handlers later hit-test to raise
 * LegendItemClicked.
 */
namespace Valdezo.Elements.Legend
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Runtime.InteropServices;
	using Valdezo.Glib;
	using Valdezo.Elements;
	using Valdezo.Glib.Drawing;
	using Valdezo.Glib.Styles;
	using Valdezo.Glib.Container;
	using Valdezo.Glib.Container.Layout;
	using Valdezo.Elements.ToolTip;

	[DesignTimeVisible(false)]
	[ToolboxItem(false)]
	public class ValdezoLegend : System.Windows.Forms.Control,ILegend,IElement,IDrawable
	{
		#region Local Variables
		/// <summary>
		/// True makes DrawItems fill each column top to bottom before moving right; false fills
		/// each row left to right before moving down. Only the Layout methods set it, so it holds
		/// the choice made by the last paint.
		/// </summary>
		bool downFirst=true;
		/// <summary>
		/// While this stays true, DrawItems does not clear the tooltip's hit-test entries before
		/// adding new ones.
		/// </summary>
		internal bool initState = true;
		private Position dockPosition;
		/// <summary>
		/// Multiplier on text height: GetLongerString makes each cell 10% taller than its text, and
		/// GetSymbolBound uses the extra 0.1 as the symbol's inset, so changing it moves both.
		/// </summary>
		private float herizontalSpan = 1.1f;
		/// <summary>
		/// Multiplier on cell width in GetLongerString; at 1.0 it leaves the width unchanged.
		/// </summary>
		private float verticalSpan = 1.0f;
		/// <summary>
		/// Single backing field read and written by both Style and LegendStyle.
		/// </summary>
		private ElementStyle legendStyle;
		private System.ComponentModel.Container components = null;
		private LegendToolTip legendToolTip;
		#endregion

		#region EventHandling
		[Description("Notify associated listeners that a mouse point on the legend has been clicked.")]
		[Category("Drill Down")]
		public event LegendHitTestEventHandler LegendItemClicked;
		#endregion EventHandling

		#region Public Events
		/// <summary>
		/// Occurs when legend visible changed.
		/// </summary>
		[Category("Behavior")]
		[Description("Occurs when legend visible changed.")]
		public event EventHandler LegendVisibleChanged;

		/// <summary>
		/// Occurs when legend style changed.
		/// </summary>
		[Category("Behavior")]
		[Description("Occurs when legend style changed.")]
		public event EventHandler ElementStyleChanged;

		#endregion

		#region Constructors
		/// <summary>
		/// Default constructor.
		/// </summary>
		/// <include file='Docs\Legend.xml' path='Docs/Constructor/Members[@name="Constructor"]/Default/*' />
		public ValdezoLegend()
		{
			//
			// Required for Windows.Forms Class Composition Designer support
			//
			InitializeComponent();

			//
			// Member initialization
			//
			this.SetStyle(ControlStyles.DoubleBuffer,true);
			this.SetStyle(ControlStyles.UserPaint, true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint,true);
			// Required before BackColor is set to Transparent at the end of the constructor, since
			// a standard Control rejects a transparent back color without this style.
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			this.SetStyle(ControlStyles.ResizeRedraw,true);

			//
			// Field initialization
			//
			this.legendStyle = new ValdezoLegendStyle();
			// The style must exist before its dock position is copied and before BindStyle
			// subscribes to its events.
			this.dockPosition = LegendStyle.DockPosition;
			this.legendStyle.StyleChanged +=new EventHandler(LegendStyleChanged);
			this.BindStyle();
			
			//
			//Other intialization
			//
			this.BackColor = Color.Transparent;
		}

		/// <summary>
		/// Subscribes the control to the current style's change events so each style change is
		/// applied to the control. The constructor calls it once; the Style and LegendStyle setters
		/// do not call it.
		/// </summary>
		internal void BindStyle()
		{
            this.LegendStyle.DockPositionChanged +=new EventHandler(LegendDockPositionChanged);
			this.LegendStyle.LocationChanged+=new EventHandler(LegendLocationChanged);
			this.LegendStyle.SizeChanged+=new EventHandler(LegendSizeChanged);
			this.LegendStyle.VisibleChanged+=new EventHandler(OnLegendVisibleChanged);
			this.LegendStyle.ToolTipActiveChanged+=new EventHandler(LegendToolTipActiveChanged);
		}
		#endregion

		#region Public Properties
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}

		/// <summary>
		/// Created on first access and tied to this control; DrawItem fills it with hit-test
		/// entries that the mouse handlers and HitTest read.
		/// </summary>
		public LegendToolTip ToolTip
		{
			get
			{
				if(legendToolTip==null)
				{
					legendToolTip = new LegendToolTip();
					legendToolTip.Control = this;
				}
				return legendToolTip;
			}
		}

		#endregion

		#region Public Properties
		/// <summary>
		/// LegendStyle casts the shared field to ValdezoLegendStyle, so if Style is given another
		/// ElementStyle type, LegendStyle's getter throws an InvalidCastException.
		/// </summary>
		public ElementStyle Style
		{
			get{return (ElementStyle)this.legendStyle;}
			set{this.legendStyle = (ElementStyle)value;}
		}
		public ValdezoLegendStyle LegendStyle
		{
			get{return (ValdezoLegendStyle)this.legendStyle;}
			set{this.legendStyle = value;}
		}

	
		#endregion

		#region Drawing code
		void IDrawable.Draw(Graphics g)
		{
			// Row starts at 1, and the Layout methods may overwrite it through ref. A value of 0
			// marks the single-symbol case; otherwise it counts columns when downFirst is true and
			// rows when it is false.
			int row = 1;
			SizeF itemSize = SizeF.Empty;
			int rowItems = 0;
			if(LegendStyle.CustomLegend)
			{
				itemSize = LayoutCustomItems(g,LegendStyle.Font,ref row);
				rowItems = GetRowItemCount(row,LegendStyle.CustomItems.Count);
			}
			else 
			{
				itemSize = LayoutItems(g,LegendStyle.Font,ref row);
				rowItems = GetRowItemCount(row,LegendStyle.Items.Count);
			}

			PointF startXY;
			RectangleF boundRect;
			// Both values at zero mark the single-symbol layout, whose bound is one cell.
			// Otherwise the bound spans row cells along one axis and rowItems along the other, and
			// downFirst swaps the axes. For example, downFirst with row 2, rowItems 3 and 80x22
			// cells gives a 160x66 bound.
			if(row == 0 && rowItems == 0)
				if(downFirst)
			{
				startXY = GetVerticalSingleItemStartPosition(this.Size,itemSize,LegendStyle.Alignment);
				boundRect = new RectangleF(startXY.X,startXY.Y,itemSize.Width,itemSize.Height);
			}
			else
			{
				startXY = GetHorizontalSingleItemStartPosition(this.Size,itemSize,LegendStyle.Alignment);
				boundRect = new RectangleF(startXY.X,startXY.Y,itemSize.Width,itemSize.Height);
			}
			else
				if(downFirst)
			{
				startXY = GetVerticalStartPosition(this.Size,row,rowItems,itemSize,LegendStyle.Alignment);
				boundRect = new RectangleF(startXY.X,startXY.Y,itemSize.Width*row,itemSize.Height *rowItems);		
			}
			else
			{
				startXY = GetHorizontalStartPosition(this.Size,row,rowItems,itemSize,LegendStyle.Alignment);
				boundRect =  new RectangleF(startXY.X,startXY.Y,itemSize.Width * rowItems,itemSize.Height*row);
			}
			
			RectangleF clientRect;
			// With an external border the background covers the whole control; otherwise it hugs
			// the laid-out items with a 6-pixel margin on each side.
			if(LegendStyle.Border == LegendBorder.External)
				clientRect = this.ClientRectangle;
			else 
			{
				clientRect = boundRect;
				clientRect.Inflate(6,6);
			}

			if(Style.BackgroundObject.IsDraw)
			{
				Style.BackgroundObject.FillObject.ApplyBackground(g,Style.BackgroundObject.Alpha,clientRect);
				// The border is drawn one pixel inside the filled area so its stroke stays within
				// the background.
				clientRect.Inflate(-1,-1);
				Style.BackgroundObject.BorderObject.ApplyBorder(g,Style.BackgroundObject.Alpha ,Rectangle.Round(clientRect));
			}
			// The single-symbol case draws only the first item's symbol, taken from whichever
			// collection is active.
			if(row == 0 && rowItems == 0)
				if(LegendStyle.CustomLegend)
				DrawSingleItem(g,itemSize,startXY,LegendStyle.CustomItems[0].Symbol,LegendStyle.CustomItems[0].SymbolColor);
			else
				DrawSingleItem(g,itemSize,startXY,LegendStyle.Items[0].Symbol,LegendStyle.Items[0].SymbolColor);
			else
				DrawItems(g,itemSize,row,rowItems,startXY,LegendStyle.CustomLegend);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Graphics g = e.Graphics;
			((IDrawable)this).Draw(g);
		}

		#endregion

		#region Overriding methods
		/// <summary>
		/// Docking position of the LegendControl
		/// </summary>
		public Position DockPosition
		{
			get{return this.dockPosition;}
			set
			{
				// UpdateDockPosition runs before the field changes because it needs the old
				// position, for example to reset the size when leaving Custom.
				if(this.dockPosition != value)
				{
					UpdateDockPosition(value,this.dockPosition);
					this.dockPosition = value;
					this.Refresh();
				}
			}
		}

		/// <summary>
		///     This property must be overridden in each subclass to
		///     return the Mgf equivalent for GDI+ Font property.
		/// </summary>
		public new Font Font
		{
			get{return base.Font;}
			set
			{
				if(base.Font != value)
				{
					base.Font = value;
					// Resize the legend to fit the new font
					UpdateDockPosition(this.dockPosition,this.dockPosition);
					base.OnFontChanged(EventArgs.Empty);
				}
			}
		}

		[DefaultValue(false)]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new bool Visible
		{
			get{return base.Visible;}
			set
			{
				if(base.Visible != value)
				{
					base.Visible = value;
					// Raised only when the value actually changes.
					if(this.LegendVisibleChanged != null)
						this.LegendVisibleChanged(this,EventArgs.Empty);
				}
			}
		}

		#endregion


		#region Delegate functions

		/// <summary>
		/// Updates the docking and anchoring of the control for a new position.
		/// </summary>
		/// <param name="position">The position</param>
		/// <param name="oldPosition">The old position</param>
		protected virtual void UpdateDockPosition(Position position, Position oldPosition)
		{
			// Layout is suspended so the Anchor, Size and Dock changes below are applied in one
			// pass at ResumeLayout.
			this.SuspendLayout();
			// Every non-Custom position is mapped onto DockStyle by name below, so a Position name
			// with no DockStyle counterpart makes Enum.Parse throw.
			if(position != Position.Custom)
			{
				/*
				 * If you set "Anchor" property after you set the "Dock" property,
				 * Your LegendControl will shrink when you change the font of it.
				 * This will cause mis-layout of this LegendControl.
				 * In order to fix this problem. I set the "Anchor" to its default value
				 * every time the position is not Custom mode.
				 */
				this.Anchor = AnchorStyles.None;

				// Leaving Custom moves the legend to the back of the z-order, which places it
				// first in docking order so it takes the parent's outer edge. A custom size is
				// also replaced by 80x80.
				if(oldPosition == Position.Custom)
				{
					//
					// Very silly, but it works!
					//
					this.SendToBack();
					this.Size = new Size(80,80);
				}
			
				// A Left or Right legend whose width is at least the parent's width divided by 0.7
				// (about 1.43 times the parent) is reset to 80x80, and Top or Bottom does the same
				// with height. For example, a 700-pixel-wide parent resets a Left legend that is
				// 1000 pixels or wider.
				if(this.Parent != null)
					if((position == Position.Left || position == Position.Right) && this.Size.Width >= this.Parent.Size.Width/0.7)
						this.Size = new Size(80,80);
					else if((position == Position.Top || position == Position.Bottom) && this.Size.Height >= this.Parent.Size.Height/0.7)
						this.Size = new Size(80,80);

				/*
				 * The position converts to DockStyle by its name.
				 * The custom position is handled in the following else statement.
				 */
				this.Dock = (DockStyle)Enum.Parse(typeof(DockStyle),position.ToString());
			}
			else
			{
				// Custom mode undocks the legend, brings it in front of its siblings and anchors
				// it to the top-right.
				this.Dock = DockStyle.None;
				this.BringToFront();
				// A legend with no size, or one sitting at the origin, is placed at 70% of the
				// parent's width and 20% of its height with an 80x80 size. For example, a 500x300
				// parent gives (350, 60). The values are written to the style, and BindStyle's
				// handlers copy them to the control. This path reads Parent, so a parent must be
				// set.
				if(this.Size.IsEmpty || this.Location.IsEmpty)
				{
					LegendStyle.Location = new Point((int)(this.Parent.Size.Width * 0.7f),(int)(this.Parent.Size.Height * 0.2f));
					LegendStyle.Size = new Size(80,80);
				}
				this.Anchor = AnchorStyles.Right | AnchorStyles.Top;
			}
			this.ResumeLayout(true);
		}

		/// <summary>
		/// Takes the legend items sent by a chart.
		/// </summary>
		/// <param name="sender">The sender. Who callback this function.</param>
		/// <param name="liea">The argument.</param>
		public void LegendRespone(Object sender,LegendItemsEventArgs liea)
		{
			// A custom legend keeps its own CustomItems, so the chart's items are ignored and only
			// a repaint follows. A null argument or the shared EventArgs.Empty instance clears the
			// standard items.
			if(!LegendStyle.CustomLegend)
			{
				if(liea== null || liea == System.EventArgs.Empty)
				{
					LegendStyle.Items.Clear();
					this.Invalidate();
					return;
				}
				
				LegendStyle.Items = liea.Items;
			}
			this.Invalidate();
		}
		#endregion

		#region Private functions
		/// <summary>
		/// Draw the single items
		/// </summary>
		/// <param name="g">Drawing Object</param>
		/// <param name="itemSize">Item size</param>
		/// <param name="startXY">Start point</param>
		private void DrawSingleItem(Graphics g, SizeF itemSize,PointF startXY,LegendSymbol symbol,Color fillColor)
		{
			// Only HLOC, Candle and Surface have a drawing here; any other symbol draws nothing.
			// Surface always reads its colors and value range from the first standard item.
			if(symbol == LegendSymbol.HLOC)
				DrawingUtils.DrawHLOCLegend(g,new RectangleF(startXY,itemSize),fillColor,LegendStyle.ForeColor,LegendStyle.Font);
			else if(symbol == LegendSymbol.Candle)
				DrawingUtils.DrawCandleLegend(g,new RectangleF(startXY,itemSize),fillColor,LegendStyle.ForeColor,LegendStyle.Font);
			else if(symbol == LegendSymbol.Surface)
				DrawingUtils.DrawSurfaceLegend(g,new RectangleF(startXY,itemSize),LegendStyle.Items[0].SymbolColors,LegendStyle.Items[0].MinimumValue,LegendStyle.Items[0].MaximumValue,LegendStyle.DockPosition,LegendStyle.ForeColor,LegendStyle.Font);
		}

		/// <summary>
		/// Draw multiple items.
		/// </summary>
		/// <param name="g">Drawing object</param>
		/// <param name="itemSize">item size</param>
		/// <param name="row">total row</param>
		/// <param name="rowItems">total itmes in a row</param>
		/// <param name="startXY">the start point</param>
		/// <param name="customLegend">whether its custom colored items</param>
		private void DrawItems(Graphics g,SizeF itemSize, int row,int rowItems,PointF startXY,bool customLegend)
		{
			// When initState is false, the previous paint's hit-test entries are dropped, and
			// DrawItem adds fresh ones for each drawn item.
			if(!initState)
				this.ToolTip.Clear();
			
			float xoff = 0f;
			float yoff = 0f;

			RectangleF rect;
			int itemcount = 0;
			// In column-first fill, the outer loop steps x by one cell width for each of the row
			// columns, and the inner loop stacks rowItems cells downward; the else branch swaps
			// the axes. The index i*rowItems+j always equals itemcount, and cells beyond the item
			// count are skipped but still counted.
			if(downFirst)
			{
				rect = new RectangleF(startXY.X+xoff,startXY.Y+yoff,itemSize.Width,itemSize.Height);
				for(int i=0;i<row;i++)
				{
					yoff = 0f;
					for(int j=0;j<rowItems;j++)
					{
						rect.X = startXY.X + xoff;
						rect.Y = startXY.Y + yoff;
						if(customLegend)
						{
							if(itemcount < LegendStyle.CustomItems.Count)
								DrawItem(g,i*rowItems+j,LegendStyle.CustomItems[itemcount],rect);
						}
						else
						{
							if(itemcount < LegendStyle.Items.Count)
								DrawItem(g,i*rowItems+j,LegendStyle.Items[itemcount],rect);
						}
						itemcount++;
						yoff += itemSize.Height;
					}
					xoff += itemSize.Width;

				}
			}
			else
			{
				rect = new RectangleF(startXY.X+xoff,startXY.Y+yoff,itemSize.Width,itemSize.Height);
				for(int i=0;i<row;i++)
				{
					xoff = 0f;
					for(int j=0;j<rowItems;j++)
					{
						rect.X = startXY.X + xoff;
						rect.Y = startXY.Y + yoff;
						if(customLegend)
						{
							if(itemcount < LegendStyle.CustomItems.Count)
								DrawItem(g,i*rowItems+j,LegendStyle.CustomItems[itemcount],rect);
						}
						else
						{
							if(itemcount < LegendStyle.Items.Count)
								DrawItem(g,i*rowItems+j,LegendStyle.Items[itemcount],rect);
						}
						itemcount++;
						xoff += itemSize.Width;
					}
					yoff += itemSize.Height;
				}
			}
		}

		/// <summary>
		/// Draw a single item, which Only contains a symbol and a text string.
		/// </summary>
		/// <param name="g">Drawing object</param>
		/// <param name="item">item</param>
		/// <param name="bound">bounds</param>
		private void DrawItem(Graphics g,int index, LegendItem item,RectangleF bound)
		{
			RectangleF symBound = GetSymbolBound(g,bound,item.Text);

			DrawingUtils.DrawLegendSymbol(g,symBound,item);

			// The tooltip shows a nonzero value as a general-format percentage, so 12.5 gives
			// "12.5 %"; a zero value shows the item text instead. HitTest later matches against
			// symBound.
			if(item.Value != 0)
				this.ToolTip.Add(new LegendHitTestInfo(symBound,index,item.Text,item.Value.ToString("G") + " %"));
			else
				this.ToolTip.Add(new LegendHitTestInfo(symBound,index,item.Text,item.Text));

			SolidBrush brush = new SolidBrush(LegendStyle.ForeColor);
			StringFormat strf = new StringFormat();
			strf.Alignment = StringAlignment.Near;
			strf.LineAlignment = StringAlignment.Center;
			// The text starts after the symbol plus its left inset on both sides and is vertically
			// centred on the symbol. For example, bound.X 0 with a symbol at X 2 and width 16 puts
			// the text at x 20.
			g.DrawString(item.Text,LegendStyle.Font,brush,new PointF(bound.X + symBound.Width+(symBound.X-bound.X)*2,(symBound.Top + symBound.Bottom)/2),strf);
			brush.Dispose();
		}

		/// <summary>
		/// Get the symbol's bound, according to the text, bound for a item.
		/// </summary>
		/// <param name="g">Drawing object</param>
		/// <param name="bound">Item bound</param>
		/// <param name="text">Displaying text</param>
		/// <returns>Symbol's symbol</returns>
		private RectangleF GetSymbolBound(Graphics g,RectangleF bound, string text)
		{
			// The symbol is a square sized from the text's line height minus an inset on each
			// side. A height of 20 gives an inset of 2 and a 16x16 square that sits 2 pixels in
			// from the left, centred vertically in the cell.
			float diameter = g.MeasureString(text,LegendStyle.Font).Height;
			float xoff = diameter*(herizontalSpan-1);
			return new RectangleF(bound.X+xoff,bound.Y+bound.Height/2-diameter/2+xoff,diameter-xoff*2,diameter-xoff*2);
		}


		// if it is custom colored legend, calculate the item bounds
		private SizeF LayoutCustomItems(Graphics g,Font font,ref int row)
		{
			SizeF itemSize = SizeF.Empty;
			// Only the first item decides the layout. HLOC and Candle take the single-symbol path,
			// with one cell from GetSingleItemBound and row 0. Top and Bottom docks spread that
			// cell horizontally; all other docks spread it vertically.
			if(LegendStyle.CustomItems[0].Symbol == LegendSymbol.HLOC || LegendStyle.CustomItems[0].Symbol == LegendSymbol.Candle)
			{
				itemSize = this.GetSingleItemBound(this.Width,this.Height);
				if(LegendStyle.DockPosition == Position.Bottom || LegendStyle.DockPosition == Position.Top)
					downFirst = false;
				else
					downFirst = true;
				row = 0;
			}
			else
			{
				SizeF longerStringSize = GetLongerString(g,font,LegendStyle.CustomItems);
				try
				{
					// Each bound search starts its ref count at 0 and increases it until the cells
					// fit. Custom and Left/Right count columns filled top to bottom, while
					// Top/Bottom count rows filled left to right. Any other dock position leaves
					// itemSize empty and row unchanged.
					if(LegendStyle.DockPosition  == Position.Custom)
					{
						// default is vertical filled and horizontal scrolled mode
						itemSize = this.GetCustomItemBound(this.Width,this.Height,longerStringSize,LegendStyle.CustomItems.Count,0,ref row);
						downFirst = true;
					}
					else if(LegendStyle.DockPosition  == Position.Left || LegendStyle.DockPosition  == Position.Right)
					{
						itemSize = this.GetHorizontalItemBound(this.Width,this.Height,longerStringSize,LegendStyle.CustomItems.Count,0,ref row);
						downFirst = true;
					}
					else if(LegendStyle.DockPosition  == Position.Bottom || LegendStyle.DockPosition  == Position.Top)
					{
						itemSize = this.GetVerticalItemBound(this.Width,this.Height,longerStringSize,LegendStyle.CustomItems.Count,0,ref row);
						downFirst = false;
					}
				}
				catch
				{
					// If the search throws, the layout falls back to one unstretched cell sized to
					// the widest text.
					itemSize = longerStringSize;
				}
			}
			return itemSize;
		}

		// layout the items
		private SizeF LayoutItems(Graphics g,Font font,ref int row)
		{
			SizeF itemSize = SizeF.Empty;
			// Unlike LayoutCustomItems, Surface also takes the single-symbol path here.
			if(LegendStyle.Items[0].Symbol == LegendSymbol.HLOC || LegendStyle.Items[0].Symbol == LegendSymbol.Candle|| LegendStyle.Items[0].Symbol == LegendSymbol.Surface)
			{
				itemSize = this.GetSingleItemBound(this.Width,this.Height);
				if(LegendStyle.DockPosition == Position.Bottom || LegendStyle.DockPosition == Position.Top)
					downFirst = false;
				else
					downFirst = true;
				row = 0;
			}
			else
			{
				SizeF longerStringSize = GetLongerString(g,font,LegendStyle.Items);
				try
				{
					// The search and fill direction are chosen the same way as in
					// LayoutCustomItems.
					if(LegendStyle.DockPosition  == Position.Custom)
					{
						// default is vertical filled and horizontal scrolled mode
						itemSize = this.GetCustomItemBound(this.Width,this.Height,longerStringSize,LegendStyle.Items.Count,0,ref row);
						downFirst = true;
					}
					else if(LegendStyle.DockPosition  == Position.Left || LegendStyle.DockPosition  == Position.Right)
					{
						itemSize = this.GetHorizontalItemBound(this.Width,this.Height,longerStringSize,LegendStyle.Items.Count,0,ref row);
						downFirst = true;
					}
					else if(LegendStyle.DockPosition  == Position.Bottom || LegendStyle.DockPosition  == Position.Top)
					{
						itemSize = this.GetVerticalItemBound(this.Width,this.Height,longerStringSize,LegendStyle.Items.Count,0,ref row);
						downFirst = false;
					}
				}
				catch
				{
					itemSize = longerStringSize;
				}
			}
			return itemSize;
		}

		// Special layout for  single item. layout the item, its bound must 
		// contain the both the symbol and the text string.
		private SizeF GetSingleItemBound(float width, float height)
		{
			// A landscape control gets half the width, capped at 130, by height/1.3. A portrait
			// control gets width/1.3 by half the height, and a square one gets both sides divided
			// by 1.3. For example, 400x100 gives 130x76.9 and 200x100 gives 100x76.9.
			if(width > height)
				if(width/2 > 130) return new SizeF(130,height/1.3f);
				else return new SizeF(width/2,height/1.3f);
			else if (width < height )
				return new SizeF(width/1.3f,height/2);
			else
				return new SizeF(width/1.3f,height/1.3f);
		}

		// Find the longer string in background of Legend
		private SizeF GetLongerString(Graphics g, Font font, LegendItemCollection items)
		{
			// The widest text wins on width alone and keeps its own height. The width then gains
			// one text height to make room for the symbol, and the span factors scale the result,
			// so 60x20 text becomes an 80x22 cell. Item 0 is read first, so the collection must
			// not be empty.
			SizeF longestSize =g.MeasureString(items[0].Text,font);
			for(int i=1;i<items.Count;i++)
			{
				SizeF thisSize = g.MeasureString(items[i].Text,font);
				if(thisSize.Width > longestSize.Width) longestSize = thisSize;
			}
			longestSize.Width +=longestSize.Height;
			longestSize.Width *= verticalSpan;
			longestSize.Height *= herizontalSpan;
			return longestSize;
		}

		// This function used for one symbol case. for example HLOC or Candle legend
		private PointF  GetVerticalSingleItemStartPosition(SizeF size, SizeF itemSize,StringAlignment alignment)
		{	
			// Centres the cell horizontally, one pixel right of exact centre, and places it at the
			// top (Near), middle or bottom according to the alignment.
			float xoff= 1+(size.Width - itemSize.Width)/2;
			if(alignment == StringAlignment.Center)
				return new PointF(xoff,size.Height/2 - itemSize.Height/2);
			else if(alignment == StringAlignment.Far)
				return new PointF(xoff,size.Height - itemSize.Height);
			else
				return new PointF(xoff,0);
		}

		// This function used for one symbol case. for example HLOC or Candle legend
		private PointF  GetHorizontalSingleItemStartPosition(SizeF size, SizeF itemSize,StringAlignment alignment)
		{	
			// Centres the cell vertically, one pixel below exact centre, and places it at the left
			// (Near), middle or right according to the alignment.
			float yoff = 1+(size.Height - itemSize.Height)/2;
			if(alignment == StringAlignment.Center)
				return new PointF(size.Width/2 - itemSize.Width/2,yoff);
			else if(alignment == StringAlignment.Far)
				return new PointF(size.Width - itemSize.Width,yoff);
			else
				return new PointF(0,yoff);
		}
		// Auto-Scrolling down 
		private PointF GetHorizontalStartPosition(SizeF size,int row, int rowItems, SizeF itemSize,StringAlignment alignment)
		{
			// Vertically centres a block of row rows, 2 pixels low, and aligns a block rowItems
			// cells wide. For example, a 300x60 control with 80x22 cells, 2 rows and 3 per row,
			// centred, gives (30, 10).
			float yoff = 2+ (size.Height - itemSize.Height*row)/2;

			if(alignment == StringAlignment.Center)
				return new PointF(size.Width/2 - itemSize.Width*rowItems/2,yoff);
			else if(alignment == StringAlignment.Far)
				return new PointF(size.Width - itemSize.Width*rowItems,yoff);
			else
				return new PointF(0,yoff);
		}

		// Auto-Scrolling right
		private PointF  GetVerticalStartPosition(SizeF size,int row, int rowItems, SizeF itemSize,StringAlignment alignment)
		{	
			// The column-first counterpart: it centres row columns horizontally, 2 pixels right,
			// and aligns a block rowItems cells high vertically.
			float xoff=2 + (size.Width - itemSize.Width*row)/2;
			if(alignment == StringAlignment.Center)
				return new PointF(xoff,size.Height/2 - itemSize.Height*rowItems/2);
			else if(alignment == StringAlignment.Far)
				return new PointF(xoff,size.Height - itemSize.Height*rowItems);
			else
				return new PointF(xoff,0);
		}

		// calculate how many rows
		private int  GetRowItemCount(int rows,int itemcount)
		{	
			// rows == 0 is the single-symbol case and yields 0. Otherwise enough items a row for
			// all of them, e.g. rows 3 with 7 items gives 3.
			if(rows == 0) return 0;
			else return (itemcount + rows - 1) / rows;
		}

		/// <summary>
		/// Recursive search for a column count. The area test runs first, so when the cells cannot
		/// fit at all the count stays 0 and Draw takes the single-symbol path. With column 0,
		/// stopCount/0 is infinite, so the search moves on to 1. It returns at the first count
		/// whose columns fit the width and whose ceil(stopCount/column) cells fit the height,
		/// widening cells to width/column above one column. For example, 100x300 with 80x22 cells
		/// and 5 items stops at column 1 (110 &lt; 300).
		/// </summary>
		private SizeF GetCustomItemBound(float width,float height,SizeF itemSize ,int stopCount,int count,ref int column)
		{
			if(itemSize.Width*itemSize.Height*stopCount > width*height || column>10)
				return itemSize;
			else if(itemSize.Width*column < width && Math.Ceiling((float)stopCount/column) * itemSize.Height < height)
			{
				if(column == 1) return itemSize;
				else return new SizeF(width/column,itemSize.Height);
			}
			else
			{
				column = column+1;
				return GetCustomItemBound(width,height,itemSize,stopCount,count,ref column);
			}
		}

		/// <summary>
		/// Row-count search for Top and Bottom docks with the same shape. It also gives up when row
		/// cells exceed the height, and above one row it stretches the cell height to height/row
		/// rather than the width.
		/// </summary>
		private SizeF GetVerticalItemBound(float width,float height,SizeF itemSize ,int stopCount,int count,ref int row)
		{
			if( (itemSize.Width*itemSize.Height*stopCount) > (width*height) || row>10 || (itemSize.Height*row) >height)
				return itemSize;
			else if(itemSize.Height*row < height && Math.Ceiling((float)stopCount/row) * itemSize.Width < width)
			{
				if(row == 1) return itemSize;
				else return new SizeF(itemSize.Width,height/row);
			}
			else
			{
				row = row +1;
				return GetVerticalItemBound(width,height,itemSize,stopCount,count,ref row);
			}
		}

		/// <summary>
		/// Column-count search for Left and Right docks; it also gives up once column cells exceed
		/// the width. Any count past 10 is returned as 11 with the unstretched cell.
		/// </summary>
		private SizeF GetHorizontalItemBound(float width,float height,SizeF itemSize ,int stopCount,int count,ref int column)
		{
			if(itemSize.Width*itemSize.Height*stopCount > width*height || column>10 || (itemSize.Width*column )>width)
				return itemSize;
			else if(itemSize.Width*column < width && Math.Ceiling((float)stopCount/column) * itemSize.Height < height)
			{
				if(column == 1) return itemSize;
				return new SizeF(width/column,itemSize.Height);
			}
			else
			{
				column = column+1;
				return GetHorizontalItemBound(width,height,itemSize,stopCount,count,ref column);
			}
		}
		
		#endregion

		#region Event handler
		/// <summary>
		/// Overridden.
		/// when click the mouse.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			// Mouse events reach the tooltip only while it is active, and a click is hit-tested
			// only when LegendItemClicked has subscribers.
			if(ToolTip.Active)
				ToolTip.MouseAction(this,e);
			if(LegendItemClicked != null)
				HitTest(e.X,e.Y);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if(this.ToolTip.Active)
				ToolTip.MouseAction(this,e);
		}

		private void HitTest(int x,int y)
		{
			// ToolTip.HitTest matches the point against the symbol bounds that DrawItem registered
			// during the last paint.
			OnItemClicked(new LegendHitTestEventArgs(ToolTip.HitTest(new Point(x,y))));
		}
		protected override void OnLocationChanged(EventArgs e)
		{
			base.OnLocationChanged(e);
			// Moves and resizes of the control are copied into the style, while the style's
			// handlers copy changes the other way, so the two stay equal.
			this.LegendStyle.Location = this.Location;	
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			this.LegendStyle.Size = this.Size;
		}
		private void LegendStyleChanged(object sender,EventArgs e)
		{
			// The style that raised StyleChanged becomes the current style before listeners are
			// told.
			this.Style = (ValdezoLegendStyle)sender;
			if(this.ElementStyleChanged!= null)
				this.ElementStyleChanged(this,e);
		}
		private void Legend_TextAlignmentChanged(object sender, EventArgs e)
		{
			// Does the same as LegendStyleChanged and also repaints the control.
			this.Style = (ValdezoLegendStyle)sender;
			this.Invalidate();
			if(this.ElementStyleChanged!= null)
				this.ElementStyleChanged(this,e);
		}
		private void LegendDockPositionChanged(object sender, EventArgs e)
		{
			// Goes through the DockPosition setter, which redocks and refreshes only when the
			// position differs.
			this.DockPosition = LegendStyle.DockPosition;
		}

		private void LegendLocationChanged(object sender, EventArgs e)
		{
			this.Location = LegendStyle.Location;
		}

		private void LegendSizeChanged(object sender,EventArgs e)
		{
            // Height and Width are set one at a time, so OnSizeChanged can write an intermediate
            // size into the style between the two assignments.
            this.Height = LegendStyle.Size.Height;
			this.Width = LegendStyle.Size.Width;
		}

		private void OnLegendVisibleChanged(object sender,EventArgs e)
		{
			// When the legend becomes visible, the control's current bounds are stored in the
			// style first. LegendVisibleChanged is then raised here unconditionally, in addition
			// to any raise from the Visible setter.
			if(LegendStyle.Visible)
			{
				Rectangle rect = this.Bounds;
				LegendStyle.Location = rect.Location;
				LegendStyle.Size = rect.Size;
			}
			Visible = LegendStyle.Visible;
			if(LegendVisibleChanged != null)
				LegendVisibleChanged(this,EventArgs.Empty);

		}

		private void LegendToolTipActiveChanged(object sender, EventArgs e)
		{
			this.ToolTip.Active = this.LegendStyle.ToolTip;
		}

		private void OnItemClicked(LegendHitTestEventArgs e)
		{
			if(this.LegendItemClicked != null)
				LegendItemClicked(this ,e);
		}
		#endregion


       
	}
}
