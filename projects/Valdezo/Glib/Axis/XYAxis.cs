/*
 * Draws an X-Y chart axis's decorations onto a GDI+ Graphics: minor tick marks along the axis
 * edge, major and minor grid lines across the plot viewport, optional interlaced bands between
 * alternate major lines, a 3D perspective form of the major grid on chosen walls, and a scroll
 * bar. Each grid and tick method starts from the labels returned by GenerateLabel, converts each
 * label's world Location to screen pixels through plot.World2Screen, and branches on whether the
 * style's AxisType is horizontal. The Side property, worked out from the style's Position and the
 * opposite-axis-inverted flag, decides which edge of Bound the ticks and the scroll bar attach to.
 * DrawMajorGrid ends by passing its labels to DrawMinorGrid, so the minor grid is drawn only after
 * the major grid's visibility checks pass.
 */
#region Using Directives
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Elements.Background;
using Valdezo.Glib.Container.Layout;

using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Grid;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Axis.Label;



#endregion



namespace Valdezo.Glib.Axis
{
	///////////////////////////////////////////////////////////////////////
	/// 
	/// class XYAxis
	/// 
	/// PURPOSE : Describes X-Y coordinate system axis
	/// 
	///////////////////////////////////////////////////////////////////////



	public class XYAxis:Axis
	{
		//////////////////////////////////////////
		/// Axis Features
		//////////////////////////////////////////
      

		#region class features

		// style of axis
        private AxisStyle style;

		// Opposite Axis inverted
        private bool opppositeAxisInverted = false;


        #endregion
        

		//////////////////////////////////////////
		/// Constructors
		//////////////////////////////////////////


		#region constructors

        protected XYAxis()
        {   
            // Value labels are the default label type; the public constructor chains here before
            // it builds its style.
            this.LabelType = AxisLabelTypes.ValueLabel;
        }


        public XYAxis(string axisName , AxisTypes axisType)
            : this()
        {
            MDebug.Log(" (XYAxis) Constructor ");
            // The field is assigned directly instead of through the Style setter, so building the
            // axis binds the new style without raising StyleChanged.
            this.style = new XYAxisStyle(axisName , axisType); 
            this.BindAxisStyle();
        }


		#endregion


		//////////////////////////////////////////
		/// Axis class Properties
		//////////////////////////////////////////

      
        #region Properties definitions


        /// <summary>
        /// axis control style.
        /// if changed axis will be layouted again on deminsion scan
        /// </summary>
        /// <value></value>
        public override AxisStyle Style
        {
            get { return this.style; }
            set
            {
                // Assigning the instance already held does nothing: no unbind, no rebind and no
                // StyleChanged event.
                if (this.style != value)
                {
                    // The old style is unbound before the field changes, because UnbindAxisStyle
                    // takes the old instance as its argument while BindAxisStyle takes none and so
                    // works on the new field value; a null old style is skipped.
                    if (this.style != null)
                        this.UnbindAxisStyle(this.style);
                    this.style = value;
                    this.BindAxisStyle();
                    this.OnStyleChanged(EventArgs.Empty);
                }
            }
        }


        private XYAxisStyle XYStyle
        {
            // A hard cast: members that read XYStyle need Style to be an XYAxisStyle, or the cast
            // throws InvalidCastException.
            get { return (XYAxisStyle)this.Style; }
        }

        /// <summary>
        /// Only code in the same assembly can set this flag. It swaps Near and Far in Side and
        /// swaps the front and opposite viewport edges in DrawPerspectiveMajorGrid; changing it
        /// raises no event.
        /// </summary>
        internal bool OpppositeAxisInverted
        {
            get
            {
                return opppositeAxisInverted;
            }
            set
            {
                if (opppositeAxisInverted != value)
                {
                    opppositeAxisInverted = value;
                }
            }
        }


        /// <summary>
        /// axis side.
        /// This will be calulate autometically
        /// </summary>
        /// <value></value>
        protected override AxisSide Side
        {
            get
            {
                bool isHorizontal = (this.Style.AxisType == AxisTypes.Horizontal);
                AxisPosition position = this.Style.Position;

                // Example: a horizontal axis with Position Near and the flag set is treated as Far
                // and reports Top instead of Bottom. A position other than Near or Far is left as
                // it is.
                if (opppositeAxisInverted)
                {
                    if (position == AxisPosition.Near) position = AxisPosition.Far;
                    else if (position == AxisPosition.Far) position = AxisPosition.Near;
                }

                // Horizontal axes map Near, Far and any other position to Bottom, Top and
                // VerticalInside; vertical axes map them to Left, Right and HorizontalInside.
                // Every path returns a side, so callers get a value for every style.
                if (isHorizontal)
                {
                    if (position == AxisPosition.Near)
                    {
                        return AxisSide.Bottom;
                    }
                    else if (position == AxisPosition.Far)
                    {
                        return AxisSide.Top;
                    }
                    else
                    {
                        return AxisSide.VerticalInside;
                    }
                }
                else
                {
                    if (position == AxisPosition.Near)
                    {
                        return AxisSide.Left;
                    }
                    else if (position == AxisPosition.Far)
                    {
                        return AxisSide.Right;
                    }
                    else
                    {
                        return AxisSide.HorizontalInside;
                    }
                }
            }
        }


        #endregion


		//////////////////////////////////////////////////////////////
		/// Axis steps and ticks
		//////////////////////////////////////////////////////////////

        /// <summary>
        /// draw minor thick mark.
        /// </summary>
        /// <param name="plot"></param>
        /// <param name="g"></param>
		public void DrawMinorThickMark(Plot plot,Graphics g)
		{			
			// Nothing is drawn when minor ticks are off or have zero length, and the labels are
			// generated only after this check.
			if( (this.Style.MinorTickMark==TickMark.None)||(this.Style.MinorTickMarkWidth==0) ) return;		

			// get label and value of it.

            AxisLabels labels = this.GenerateLabel();
			// A null label set skips all drawing, so no pen or graphics container is created.
			if(labels!=null){
				// generate pen of minor tick
				Color c=this.Style.Color;
				// Minor ticks use the axis color with the default one-pixel pen width, not the
				// minor grid's color, alpha, thickness or dash style.
				Pen p=new Pen(c);

				bool isHorizontal=this.Style.AxisType==AxisTypes.Horizontal;		
				// Tick spacing comes from the minor grid's scale type and step, and the placement
				// formulas below are the same as in DrawMinorGrid, so ticks fall at the same
				// offsets from each label as the minor grid lines.
				GridScaleType gridScaleType=this.XYStyle.MinorGrid.ScaleType;
				float step=(float)this.XYStyle.MinorGrid.StepScale;							
				float value=0f;				
				AxisSide axisSide=this.Side;	
                bool isInside = this.Style.MinorTickMark == TickMark.Inside;
                bool isOutStanding = this.Style.MinorTickMark == TickMark.Outside;
                bool isCross = this.Style.MinorTickMark == TickMark.Cross;
				// len is the full tick length in pixels; Cross centers it on the edge, half on
				// each side.
				float len=this.Style.MinorTickMarkWidth;

                // In Percent mode a step of 100 or more would leave no tick strictly between two
                // labels, because the loops test value below 100, so the method disposes the pen
                // and returns.
                if (gridScaleType == GridScaleType.Percent && step >= 100f) { p.Dispose(); return; }
					
				// drawing tick marks
				PointF p1=(PointF)Point.Empty;
				// The side switch fixes only the coordinate across the axis; the coordinate along
				// the axis is rewritten for each tick inside the label loops.
				PointF p2=(PointF)Point.Empty;

				// sort labels
				labels.SortbyValue();
				

				// pre-render with clipping 
				GraphicsContainer gc=g.BeginContainer();

				#region if horizontal 

				// The container opened just above is closed by EndContainer before the pen is
				// disposed, so state changes made while drawing stay inside it.
				if(isHorizontal){						

					// A Unit step is in world units; the gap between the screen images of 0 and
					// step turns it into pixels. Example: if World2Screen maps x 0 to 100 and x 5
					// to 150, a step of 5 becomes 50 pixels.
					if((gridScaleType==GridScaleType.Unit))
					{
						// if unit scale, change step unit to screen
						step=plot.World2Screen(step,0).X-plot.World2Screen(0,0).X;
					}

					// Bottom and VerticalInside measure from Bound.Y: Inside ticks run upward from
					// it to Bound.Y minus len, Outside ticks run downward to Bound.Y plus len.
					switch(axisSide)
					{
						case AxisSide.Bottom:
                        case AxisSide.VerticalInside:
                            
                            if (isInside)
                            {
                                p1 = new PointF(0f, this.Bound.Y - len);
                                p2 = new PointF(p1.X, this.Bound.Y);
                            }
                            else if (isOutStanding)
                            {
                                p1 = new PointF(0f, this.Bound.Y);
                                p2 = new PointF(p1.X, this.Bound.Y + len);
                            }
                            else if (isCross)
                            {
                                p1 = new PointF(0f, this.Bound.Y - len / 2f);
                                p2 = new PointF(p1.X, this.Bound.Y + len / 2f);
                            }
							break;

						// For a Top axis the edge is Bound.Bottom and the directions reverse:
						// Inside ticks run downward, Outside ticks upward.
						case AxisSide.Top:


                            if (isInside)
                            {
                                p1 = new PointF(0f, this.Bound.Bottom);
                                p2 = new PointF(p1.X, this.Bound.Bottom + len);
                            }
                            else if (isOutStanding)
                            {
                                p1 = new PointF(0f, this.Bound.Bottom - len);
                                p2 = new PointF(p1.X, this.Bound.Bottom);
                            }
                            else if (isCross)
                            {
                                p1 = new PointF(this.Bound.X, this.Bound.Bottom - len / 2f);
                                p2 = new PointF(p1.X, this.Bound.Bottom + len / 2f);
                            }


							break;
					}
						

					// Ticks are drawn only between neighbouring sorted labels, so nothing appears
					// before the first or after the last label, and fewer than two labels draw no
					// ticks at all.
					for(int i=0;i<labels.Count-1;i++)
					{
						PointF pt1=(PointF)plot.World2Screen(labels[i].Location);
						PointF pt2=(PointF)plot.World2Screen(labels[i+1].Location);
						
						// Percent mode places ticks at fractions of each label gap. Example: step
						// 25 with labels 200 pixels apart puts ticks 50, 100 and 150 pixels past
						// pt1.X; the 100 percent point is excluded by the strict test, so no tick
						// lands on the next label.
						if(gridScaleType==GridScaleType.Percent)
						{
							// same as major step
							value=step;
							while(value<100f){
								p1.X=p2.X=pt1.X + (float)Math.Abs(pt1.X-pt2.X)*value*0.01f;
								g.DrawLine(p,p1,p2);
								value+=step;
							}	
						}else{
							// In unit mode, ticks are stepped in pixels from the lower label and
							// stop before the next one. That way a tick never overlaps the major
							// label position. A step under half a pixel rounds to 0 and draws none.
							value=pt1.X+step;
							while(step>0 && value<pt2.X){
								p1.X=p2.X=value;
								g.DrawLine(p,p1,p2);
								value+=step;							
							}

						}
					}

				}

				#endregion

				#region if vertical

				else{				
		
					// The absolute value keeps the pixel step positive whichever way World2Screen
					// maps Y; the loops below move to smaller screen Y by subtracting it from
					// pt1.Y.
					if((gridScaleType==GridScaleType.Unit))
					{
						// if unit scale, change step unit to screen
						step=Math.Abs( plot.World2Screen(0,step).Y-plot.World2Screen(0,0).Y );														
					}

					// A Left axis measures from Bound.Right, with Inside ticks running to larger
					// X; Right and HorizontalInside measure from Bound.Left, with Inside ticks
					// running to smaller X. Outside reverses each direction and Cross centers the
					// tick on the edge.
					switch(axisSide)
					{
						case AxisSide.Left:

                            if (isInside)
                            {
                                p1 = new PointF(this.Bound.Right, 0f);
                                p2 = new PointF(this.Bound.Right + len, 0f);
                            }
                            else if (isOutStanding)
                            {
                                p1 = new PointF(this.Bound.Right, 0f);
                                p2 = new PointF(this.Bound.Right - len, 0f);
                            }
                            else if (isCross)
                            {
                                p1 = new PointF(this.Bound.Right - len / 2f, 0f);
                                p2 = new PointF(this.Bound.Right + len / 2f, 0f);
                            }
							break;

						case AxisSide.Right:
                        case AxisSide.HorizontalInside:

                            if (isInside)
                            {
                                p1 = new PointF(this.Bound.Left, 0f);
                                p2 = new PointF(this.Bound.Left - len, 0f);
                            }
                            else if (isOutStanding)
                            {
                                p1 = new PointF(this.Bound.Left, 0f);
                                p2 = new PointF(this.Bound.Left + len, 0f);
                            }
                            else if (isCross)
                            {
                                p1 = new PointF(this.Bound.Left - len / 2f, 0f);
                                p2 = new PointF(this.Bound.Left + len / 2f, 0f);
                            }


							break;
					}

					for(int i=0;i<labels.Count-1;i++)
					{
                        PointF pt1 = (PointF)plot.World2Screen(labels[i].Location);
                        PointF pt2 = (PointF)plot.World2Screen(labels[i + 1].Location);

						if(gridScaleType==GridScaleType.Percent)
						{
							// same as major step
							value=step;
							while(value<100f){
								// Ticks are placed toward smaller screen Y from pt1 by a fraction
								// of the gap, so each next sorted label is taken to lie above the
								// previous one on screen.
								p1.Y=p2.Y=pt1.Y - (float)Math.Abs(pt1.Y-pt2.Y)*value*0.01f;
								g.DrawLine(p,p1,p2);
								value+=step;
							}	
						}else{
							// Unit stepping starts one step above the lower label and stops before
							// the next label's Y, as in the horizontal case.
							value=pt1.Y-step;
							while(step>0 && value>pt2.Y){
								p1.Y=p2.Y=value;
								g.DrawLine(p,p1,p2);
								value-=step;
							}
						}
					}					
				}
				#endregion
					
				// EndContainer restores the Graphics state saved by BeginContainer; the pen is
				// disposed here on the drawing path and before the early Percent return.
				g.EndContainer(gc);
				p.Dispose();
			}
		}

		

		/// <summary>
		/// Draws minor grid lines across the whole viewport between each pair of neighbouring
		/// labels, with the same Percent or Unit stepping as the minor ticks. It reuses the labels
		/// DrawMajorGrid already generated instead of generating its own, and sorts them before
		/// stepping.
		/// </summary>
		void DrawMinorGrid(Plot plot,Graphics g,AxisLabels labels)
		{
			// axisside is coodinate relative side
			if(labels==null||(this.XYStyle.MinorGrid.Visible==false))return;	

			// generate pen of grid
			Color c=Color.FromArgb((int)XYStyle.MinorGrid.Alpha,XYStyle.MinorGrid.Color);
			// Line color combines the minor grid's Alpha with its Color, and the pen carries the
			// minor grid's thickness and dash style.
			Pen p=new Pen(c,(float)this.XYStyle.MinorGrid.Thickness);
			p.DashStyle=XYStyle.MinorGrid.DashStyle;
	
			bool isHorizontal=(this.Style.AxisType==AxisTypes.Horizontal);		
			GridScaleType gridScaleType=this.XYStyle.MinorGrid.ScaleType;
			float step=(float)this.XYStyle.MinorGrid.StepScale;			
			float value=0f;	
		

			// if percentage scale, and if scale bigger than 100%, thenreturn
			if(gridScaleType==GridScaleType.Percent && step>=100f)
			{
				// The pen is disposed on this early exit as well, since it was created before the
				// step check.
				p.Dispose();
				return;
			}
			

			// drawing grid line
			PointF p1=(PointF)Point.Empty;
			PointF p2=(PointF)Point.Empty;

			// sort labels
			labels.SortbyValue();
			
			// in horizontal
			if(isHorizontal){							

				if((gridScaleType==GridScaleType.Unit))
				{
					// if unit scale, change step unit to screen
					step=plot.World2Screen(step,0).X-plot.World2Screen(0,0).X;
				}

				// Vertical lines span the viewport from its top to its bottom; only X changes per
				// line.
				p1.Y=plot.ViewportBound.Top;
				p2.Y=plot.ViewportBound.Bottom;

				for(int i=0;i<labels.Count-1;i++)
				{
					PointF pt1=(PointF)plot.World2Screen(labels[i].Location);
					PointF pt2=(PointF)plot.World2Screen(labels[i+1].Location);
						
					if(gridScaleType==GridScaleType.Percent)
					{
						// same as major step
						value=step;
						while(value<100f){
							p1.X=p2.X=pt1.X + (float)Math.Abs(pt1.X-pt2.X)*value*0.01f;
							g.DrawLine(p,p1,p2);
							value+=step;
						}	
					}else{
						// Stepping starts one step past the lower label and stops before the upper
						// one, so no line is drawn on top of a major grid line. A step under half a
						// pixel rounds to 0 and draws none.
						value=pt1.X+step;
						while(step>0 && value<pt2.X){
							p1.X=p2.X=value;
							g.DrawLine(p,p1,p2);
							value+=step;							
						}

					}
				}

			}else{				
				
				// in vertical
				if((gridScaleType==GridScaleType.Unit))
				{
					// if unit scale, change step unit to screen
					step=Math.Abs ( plot.World2Screen(0,step).Y-plot.World2Screen(0,0).Y );
					
				}

				// Horizontal lines span the viewport from its left to its right; only Y changes
				// per line.
				p1.X=plot.ViewportBound.Left;
				p2.X=plot.ViewportBound.Right;

				for(int i=0;i<labels.Count-1;i++)
				{
                    PointF pt1 = (PointF)plot.World2Screen(labels[i].Location);
                    PointF pt2 = (PointF)plot.World2Screen(labels[i + 1].Location);


					if(gridScaleType==GridScaleType.Percent)
					{
						// same as major step
						value=step;
						while(value<100f){
							p1.Y=p2.Y=pt1.Y - (float)Math.Abs(pt1.Y-pt2.Y)*value*0.01f;
							g.DrawLine(p,p1,p2);
							value+=step;
						}	
					}else{
						// Stepping moves toward smaller screen Y from the lower label and stops
						// before reaching the next label's Y.
						value=pt1.Y-step;
						while(step>0 && value>pt2.Y){
							p1.Y=p2.Y=value;
							g.DrawLine(p,p1,p2);
							value-=step;
						}
					}
				}					
			}
			// Reached on both the horizontal and vertical paths, so the pen is released after
			// drawing.
			p.Dispose();
		}
		
		
		/// <summary>
		/// draw major grid
		/// </summary>
		public void DrawMajorGrid(Plot plot,Graphics g)
		{	
			// Returns before generating labels when the axis or its major grid is hidden; the
			// minor grid is then skipped too, because its call sits at the end of this method.
			if(this.Style.Visible==false||this.XYStyle.MajorGrid.Visible==false) return;
	
			// generate labels with value
			AxisLabels labels=this.GenerateLabel();
		
			if(labels!=null){
				// generate pen of grid
				Color c=Color.FromArgb((int)this.XYStyle.MajorGrid.Alpha,this.XYStyle.MajorGrid.Color);
				// The major grid pen combines the grid's Alpha and Color with its thickness and
				// dash style.
				Pen p=new Pen(c,(float)XYStyle.MajorGrid.Thickness);
				p.DashStyle=XYStyle.MajorGrid.DashStyle;
				
				bool isHorizontal=(this.Style.AxisType==AxisTypes.Horizontal);		
			
				// drawing grid line
				PointF p1=(PointF)Point.Empty;
				PointF p2=(PointF)Point.Empty;

				#region if horizontal
							
				if(isHorizontal){			

               
					p1.Y=plot.ViewportBound.Top;
					p2.Y=plot.ViewportBound.Bottom;

					// non interlaced
					if(this.XYStyle.Interlaced == false)
					{
						// Without interlacing, one line per label is drawn across the viewport in
						// the order GenerateLabel returned them; order does not matter here, so no
						// sort is done.
						for(int i=0;i<labels.Count;i++)
						{
							PointF pt=(PointF)plot.World2Screen(labels[i].Location);
							p1.X=p2.X=pt.X;
							g.DrawLine(p,p1,p2);
						}
					}else{
						
						// Interlacing fills every other band with AlternateColor at the major
						// grid's alpha; the labels are sorted so bands follow the axis order.
						float previousValue=0f;
						Color c2=Color.FromArgb((int)XYStyle.MajorGrid.Alpha,XYStyle.AlternateColor);
						SolidBrush b=new SolidBrush(c2);

						// sort labels for interlace
						labels.SortbyValue();

						// interlace
						for(int i=0;i<labels.Count;i++)
						{
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);
							// For the first label the previous edge is the screen X of the world
							// bound's corner (WorldBound.X, WorldBound.Y), so the first band runs
							// from that edge to label 0.
							if(i==0)
								previousValue=plot.World2Screen(plot.WorldBound.X,plot.WorldBound.Y).X;
				
							p1.X=p2.X=pt.X;
							// Bands are filled for even i only: the band ending at label 0, then
							// label 1 to 2, 3 to 4 and so on. Example: labels at 100, 150, 200 and
							// 250 with the start edge at 80 fill 80 to 100 and 150 to 200. Min and
							// Max let the fill work whichever way screen X runs.
							if(i%2==0)
							g.FillRectangle(b,RectangleF.FromLTRB( 
								Math.Min(previousValue,p1.X),p1.Y,Math.Max(previousValue,p1.X),p2.Y)
								);
							// The line is drawn after the fill so the band does not paint over it.
							g.DrawLine(p,p1,p2);
							previousValue=p1.X;
						}
			
						// With an even count of more than two labels, extra bands are filled from
						// the outer labels out to the viewport edges. Inverted makes the last
						// sorted label the left one and the first sorted label the right one.
						if((labels.Count %2 == 0)&&(labels.Count>2))
						{
							PointF left,right;

							if(XYStyle.Inverted){
								left = (PointF)plot.World2Screen(labels[labels.Count-1].Location);
								right= (PointF)plot.World2Screen(labels[0].Location);

							}else{
								left = (PointF)plot.World2Screen(labels[0].Location);
								right= (PointF)plot.World2Screen(labels[labels.Count-1].Location);
							}
							
										
							// Each edge band is filled only when its label lies inside that
							// viewport edge; the edge values are ints taken from ViewportBound.
							if(left.X > plot.ViewportBound.Left)
							{
								int tmp1=plot.ViewportBound.Left;															
								g.FillRectangle(b,RectangleF.FromLTRB( 
									Math.Min(left.X,tmp1),p1.Y,Math.Max(left.X,tmp1),p2.Y));
							}

							if(right.X < plot.ViewportBound.Right){
								int tmp2=plot.ViewportBound.Right;															
								g.FillRectangle(b,RectangleF.FromLTRB( 
									Math.Min(right.X,tmp2),p1.Y,Math.Max(right.X,tmp2),p2.Y));
									

							}		
						}

						// The brush exists only on the interlaced path, so it is disposed here,
						// inside that branch.
						b.Dispose();
					}
				}

				#endregion

				#region if vertical		
				else{		
			
					// Vertical-axis grid lines are horizontal, spanning the viewport from left to
					// right; only Y changes per line.
					p1.X=plot.ViewportBound.Left;
					p2.X=plot.ViewportBound.Right;

					// non interlaced
					if(this.XYStyle.Interlaced == false)
					{
						for(int i=0;i<labels.Count;i++)
						{
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);
							p1.Y=p2.Y=pt.Y;
							g.DrawLine(p,p1,p2);
						}
					}else{
				
						float previousValue=0f;
						Color c2=Color.FromArgb((int)XYStyle.MajorGrid.Alpha,XYStyle.AlternateColor);
						SolidBrush b=new SolidBrush(c2);
						// sort labels for interlace
						labels.SortbyValue();

						// interlace
						for(int i=0;i<labels.Count;i++)
						{
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);
							// For the first label the previous edge is the screen Y of the world
							// bound's corner, so the first band runs from that edge to label 0.
							if(i==0)						
								previousValue=plot.World2Screen(plot.WorldBound.X,plot.WorldBound.Y).Y;
				
							p1.Y=p2.Y=pt.Y;
							// Even-indexed labels close a band filled across the full viewport
							// width, with Min and Max ordering the two Y values.
							if(i%2==0)
							g.FillRectangle(b,RectangleF.FromLTRB( 
								p1.X	,Math.Min(p1.Y,previousValue)
								,p2.X,Math.Max(p1.Y,previousValue))
								);
							g.DrawLine(p,p1,p2);
							previousValue=p1.Y;
						}	
						
						// Edge bands for a vertical axis run from the left label down to
						// ViewportBound.Bottom and from the right label up to ViewportBound.Top,
						// each only when the label lies inside that edge.
						if((labels.Count %2 == 0)&&(labels.Count>2))
						{
							PointF left,right;

							if(XYStyle.Inverted){
								left = (PointF)plot.World2Screen(labels[labels.Count-1].Location);
								right= (PointF)plot.World2Screen(labels[0].Location);
							}else{
								left = (PointF)plot.World2Screen(labels[0].Location);
								right= (PointF)plot.World2Screen(labels[labels.Count-1].Location);
							}
							
										
							if(left.Y < plot.ViewportBound.Bottom)
							{
								int tmp1=plot.ViewportBound.Bottom;															
								g.FillRectangle(b,RectangleF.FromLTRB( 
									p1.X,Math.Min(left.Y,tmp1),p2.X,Math.Max(left.Y,tmp1))
									);
							}

							if(right.Y > plot.ViewportBound.Top){
								int tmp2=plot.ViewportBound.Top;															
								g.FillRectangle(b,RectangleF.FromLTRB( 
									p1.X,Math.Min(right.Y,tmp2),p2.X,Math.Max(right.Y,tmp2))
									);

							}			
						}

						// The brush exists only on the interlaced path, so it is disposed here,
						// inside that branch.
						b.Dispose();
					}
				}	

				#endregion

				// The pen is disposed before the minor grid call, which builds its own pen from
				// the minor grid style.
				p.Dispose();
			}

			// draw minor grid if it is on
			DrawMinorGrid(plot,g,labels);

		}



		
				
		

		/// <summary>
		/// scroll bar drawing
		/// </summary>
		/// <param name="g"></param>
		public virtual void DrawScrollBar(Graphics g){
			// Only a visible scroll bar is touched. Its Type is synced to the axis type and its
			// Bound recomputed from this axis's Bound, Side and scroll bar Size on every draw, so
			// a changed Position or inverted flag moves it on the next call.
			if(this.XYStyle.ScrollBar.Visible){
                this.XYStyle.ScrollBar.Type = this.XYStyle.AxisType;
				// calculate scroll bar space in relates
				XYStyle.ScrollBar.Bound=LayoutUtils.CalculateScrollBarSpace(Bound,this.Side,this.XYStyle.ScrollBar.Size);
				XYStyle.ScrollBar.DrawScrollBar(g);
			}
		}




		// draw perspective major grid ////////////////////
		public void DrawPerspectiveMajorGrid(Plot plot,Graphics g,Size depth,WallStyle wall)
		{
			
			// Draws the major grid as lines on the walls of a 3D box: for each label a line on the
			// first wall from front to back, a line across the back wall, and a line on the
			// opposite wall back to front, each only when the matching WallStyle flag is set.
			// Returns early when the axis or its major grid is hidden.
			if(Style.Visible==false||this.XYStyle.MajorGrid.Visible==false) return;

			// generate labels with value			
			AxisLabels labels=this.GenerateLabel();

			if(labels!=null){


				// generate pen of grid
				Color c=Color.FromArgb((int)this.XYStyle.MajorGrid.Alpha,this.XYStyle.MajorGrid.Color);
				Pen p=new Pen(c,(float)XYStyle.MajorGrid.Thickness);
				p.DashStyle=XYStyle.MajorGrid.DashStyle;

				bool isHorizontal=(Style.AxisType==AxisTypes.Horizontal);		

			
				// drawing grid line
				RectangleF viewport = plot.ViewportBound;
				// tp1 and bp2 stay on the front plane; tp2 and dp1 are moved back by
				// Graphics2D.MakeDepth for each label, so the three segments are tp1 to tp2, tp2
				// to dp1 and dp1 to bp2.
				PointF tp1=(PointF)Point.Empty;	// front point of the first side
				PointF tp2=(PointF)Point.Empty; // back point of the first side
				
				PointF dp1=(PointF)Point.Empty;	// back point of the opposite side
				PointF bp2=(PointF)Point.Empty; // front point of the opposite side


				#region if horizontal

				if(isHorizontal){				

					// determine baseline
					tp1.Y=viewport.Top;
					tp2.Y=viewport.Bottom;
					dp1.Y=viewport.Top;


					// non interlaced
					if(this.XYStyle.Interlaced == false)
					{
						for(int i=0;i<labels.Count;i++)
						{
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);

							// With the opposite axis inverted, the first wall starts at the
							// viewport Bottom and the opposite wall at Top. Y and X are reset on
							// every label because MakeDepth moved tp2 and dp1 on the previous
							// pass.
							if(opppositeAxisInverted)
							{
								tp1.Y=tp2.Y=viewport.Bottom;
								dp1.Y=bp2.Y=viewport.Top;
							}else{
								tp1.Y=tp2.Y=viewport.Top;
								dp1.Y=bp2.Y=viewport.Bottom;
							}


							tp1.X=tp2.X=dp1.X=bp2.X=pt.X;
							
							tp2=Graphics2D.MakeDepth(tp2,depth);
							dp1=Graphics2D.MakeDepth(dp1,depth);

							// top grid line
							if(wall.Top)
								g.DrawLine(p,tp1,tp2);

							// back grid line
							if(wall.Back)
								g.DrawLine(p,tp2,dp1);

							// bottom grid line
							if(wall.Bottom)
								g.DrawLine(p,dp1,bp2);
						}
					
					}
				
					// interllaced
					else{	
						// previousValue and previousValue2 hold the front and back X of the last
						// line, so each band polygon joins the current line to the previous one.
						float previousValue=0f;
						float previousValue2=0f;
						Color c2=Color.FromArgb((int)XYStyle.MajorGrid.Alpha,XYStyle.AlternateColor);
						SolidBrush b=new SolidBrush(c2);

						// sort labels for interlace
						labels.SortbyValue();


						for(int i=0;i<labels.Count;i++)
						{
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);


							if(opppositeAxisInverted)
							{
								tp1.Y=tp2.Y=viewport.Bottom;
								dp1.Y=bp2.Y=viewport.Top;
							}else{
								tp1.Y=tp2.Y=viewport.Top;
								dp1.Y=bp2.Y=viewport.Bottom;
							}


							tp1.X=tp2.X=dp1.X=bp2.X=pt.X;
							
							tp2=Graphics2D.MakeDepth(tp2,depth);
							dp1=Graphics2D.MakeDepth(dp1,depth);

							// Bands are filled for even i from 2 on, covering label 1 to 2, 3 to 4
							// and so on; unlike the flat grid, no band is drawn before label 0.
							// The top and bottom faces are shaded with Wall.GetSideColor, while
							// the back face keeps the plain alternate color.
							if(i!=0 && i%2 == 0){

								// top side
								if(wall.Top){
									b.Color=Wall.GetSideColor(c2,WallSide.Top);	

									g.FillPolygon(b,
										new PointF[]{
														tp1,
														tp2,
														new PointF(previousValue2,tp2.Y),
														new PointF(previousValue,tp1.Y)
													});
									;
								}
						
								
								// back side									
								if(wall.Back){

									b.Color=c2;	

									g.FillPolygon(b,
										new PointF[]{
														tp2,
														dp1,
														new PointF(previousValue2,dp1.Y),
														new PointF(previousValue2,tp2.Y)
													});
								}

								// bottom side
								
								if(wall.Bottom){
									b.Color=Wall.GetSideColor(c2,WallSide.Bottom);

									g.FillPolygon(b,new PointF[]{
												   dp1,
												   bp2,
												   new PointF(previousValue,bp2.Y),
												   new PointF(previousValue2,dp1.Y)												   
										});
								}

							}

							// grid lines
							if(wall.Top)
								g.DrawLine(p,tp1,tp2);

							if(wall.Back)								
								g.DrawLine(p,tp2,dp1);

							if(wall.Bottom)
								g.DrawLine(p,dp1,bp2);

							// Saved after drawing so the next even label's band starts from this
							// line.
							previousValue=tp1.X;
							previousValue2=tp2.X;
						}
			
						// With an even label count of two or more, extra bands run from the outer
						// labels to the viewport edges on each wall.
						if((labels.Count %2 == 0)&&(labels.Count>1))
						{
							PointF left,right;

							
							if(XYStyle.Inverted){
								left = (PointF)plot.World2Screen(labels[labels.Count-1].Location);
								right= (PointF)plot.World2Screen(labels[0].Location);
							}else{
								left = (PointF)plot.World2Screen(labels[0].Location);
								right= (PointF)plot.World2Screen(labels[labels.Count-1].Location);
							}
							
										
							if(left.X > plot.ViewportBound.Left)
							{
								int tmp1=plot.ViewportBound.Left;															
								// The rectangle spans from the outer label to the viewport edge
								// across the front Y range; its top and bottom edges are extruded
								// by depth for the top and bottom walls, and the whole rectangle
								// is shifted by depth for the back wall.
								RectangleF rightface=RectangleF.FromLTRB(Math.Min(left.X,tmp1),tp1.Y,Math.Max(left.X,tmp1),bp2.Y);
											
								// top side
								if(wall.Top){
									b.Color=Wall.GetSideColor(c2,WallSide.Top);	

									g.FillPolygon(b,
										new PointF[]{
														new PointF(rightface.Left,rightface.Top),
														new PointF(rightface.Right,rightface.Top),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Top),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Top),depth)
													});
									;
								}
						
								
								// back side									
								if(wall.Back){

									b.Color=c2;	

									g.FillPolygon(b,
										new PointF[]{
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Top),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Top),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Bottom),depth)
													});
								}

								// bottom side
								
								if(wall.Bottom){
									b.Color=Wall.GetSideColor(c2,WallSide.Bottom);


									g.FillPolygon(b,
										new PointF[]{
														new PointF(rightface.Left,rightface.Bottom),
														new PointF(rightface.Right,rightface.Bottom),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Bottom),depth)
													});
								}

								
							}

							// The same three faces are built for the band between the right label
							// and the viewport's right edge, when that label lies inside it.
							if(right.X < plot.ViewportBound.Right){
								int tmp2=plot.ViewportBound.Right;															
									
									
								RectangleF leftface=RectangleF.FromLTRB( 
										Math.Min(right.X,tmp2),tp1.Y,Math.Max(right.X,tmp2),bp2.Y);


								// top side
								if(wall.Top){
									b.Color=Wall.GetSideColor(c2,WallSide.Top);	

									g.FillPolygon(b,
										new PointF[]{
														new PointF(leftface.Left,leftface.Top),
														new PointF(leftface.Right,leftface.Top),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Top),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Top),depth)
													});
									;
								}
						
								
								// back side									
								if(wall.Back){

									b.Color=c2;	

									g.FillPolygon(b,
										new PointF[]{
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Top),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Top),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Bottom),depth)
													});
								}

								// bottom side
								
								if(wall.Bottom){
									b.Color=Wall.GetSideColor(c2,WallSide.Bottom);

									g.FillPolygon(b,
										new PointF[]{
														new PointF(leftface.Left,leftface.Bottom),
														new PointF(leftface.Right,leftface.Bottom),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Bottom),depth)
													});
								}


								
							}		
						}

						// The brush exists only on the interlaced path, so it is disposed here,
						// inside that branch.
						b.Dispose();
					}
				}
				#endregion

				#region if vertical		
				else{		
			

					// non interlaced
					if(this.XYStyle.Interlaced == false)
					{
						for(int i=0;i<labels.Count;i++)
						{                            
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);

							// For a vertical axis the walls are Left, Back and Right, and the
							// inverted flag starts the lines at the viewport Right instead of
							// Left.
							if(opppositeAxisInverted)
							{
								tp1.X=tp2.X=viewport.Right;
								dp1.X=bp2.X=viewport.Left;
							}else{
								tp1.X=tp2.X=viewport.Left;
								dp1.X=bp2.X=viewport.Right;
							}
							
							tp1.Y=tp2.Y=dp1.Y=bp2.Y=pt.Y;
							
							tp2=Graphics2D.MakeDepth(tp2,depth);
							dp1=Graphics2D.MakeDepth(dp1,depth);

							// left grid line
							if(wall.Left)
								g.DrawLine(p,tp1,tp2);

							// back grid line
							if(wall.Back)
								g.DrawLine(p,tp2,dp1);

							// right grid line
							if(wall.Right)
								g.DrawLine(p,dp1,bp2);
						}
					}else{
						
						float previousValue=0f;
						float previousValue2=0f;
						Color c2=Color.FromArgb((int)XYStyle.MajorGrid.Alpha,XYStyle.AlternateColor);
						SolidBrush b=new SolidBrush(c2);

						// sort labels for interlace
						labels.SortbyValue();

						for(int i=0;i<labels.Count;i++)
						{
                            PointF pt = (PointF)plot.World2Screen(labels[i].Location);


							if(opppositeAxisInverted)
							{
								tp1.X=tp2.X=viewport.Right;
								dp1.X=bp2.X=viewport.Left;
							}else{
								tp1.X=tp2.X=viewport.Left;
								dp1.X=bp2.X=viewport.Right;
							}

							
							tp1.Y=tp2.Y=dp1.Y=bp2.Y=pt.Y;
							
							tp2=Graphics2D.MakeDepth(tp2,depth);
							dp1=Graphics2D.MakeDepth(dp1,depth);

							// Bands are filled for even i from 2 on; the left and right faces are
							// shaded with Wall.GetSideColor, and the back face uses the plain
							// alternate color.
							if(i != 0 && i%2 == 0){

								// left side
								if(wall.Left){
									b.Color=Wall.GetSideColor(c2,WallSide.Left);	

									g.FillPolygon(b,
										new PointF[]{
														tp1,
														tp2,
														new PointF(tp2.X,previousValue2),
														new PointF(tp1.X,previousValue)
													});
									;
								}
						
								
								// back side									
								if(wall.Back){

									b.Color=c2;	

									g.FillPolygon(b,
										new PointF[]{
														tp2,
														dp1,
														new PointF(dp1.X,previousValue2),
														new PointF(tp2.X,previousValue2)
													});
								}

								// right side
								
								if(wall.Right){
									b.Color=Wall.GetSideColor(c2,WallSide.Right);

									g.FillPolygon(b,new PointF[]{
												   dp1,
												   bp2,
												   new PointF(bp2.X,previousValue),
												   new PointF(dp1.X,previousValue2)												   
										});
								}

							}

							// grid lines
							if(wall.Left)
								g.DrawLine(p,tp1,tp2);

							if(wall.Back)								
								g.DrawLine(p,tp2,dp1);

							if(wall.Right)
								g.DrawLine(p,dp1,bp2);

							// Saved after drawing so the next even label's band starts from this
							// line's front and back Y.
							previousValue=tp1.Y;
							previousValue2=tp2.Y;
						}
						
						// With an even label count of two or more, bands run from the outer labels
						// to the viewport bottom and top edges on each enabled wall.
						if((labels.Count %2 == 0)&&(labels.Count>1))
						{
							PointF left,right;

							if(XYStyle.Inverted){
								left = (PointF)plot.World2Screen(labels[labels.Count-1].Location);
								right= (PointF)plot.World2Screen(labels[0].Location);
							}else{
								left = (PointF)plot.World2Screen(labels[0].Location);
								right= (PointF)plot.World2Screen(labels[labels.Count-1].Location);
							}
							
										
							if(left.Y < plot.ViewportBound.Bottom)
							{
								int tmp1=plot.ViewportBound.Bottom;															
								// The rectangle spans the front X range from tp1 to bp2 and runs
								// from the label to the viewport bottom; its left and right edges
								// are extruded by depth for the side walls, and the whole
								// rectangle is shifted by depth for the back wall.
								RectangleF rightface=RectangleF.FromLTRB( 
									tp1.X,Math.Min(left.Y,tmp1),bp2.X,Math.Max(left.Y,tmp1));
										
								// left side
								if(wall.Left){
									b.Color=Wall.GetSideColor(c2,WallSide.Left);	

									g.FillPolygon(b,
										new PointF[]{
														new PointF(rightface.Left,rightface.Top),
														new PointF(rightface.Left,rightface.Bottom),
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Top),depth)

													});
									;
								}
						
								
								// back side									
								if(wall.Back){

									b.Color=c2;	

									g.FillPolygon(b,
										new PointF[]{
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Top),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Top),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Left,rightface.Bottom),depth)														
													});
								}

								// right side								
								if(wall.Right){
									b.Color=Wall.GetSideColor(c2,WallSide.Right);

									g.FillPolygon(b,
										new PointF[]{
														new PointF(rightface.Right,rightface.Top),
														new PointF(rightface.Right,rightface.Bottom),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(rightface.Right,rightface.Top),depth)
													});
								}


							}

							// The same faces are built for the band between the right label and
							// the viewport top, when that label lies below it.
							if(right.Y > plot.ViewportBound.Top){
								int tmp2=plot.ViewportBound.Top;															

								RectangleF leftface=RectangleF.FromLTRB( 
									tp1.X,Math.Min(right.Y,tmp2),bp2.X,Math.Max(right.Y,tmp2));
										

								// left side
								if(wall.Left){
									b.Color=Wall.GetSideColor(c2,WallSide.Left);	

									g.FillPolygon(b,
										new PointF[]{
														new PointF(leftface.Left,leftface.Top),
														new PointF(leftface.Left,leftface.Bottom),
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Top),depth)	
													});
									;
								}
						
								
								// back side									
								if(wall.Back){

									b.Color=c2;	

									g.FillPolygon(b,
										new PointF[]{
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Top),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Top),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Left,leftface.Bottom),depth)
													});
								}

								// right side								
								if(wall.Right){
									b.Color=Wall.GetSideColor(c2,WallSide.Right);

									g.FillPolygon(b,
										new PointF[]{
														new PointF(leftface.Right,leftface.Top),
														new PointF(leftface.Right,leftface.Bottom),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Bottom),depth),
														Graphics2D.MakeDepth(new PointF(leftface.Right,leftface.Top),depth)														
													});
								}

							}		
						}

						b.Dispose();
					}
				}
				#endregion



				// Disposed once both orientation branches have finished.
				p.Dispose();
			}
		}



		/// <summary>
		/// Replaces only this axis's span of the current DataBound: the X range for a horizontal
		/// axis, the Y range for a vertical one, keeping the other dimension. Example: DataBound
		/// (0,0) to (10,5) on a horizontal axis with min 2 and max 8 becomes (2,0) to (8,5).
		/// FromLTRB does not reorder, so a min above max gives a negative width or height.
		/// </summary>
		public void SetAxisDataRange(float min,float max)
		{
			RectangleF rangeBound=base.DataBound;

			if(Style.AxisType==AxisTypes.Horizontal){
				rangeBound=RectangleF.FromLTRB(min,rangeBound.Top,max,rangeBound.Bottom);
			}else{
				rangeBound=RectangleF.FromLTRB(rangeBound.Left,min,rangeBound.Right,max);
			}

            

			// set data bound none transform
			this.SetDataBound(rangeBound);
			// Listeners receive the new bound with the Unit scale type after it is stored, and
			// then Invalidated is raised.
			OnDataBoundChanged(new DataBoundEventArgs(rangeBound,this.Style.AxisType,AxisScaleTypes.Unit));
			OnInvalidated(EventArgs.Empty);
		}






        public override AxisSpaceInfo PreRenderInfo(Plot plot, Graphics g, RectangleF testBound)
        {
            // The base layout info is reused, and the scroll bar width is added only when the
            // scroll bar is visible, so layout leaves room for it.
            AxisSpaceInfo spaceInfo = base.PreRenderInfo(plot, g, testBound);
            if (this.XYStyle.ScrollBar.Visible) spaceInfo.SrollBarWidth = this.XYStyle.ScrollBar.Size;
            return spaceInfo;
        }

	}
    
}
