using System;
using System.Drawing;
using System.ComponentModel;
using System.Web.UI;


using Valdezo.Glib;
using Valdezo.Glib.Grid;
using Valdezo.Glib.Axis.Scroll;
using Valdezo.Utils.Debug;

namespace Valdezo.Glib.Axis 
{
	/// <summary>
	/// Axis Style used for XYCharts.
	/// </summary>		
	public class XYAxisStyle : AxisStyle 
	{			
		/// <summary>
		/// Axis inversion changes where values sit on the axis, so it raises a position change
		/// rather than a style change.
		/// </summary>
		private bool inverted;
		private Color alternateColor;
		private bool interlaced;
		private MajorGrid majorGrid;
		private MinorGrid minorGrid;
		private ScrollBar scrolling;

		/// <summary>
		/// Constructor of the axis style.
		/// </summary>
		public XYAxisStyle()
		{    
			interlaced = false;
			// This must match the DefaultValue attribute on AlternateColor, or the designer will
			// persist a value that is really the default.
			this.alternateColor = Color.LightSteelBlue;
			inverted = false;
		}		   
		/// <summary>
		/// Constructor of the axis style.
		/// </summary>
		/// <param name="axisName">The name of the axis.</param>
		/// <param name="axisType">The type of the axis.</param>
		public XYAxisStyle (String axisName,AxisTypes axisType): this ()
		{               
			
			MDebug.Log( " (XYAxisStyle) Constructor "  );

			// These setters go to the base class. They are read-only in the property grid but
			// still settable from code.
			this.Name = axisName; 			
			this.AxisType = axisType;			
		}

		/// <summary>
		/// The ScrollBar style.
		/// </summary>
		[DescriptionAttribute ("The scroll bar style.")]		
		[NotifyParentPropertyAttribute (true)]			
		[PersistenceMode (PersistenceMode.InnerProperty)]	
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Content)]					
		public ScrollBar ScrollBar
		{
			get 
			{ 			
				// The scroll bar is created and subscribed on first read, so the getter never
				// returns null. Reading it is enough to attach the handler.
				if( scrolling == null )			
				{
					scrolling = new ScrollBar();
					this.scrolling.StyleChanged+=new EventHandler(ScrollBarStyleChanged);						
				}
				return this.scrolling ; 
			}

			set 
			{ 	
				if( this.scrolling != value )
				{					
					// The handler is removed from the previous bar and added to the new one, so
					// each bar is subscribed at most once.
					if( this.scrolling != null )
						this.scrolling.StyleChanged-=new EventHandler(ScrollBarStyleChanged);
					this.scrolling = value; 	
					this.scrolling.StyleChanged+=new EventHandler(ScrollBarStyleChanged);						
					OnStyleChanged (EventArgs.Empty);					
				}
			}
		}

		[NotifyParentPropertyAttribute (true)]	
		[DescriptionAttribute ("The major grid style of the axis.")]		
		[PersistenceMode (PersistenceMode.InnerProperty)]
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Content)]		
		public MajorGrid MajorGrid
		{
			get 
			{  
				// Both StyleChanged and VisibleChanged go to the same handler, so hiding or
				// showing the grid is reported as a style change.
				if( this.majorGrid == null )
				{
					this.majorGrid = new MajorGrid();
					this.majorGrid.StyleChanged += new System.EventHandler(MajorGridStyleChanged);	
					this.majorGrid.VisibleChanged += new System.EventHandler(MajorGridStyleChanged);	
				}
				return this.majorGrid ; 

			}

			set 
			{ 				
				if( this.majorGrid!=value )
				{
					if( this.majorGrid != null )
					{
						this.majorGrid.StyleChanged -= new System.EventHandler(MajorGridStyleChanged);	
						this.majorGrid.VisibleChanged -= new System.EventHandler(MajorGridStyleChanged);	
					}
					// The previous grid's handlers are removed before the new grid is wired.
					// A null value fails on the next line, after the
					// field has already been cleared.
					this.majorGrid = value; 		
					this.majorGrid.StyleChanged += new System.EventHandler(MajorGridStyleChanged);	
					this.majorGrid.VisibleChanged += new System.EventHandler(MajorGridStyleChanged);	
					this.OnStyleChanged (System.EventArgs.Empty);	
				}

			}
		}

		[NotifyParentPropertyAttribute (true)]									
		[DescriptionAttribute ("The minor grid style of the axis.")]		
		[PersistenceMode (PersistenceMode.InnerProperty)]	
		[DesignerSerializationVisibility (DesignerSerializationVisibility.Content)]		
		public MinorGrid MinorGrid
		{
			get 
			{
				if( this.minorGrid == null )
				{
					this.minorGrid = new MinorGrid();
					// Minor grid scale changes are reported as style changes, not position
					// changes, through MinorGridScaleChanged.
					this.minorGrid.GridScaleChanged += new EventHandler (MinorGridScaleChanged);		
					this.minorGrid.StyleChanged += new EventHandler (MinorGridStyleChanged);					
					this.minorGrid.VisibleChanged += new EventHandler (MinorGridStyleChanged);					
				}
				return this.minorGrid ; 
			}
			set 
			{
				if( this.minorGrid != value  )
				{
					if( this.minorGrid != null )
					{
						this.minorGrid.GridScaleChanged -= new EventHandler( MinorGridScaleChanged );
						this.minorGrid.StyleChanged -= new EventHandler( MinorGridStyleChanged );
						this.minorGrid.VisibleChanged -= new EventHandler( MinorGridStyleChanged );
					}
					// The minor grid is wired to three events on each assignment, matching the
					// lazy getter, so a set instance reports the same changes as a created one.
					this.minorGrid = value; 	
					this.minorGrid.GridScaleChanged += new EventHandler( MinorGridScaleChanged );										
					this.minorGrid.StyleChanged += new EventHandler( MinorGridStyleChanged );					
					this.minorGrid.VisibleChanged += new EventHandler( MinorGridStyleChanged );					
					this.OnStyleChanged (System.EventArgs.Empty);	
				}
			}
		}

		/// <summary>
		/// Value to show that Inverted is used or not.
		/// </summary>
		[NotifyParentPropertyAttribute (true)]							
		[DescriptionAttribute ("Inverted the axis.")]		
		[DefaultValue(false)]
		public virtual bool Inverted 
		{
			get { return inverted ; }
			set { 
					if( inverted != value)
					{	
						inverted = value ;
						// Only a real change raises the event. Setting the same value again is
						// silent.
						OnPositionChanged (EventArgs.Empty);	
					}
				} 
		}
					
		/// <summary>
		/// Value to show if the Major grid uses the interlace color.
		/// </summary>
		[NotifyParentPropertyAttribute (true)]							
		[Category ("Appearance")]
		[DescriptionAttribute ("Indicated used the interlace color at grid.")]		
		[DefaultValue(false)]
		public virtual bool Interlaced 
		{
			get { return this.interlaced ; }
			set
			{
				if( this.interlaced != value )
				{

					// The field is set before the grid is made visible. If turning the grid on
					// raises a change through VisibleChanged, handlers already see Interlaced as
					// true.
					interlaced = value ;                    
					// Turning interlacing on forces the major grid visible, because the alternate
					// colour is drawn on that grid. Turning it off leaves visibility as it is.
					// Reading MajorGrid here creates the grid if it does not exist yet.
					if(!MajorGrid.Visible)
					{
						if(value)
							MajorGrid.Visible = true ;
					}
					OnStyleChanged (EventArgs.Empty);	
				}

			}

		}	
			
		/// <summary>
		/// Alternate color used for Major grid.
		/// </summary>
		[NotifyParentPropertyAttribute (true)]					
		[Category ("Appearance")]
		[DescriptionAttribute ("The color used for interlace on this Major grid.")]			
		[DefaultValue(typeof (Color),"LightSteelBlue")]		
		public virtual Color AlternateColor
		{
			get { return this.alternateColor  ; }
			set 
			{ 
				if( this.alternateColor != value )
				{
					this.alternateColor = value;  
					OnStyleChanged (EventArgs.Empty);	
				}

			}			
		}

		/// <summary>
		/// The name of the axis.
		/// </summary>
		[ReadOnly(true)]		
		[DescriptionAttribute ("The name of the axis.")]			
		public override string Name
		{
			get{ return base.Name;}
			set {  base.Name = value;		}
		}
		/// <summary>
		/// The type of the axis.
		/// </summary>
		[ReadOnly(true)]			
		[DescriptionAttribute ("The type of the axis.")]			
		public override AxisTypes AxisType
		{
			get{ return base.AxisType;}
			set {  base.AxisType = value; }
		}

		private void MajorGridStyleChanged( object  sender, EventArgs e)
		{		
			OnStyleChanged (e);
		}	

		private void MinorGridStyleChanged( object  sender, EventArgs e)
		{				
			OnStyleChanged (e);
		}
		private void MinorGridScaleChanged( object  sender, EventArgs e)
		{	
			OnStyleChanged (e);
		}



		private void ScrollBarStyleChanged( object  sender, EventArgs e)
		{							
			OnStyleChanged (e);
		}

	}	
}
