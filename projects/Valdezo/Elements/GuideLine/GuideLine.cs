/*
 * Draws a dashed guide line over a plot at the mouse position, labels it with world coordinates,
 * and reports the rectangle the user drags out. MouseMove and MouseUp hit-test against bound and
 * move the private GuideLineState between Normal, Hot and Track. Each state change or style setter
 * raises StyleChanged. DrawGuideLine paints only in Track and converts screen points through plot
 * cast to Graphics2D, so plot must be that type before drawing. On left-button release after
 * tracking, the rectangle between oldMousePosition and currentMousePosition is sent through
 * FocusChanged. While compare is true, the mouse handlers return false and drawing adds a red
 * reference line at backupMousePosition and a box showing the X and Y differences.
 */
namespace Valdezo.Elements.GuideLine
{
	using System ;
	using System.Drawing ;
	using System.Windows.Forms ;
	using System.ComponentModel ;
	using System.ComponentModel.Design ;
	using System.Drawing.Design ;

	using Valdezo.Glib.Drawing ;
	using Valdezo.Glib.Drawing.Drawing2D ;
	using Valdezo.Utils.Debug ;

	/// <summary>
	/// Provides a guide line element drawn over a plot.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
	public  partial class GuideLine
	{
		#region Event
			/// <summary>
			/// Raised by every setter whose value affects drawing and by each GuideLineState
			/// change, so one handler can react to any visual change.
			/// </summary>
			public event EventHandler StyleChanged ;
			public event EventHandler ValueChanged;
			/// <summary>
			/// Raised by the Visible setter only, after StyleChanged.
			/// </summary>
			public event EventHandler VisibleChanged ;
			public event EventHandler ResetChanged ;
			public event EventHandler ZoomChanged ;
			/// <summary>
			/// Raised from UpdateFocusEvent with the selection in screen and world coordinates, and
			/// only when the screen rectangle has nonzero width and height.
			/// </summary>
			public event GuideLineEventHandler FocusChanged;
		#endregion

		#region Member
			private Color backColor ;
			private Color foreColor ;
			private bool visible ;
			private RectangleF bound;
			private Font font;
			/// <summary>
			/// Puts horizontal labels at the left edge of bound when true, otherwise at the right
			/// edge.
			/// </summary>
			private bool left;
			/// <summary>
			/// Puts vertical labels near the bottom of bound when true, otherwise near the top.
			/// </summary>
			private bool bottom;
			private bool xfocus;
			private bool yfocus;
			private bool compare ;
			/// <summary>
			/// Copy of visible kept by the Visible setter, so a compare draw can force visible to
			/// true and put it back afterwards.
			/// </summary>
			private bool tempVisible;
			private bool showCompareLine;
			private bool tempshowCompareLine;
			/// <summary>
			/// MouseMove tracks and moves the line only while this is true; it is set through
			/// Dragging and cleared on left-button release.
			/// </summary>
			private bool dragging;
			private Point oldMousePosition;
			/// <summary>
			/// Last mouse point that fell inside bound; points outside leave it unchanged.
			/// </summary>
			private Point currentMousePosition;
			/// <summary>
			/// Reference point for compare mode; its red line and labels are skipped while it is
			/// still (0,0).
			/// </summary>
			private Point backupMousePosition;
			private GuideLineState guildeState ;
			private GuideLineType guideLineType;
			private Plot plot;
			private Color pressColor;
		#endregion

		#region Property

			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			[Browsable (false)]
			public Plot Plot
			{
				get { return plot ; }
				set {
					plot = value ; 
				}
			}

			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			[Browsable (false)]
			public bool Left 
			{
				get { return left ; }
				set { left = value ; }
			}

			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			[Browsable (false)]
			public bool Bottom 
			{
				get { return bottom ; }
				set { bottom = value ; }
			}

			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			[Browsable (false)]
			public bool Dragging
			{
				get { return dragging ; }
				set { dragging = value ; }
			}


			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			[Browsable (false)]
			public RectangleF Bound 
			{
				get { return bound ; }
				// Changing the bound raises no event, so a new bound is only picked up on the next
				// draw.
				set 
				{
					if (bound != value)
						bound = value ;					
				}
			}

			/// <summary>
			/// Changes go through this property, not the field, so StyleChanged fires; a repeated
			/// value raises nothing.
			/// </summary>
			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			[Browsable (false)]
			private GuideLineState GuideLineState
			{
				get { return guildeState ;}
				set 
				{
					if (guildeState != value) 
					{
						guildeState = value ;
						OnStyleChanged (EventArgs.Empty) ;  
					}
				}
			}
            
			/// <summary>
			/// XFocus alone stretches the focus area to the full height of bound, and lets vertical
			/// lines draw even when visible is false.
			/// </summary>
			[Browsable (false)]
			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			public bool XFocus 
			{
				get { return xfocus ; }
				set 
				{
					if (xfocus != value) 
					{
						xfocus = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}
				}
			}
			/// <summary>
			/// YFocus alone stretches the focus area to the full width of bound, and lets
			/// horizontal lines draw even when visible is false.
			/// </summary>
			[Browsable (false)]
			[DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
			public bool YFocus 
			{
				get { return yfocus ; }
				set 
				{
					if (yfocus != value) 
					{
						yfocus = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}
				}
			}

			[DefaultValue(GuideLineType.Cross)]
			[Description ("Choose guide line type to display")]
			public virtual GuideLineType GuideLineType 
			{
				get {return guideLineType; } 
				set 
				{
					if (guideLineType != value) 
					{
						guideLineType = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}							
				}
			}

			[Description ("Show compare line if value = True")]
			[DefaultValue (false)]
			public virtual bool ShowCompareLine
			{
				get { return showCompareLine ; }
				set 
				{
					if (showCompareLine != value)
					{
						showCompareLine = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}
				}
			}

			[Description ("The font used to display in guideline value")]
			public virtual Font Font
			{
				get { return font ;}
				set
				{
					if (font != value)
					{
						font = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}
				}
			}

			[DefaultValue (false)]
			[RefreshProperties (RefreshProperties.All)]
			public bool Visible 
			{
				get { return visible ;}
				set 
				{
					if (visible != value) 
					{
						// tempVisible is updated with visible so that the restore at the end of a
						// compare draw keeps the value set here.
						visible = value ;
						tempVisible = value ;
						OnStyleChanged (EventArgs.Empty) ;
						if (VisibleChanged != null) VisibleChanged (this,EventArgs.Empty);
					}
				}
			}

			[DefaultValue (typeof (Color), "Control")]
			public Color BackColor 
			{
				get {return backColor ; }
				set 
				{
					if (backColor != value ) 
					{
						backColor = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}
				}
			}

			[DefaultValue (typeof(Color), "ControlText")]
			public Color ForeColor 
			{
				get {return foreColor ; }
				set 
				{
					if (foreColor != value) 
					{
						foreColor = value ;
						OnStyleChanged (EventArgs.Empty) ;
					}				
				}
			}
		#endregion

		public void MouseEnter (object sender,EventArgs e)
		{
		}
		public bool MouseUp (object sender,MouseEventArgs e)
		{
			// Returning false tells the caller the event was not handled: in compare mode or for
			// any button but the left.
			if (compare == true) return false ;
			if (e.Button != MouseButtons.Left) return false ;
			Dragging = false ;						
				// The focus event has to fire before the state is reset to Normal, because it is
				// only sent when the state is still Track.
				if (this.GuideLineState == GuideLineState.Track)
					UpdateFocusEvent(); 
				
			this.GuideLineState = GuideLineState.Normal ;
			return true ;
		}


		public bool MouseMove (object sender,MouseEventArgs e)
		{
			if (compare == true) return false ;
			// Dragging forces a cross with no compare line. Each of these setters raises
			// StyleChanged only when the value actually changes.
			if (Dragging == true) 
			{				
				ShowCompareLine = false;
				this.GuideLineType = GuideLineType.Cross ;
				// A point outside bound leaves the state and position as they were, so the line
				// stays at its last point inside.
				if (HitTest (new PointF (e.X , e.Y)))
				{
					this.GuideLineState = GuideLineState.Track;
					currentMousePosition.X = e.X ;
					currentMousePosition.Y = e.Y ;
				}
			}
			else
			{
				// Hot only records the position; DrawGuideLine paints nothing until the state is
				// Track.
				if (visible == false) return false ;
				if (HitTest (new PointF (e.X,e.Y)))
				{					
					this.GuideLineState = GuideLineState.Hot ;
					currentMousePosition.X = e.X ;
					currentMousePosition.Y = e.Y ;
				}
				else this.GuideLineState = GuideLineState.Normal ;
			}
			return true ;
		}

		private void UpdateFocusEvent ()
		{
				GuideLineEventArgs gle = new GuideLineEventArgs () ;
				gle.ScreenValue = GetScreenFocus () ; 
				gle.WorldValue = GetWorldFocus () ;
				MDebug.Log (" ( GuideLine ) Fire On Focus Event = " + gle.ScreenValue.ToString () +
						" WorldBound = " + gle.WorldValue.ToString());
				// A zero-size selection is dropped. With old (10,20) and current (50,20) and no
				// focus flags, the height is 0 and nothing fires. With XFocus alone the height
				// becomes bound.Height and the event fires.
				if (gle.ScreenValue.Width != 0 )
					if (gle.ScreenValue.Height != 0 )
						OnFocusChanged (gle) ;						
		}

		private void UpdateMousePosition (int newMousePoint)
		{
		}
		
		private bool HitTest (PointF point)
		{
			// RectangleF.Contains counts the left and top edges as inside and the right and bottom
			// edges as outside.
			if (bound.Contains (point)) return true ;
			else return false ;
		}

		public virtual void OnKeyDown (object sender, KeyEventArgs e)
		{
		}

		public virtual void OnKeyUp (object sender, KeyEventArgs e)
		{
		}

		private Rectangle GetWorldFocus ()
		{
			MDebug.Log (" (GuideLine) Get WorldFocus" + plot.WorldBound.ToString()); 
			RectangleF screenBound = GetFocusArea () ;
			Graphics2D graph2d = Plot as Graphics2D ;
			// The world rectangle starts at the old point and uses signed differences truncated to
			// int. It is not normalized like the screen one, so dragging left or up gives a
			// negative width or height, and the XFocus/YFocus band widening is not applied here.
			PointF oldScreenPoint = graph2d.Screen2World ((System.Drawing.PointF)oldMousePosition) ;
			PointF curScreenPoint = graph2d.Screen2World ((System.Drawing.PointF)currentMousePosition) ;
			
			return new Rectangle ((int)oldScreenPoint.X,
							(int)oldScreenPoint.Y,
							(int)(curScreenPoint.X - oldScreenPoint.X),
							(int)(curScreenPoint.Y - oldScreenPoint.Y));
		}

		private RectangleF GetScreenFocus ()
		{
			return GetFocusArea() ;
		}

		public void DrawGuideLine (Graphics g)
		{
			// In every state but Track nothing is drawn, so the line is hidden again after
			// MouseUp.
			if (this.GuideLineState == GuideLineState.Track)
			{
				System.Drawing.Pen pen = new Pen(foreColor);
				if (compare)
					pen.Color = System.Drawing.Color.Blue;

				pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash ;
				pen.StartCap = System.Drawing.Drawing2D.LineCap.RoundAnchor;
				pen.EndCap = System.Drawing.Drawing2D.LineCap.RoundAnchor ;
				if ( compare )
				{
					// Compare drawing forces visible to true so that every line and label for the
					// chosen type is drawn whatever the focus flags are.
					visible = true ;
					if (backupMousePosition.X != 0 || backupMousePosition.Y != 0)
					{						
						Pen penx = new Pen (Color.Red);
						penx.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash ;
						penx.StartCap = System.Drawing.Drawing2D.LineCap.RoundAnchor;
						penx.EndCap = System.Drawing.Drawing2D.LineCap.RoundAnchor ;

						if (this.GuideLineType == GuideLineType.Vertical || this.GuideLineType == GuideLineType.Cross)
							if (visible || xfocus)
								g.DrawLine (penx, new PointF (backupMousePosition.X,bound.Top), new PointF (backupMousePosition.X,bound.Bottom));
						if (this.GuideLineType == GuideLineType.Horizonal || this.GuideLineType == GuideLineType.Cross)							
							if (visible || yfocus)
								g.DrawLine (penx, new PointF (bound.Left, backupMousePosition.Y), new PointF (bound.Right,backupMousePosition.Y));
						if (this.GuideLineType == GuideLineType.Horizonal || this.GuideLineType == GuideLineType.Cross)															
							if (visible || yfocus)
								DrawHorizontalLabel ( g ,left,backupMousePosition);
						if (this.GuideLineType == GuideLineType.Vertical || this.GuideLineType == GuideLineType.Cross)															
							if (visible || xfocus)
								DrawVerticalLabel (g,bottom,backupMousePosition);
						penx.Dispose () ;
					}
					if (this.GuideLineType == GuideLineType.Vertical || this.GuideLineType == GuideLineType.Cross)																		
						if (visible || xfocus)
							g.DrawLine (pen, new PointF (currentMousePosition.X,bound.Top), new PointF (currentMousePosition.X,bound.Bottom));
					if (this.GuideLineType == GuideLineType.Horizonal || this.GuideLineType == GuideLineType.Cross)							
						if (visible || yfocus)
							g.DrawLine (pen, new PointF (bound.Left,currentMousePosition.Y), new PointF (bound.Right, currentMousePosition.Y));					
					if (this.GuideLineType == GuideLineType.Horizonal || this.GuideLineType == GuideLineType.Cross)						
						if (visible || yfocus)
							DrawHorizontalLabel ( g ,left, currentMousePosition) ;
					if (this.GuideLineType == GuideLineType.Vertical || this.GuideLineType == GuideLineType.Cross)
						if (visible || xfocus)
							DrawVerticalLabel (g,bottom, currentMousePosition);

					// Differences are taken in world units as absolute values, so their order does
					// not matter: current X 5.0 and backup X 2.5 give "X Diff = 2.5".
					Graphics2D graph2d = plot as Graphics2D ;
					float x1 = graph2d.Screen2World ((System.Drawing.PointF)currentMousePosition).X ;
					float y1 = graph2d.Screen2World ((System.Drawing.PointF)currentMousePosition).Y ;
					float x2 = graph2d.Screen2World ((System.Drawing.PointF)backupMousePosition).X ;
					float y2 = graph2d.Screen2World ((System.Drawing.PointF)backupMousePosition).Y ;

					float screenDifferenceX = Math.Abs (x1-x2) ;
					float screenDifferenceY = Math.Abs (y1-y2) ;
					string xvalue = "X Diff = " + screenDifferenceX.ToString () ;
					string yvalue = "Y Diff = " + screenDifferenceY.ToString () ;

					System.Drawing.SizeF Dxsize = g.MeasureString (xvalue, Font) ;
					System.Drawing.SizeF Dysize = g.MeasureString (yvalue, Font) ;
					float maxWidth = Math.Max (Dxsize.Width, Dysize.Width) ;
					// The difference box sits in the top-right corner of bound and is 10 px wider
					// than the longer string. With string widths 80 and 90 it is 100 wide from
					// bound.Right-100, and the 80-wide string is centered at rect.X+10.
					System.Drawing.RectangleF rect = new RectangleF (bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, 2 * Dxsize.Height);
					System.Drawing.SolidBrush compareBack = new System.Drawing.SolidBrush (Color.FromArgb (100,BackColor)) ;
					Pen compareBorder = new Pen (BackColor) ;
					System.Drawing.SolidBrush compareText = new System.Drawing.SolidBrush (ForeColor) ;
					// A cross shows both differences in two rows twice the X text height. Vertical
					// and horizontal show one row and use the X text height for the box in both
					// cases.
					if (this.GuideLineType == GuideLineType.Cross)
					{
						g.FillRectangle (compareBack,
									bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, Dxsize.Height * 2) ;
						g.DrawRectangle (compareBorder,
									bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, Dxsize.Height * 2) ;
						g.DrawString (xvalue,Font,
								compareText,
								new RectangleF (rect.X + ((rect.Width / 2.0f) - (Dxsize.Width/2.0f)),rect.Y,
										Dxsize.Width,Dxsize.Height));
						g.DrawString (yvalue, Font,
								compareText,
								new RectangleF (rect.X + ((rect.Width / 2.0f) - (Dysize.Width/2.0f)),rect.Y + Dxsize.Height,
										Dysize.Width,Dysize.Height));
					}
					else if (this.GuideLineType == GuideLineType.Vertical)
					{
						g.FillRectangle (compareBack,
							bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, Dxsize.Height) ;
						g.DrawRectangle (compareBorder,
							bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, Dxsize.Height) ;
						g.DrawString (xvalue,Font,
							compareText,
							new RectangleF (rect.X + ((rect.Width / 2.0f) - (Dxsize.Width/2.0f)),rect.Y,
							Dxsize.Width,Dxsize.Height));
					}
					else if (this.GuideLineType == GuideLineType.Horizonal)
					{
						g.FillRectangle (compareBack,
							bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, Dxsize.Height) ;
						g.DrawRectangle (compareBorder,
							bound.Right - (maxWidth + 10.0f),bound.Y, maxWidth + 10.0f, Dxsize.Height) ;
						g.DrawString (yvalue, Font,
							compareText,
							new RectangleF (rect.X + ((rect.Width / 2.0f) - (Dysize.Width/2.0f)),rect.Y,
							Dysize.Width,Dysize.Height));
					}

					compareBack.Dispose () ;
					compareBorder.Dispose () ;
					compareText.Dispose () ;
					// Every compare draw restores visible to the value last set through Visible,
					// and raises no VisibleChanged.
					visible = tempVisible ;
				}
				else
				{					
					if (this.GuideLineType == GuideLineType.Vertical || this.GuideLineType == GuideLineType.Cross)					
						if (visible || xfocus)
							g.DrawLine (pen, new PointF (currentMousePosition.X,bound.Top), new PointF (currentMousePosition.X,bound.Bottom));
					if (this.GuideLineType == GuideLineType.Horizonal || this.GuideLineType == GuideLineType.Cross)										
						if (visible || yfocus)
						g.DrawLine (pen, new PointF (bound.Left,currentMousePosition.Y), new PointF (bound.Right, currentMousePosition.Y));
					if (this.GuideLineType == GuideLineType.Horizonal || this.GuideLineType == GuideLineType.Cross)											
						if (visible || yfocus)
						DrawHorizontalLabel ( g ,left, currentMousePosition) ;
					if (this.GuideLineType == GuideLineType.Vertical || this.GuideLineType == GuideLineType.Cross)											
						if (visible || xfocus)
							DrawVerticalLabel (g,bottom, currentMousePosition);
					// The selection box is drawn after the lines and labels, so its 100-alpha fill
					// tints them.
					if (this.GuideLineState == GuideLineState.Track)
						DrawFocusArea (g);
				}			
				pen.Dispose () ;
			}
		}


		private void DrawFocusArea (Graphics g) 
		{
			// The fill is backColor at alpha 100, translucent over the plot. The border is rounded
			// to whole pixels because DrawRectangle is given a Rectangle here.
			SolidBrush focusArea = new SolidBrush (Color.FromArgb(100,backColor));
			Pen borderArea = new Pen (foreColor) ;
			RectangleF screenBound = GetFocusArea () ;
			g.FillRectangle (focusArea ,screenBound);			
			g.DrawRectangle (borderArea, Rectangle.Round (screenBound));
			borderArea.Dispose () ;
			focusArea.Dispose ();
		}

		private RectangleF GetFocusArea ()
		{			
			// Min and max normalize the corners, so old (30,40) and current (10,90) give x 10, y
			// 40, width 20, height 50 in any drag direction.
			float x1 = Math.Min (currentMousePosition.X, oldMousePosition.X);
			float y1 = Math.Min (currentMousePosition.Y, oldMousePosition.Y);
			float width = Math.Max (currentMousePosition.X, oldMousePosition.X) - x1 ;				
			float height = Math.Max (currentMousePosition.Y, oldMousePosition.Y) - y1 ;
			// A single focus flag turns the box into a band across the whole of bound. With both
			// flags set or neither, the plain rectangle is used.
			if (xfocus == true && yfocus == false)
			{
				y1 = bound.Y ;
				height = bound.Height ;
			}
			if (yfocus == true && xfocus == false)
			{
				x1 = bound.X ;
				width = bound.Width ;
			}
			return new RectangleF (x1,y1,width,height) ;			
		}

		private void DrawHorizontalLabel ( Graphics g ,bool left, Point mousePosition)
		{
			System.Drawing.SolidBrush back = new System.Drawing.SolidBrush (backColor);
			// This brush is named font and hides the field inside this method. Text is measured
			// and drawn with this.font, and the brush only gives its color.
			System.Drawing.SolidBrush font = new System.Drawing.SolidBrush (foreColor);
			System.Drawing.StringFormat Sformat = new StringFormat () ;
			Sformat.Alignment = StringAlignment.Center ;
			Sformat.LineAlignment = StringAlignment.Center ;

			Graphics2D graph2d = plot as Graphics2D ;
			// The label shows the world Y of the point with four decimals. It is measured first so
			// the background rectangle fits the text, is centered on the mouse Y, and is inset 10
			// px from the chosen edge.
			System.Drawing.SizeF size = g.MeasureString(graph2d.Screen2World ((System.Drawing.PointF)mousePosition).Y.ToString ("F4"),this.font);
			if (left == true)
			{
				Rectangle rect = new Rectangle ((int)(this.bound.Left + 10), (int)(mousePosition.Y - (size.Height / 2)), (int)(size.Width),(int)(size.Height));
				g.FillRectangle(back,rect);
				g.DrawString (graph2d.Screen2World ((System.Drawing.PointF)mousePosition).Y.ToString ("F4"), this.font, font, rect, Sformat);			
			}
			else 
			{
				Rectangle rect = new Rectangle ((int)(this.bound.Right - 10 - size.Width), (int)(mousePosition.Y - (size.Height / 2)), (int)(size.Width),(int)(size.Height));
				g.FillRectangle(back,rect);
				g.DrawString (graph2d.Screen2World ((System.Drawing.PointF)mousePosition).Y.ToString ("F4"), this.font, font, rect, Sformat);			
			}
			back.Dispose ();
			font.Dispose ();
			Sformat.Dispose ();
		}

		
		private void DrawVerticalLabel (Graphics g , bool bottom, Point mousePosition)   
		{
			System.Drawing.SolidBrush back = new System.Drawing.SolidBrush (backColor);
			System.Drawing.SolidBrush font = new System.Drawing.SolidBrush (foreColor);
			System.Drawing.StringFormat Sformat = new StringFormat () ;
			Sformat.Alignment = StringAlignment.Center ;
			Sformat.LineAlignment = StringAlignment.Center ;
			Graphics2D graph2d = plot as Graphics2D ;			
			// The label shows the world X with four decimals, is centered on the mouse X, and sits
			// 10 px inside the bottom or top edge of bound.
			System.Drawing.SizeF size = g.MeasureString(graph2d.Screen2World ((System.Drawing.PointF)mousePosition).X.ToString ("F4"),this.font);
			if (bottom == true)
			{
				Rectangle rect =new Rectangle ((int)(mousePosition.X - (size.Width / 2)), (int)(bound.Bottom - 10 - size.Height), (int)size.Width,(int)size.Height);
				g.FillRectangle (back,rect);
				g.DrawString (graph2d.Screen2World ((System.Drawing.PointF)mousePosition).X.ToString ("F4"), this.font, font, rect, Sformat);
			}
			else 
			{
				Rectangle rect = new Rectangle ((int)(mousePosition.X - (size.Width / 2)), (int)(bound.Top + 10), (int)size.Width, (int)size.Height );
				g.FillRectangle (back,rect);
				g.DrawString (graph2d.Screen2World ((System.Drawing.PointF)mousePosition).X.ToString ("F4"), this.font, font, rect,Sformat);
			}
			back.Dispose ();
			font.Dispose ();
			Sformat.Dispose ();
		}
		

		
		// Serializable methods 
		private bool ShouldSerializeLargeChange ()
		{
			// Under the designer's ShouldSerialize naming rule, each of these values is written
			// only while visible is true.
			return visible ? true : false ;
		}

		private bool ShouldSerializeSmallChange ()
		{
			return visible ? true : false ;
		}

		private bool ShouldSerializeValue ()
		{
			return visible ? true : false ;
		}

		private bool ShouldSerializeBackColor ()
		{
			return visible ? true : false ;
		}

		private bool ShouldSerializeForeColor ()
		{
			return visible ? true : false ;
		}

		private bool ShouldSerializeFont ()
		{	
			// Font.Equals compares the font's properties, so a font equal to this one is never
			// serialized even when visible. The temporary font is disposed right after the
			// comparison.
			Font d = new Font ("Times New Roman",8);
			bool e = this.font.Equals (d);
			d.Dispose ();
			if (e == true) return false ;
			return visible ? true : false ;
		}
		// end Serializable 

		private void OnStyleChanged (EventArgs e)
		{
			if (this.StyleChanged != null)
				this.StyleChanged (this, e) ;
		}

		private void OnValueChanged ()
		{
			if (this.ValueChanged != null)
				this.ValueChanged (this,EventArgs.Empty) ;
		}

		private void OnReset ()
		{
			if (this.ResetChanged != null)
				this.ResetChanged (this, EventArgs.Empty) ;

		}

		protected void OnFocusChanged (GuideLineEventArgs gle)
		{
			// Protected so a derived class can raise the focus event with its own rectangles.
			if (this.FocusChanged != null)
				this.FocusChanged (this ,gle) ;
		}
	}
}
