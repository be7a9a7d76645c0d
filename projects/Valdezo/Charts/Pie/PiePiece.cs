/*
 * Models one slice of a pie chart and draws it with GDI+, using a center point, a radius and start
 * and sweep angles in degrees. Setting a visual property raises StyleChanged, and
 * PiePieceCollection forwards these events to whoever subscribed to its ItemChanged when the piece
 * was added. Draw fills the slice with the highlight or fill color, layers an optional Light or
 * Glass shading pass on top, then outlines it. The same bounding square, from the center minus the
 * radius with side twice the radius, drives drawing, hit testing (Contains) and the path from
 * GetPath. Helper methods place points along the bisector or the arc of the slice, for labels or
 * outlines.
 */
using System;
using System.Collections ;
using System.Drawing ;
using System.Drawing.Drawing2D;

namespace Valdezo.Charts.Pie
{

	public class PiePiece
	{
		/// <summary>
		/// Center of the full circle the slice is cut from, not the slice's own middle.
		/// </summary>
		PointF location ;
		float  radius ;
		/// <summary>
		/// Start and sweep are in degrees, as GDI+ FillPie and AddPie take them, with positive
		/// sweep turning clockwise on screen.
		/// </summary>
		float  start ;
		float  sweepAngle ;
		string name ;
		string text ;
		/// <summary>
		/// Stored and reported through Status only; Draw does not read it.
		/// </summary>
		PiePieceStatus status ;
		Color   fillColor ;
		/// <summary>
		/// When not Transparent this replaces fillColor in Draw.
		/// </summary>
		Color   highlightColor ;
		Color   borderColor ;
		int     borderWidth ;
		LightEffect lightEffect ;

		public event EventHandler StyleChanged ;

		public PiePiece()
		{
			this.borderWidth  = 1 ;
			this.borderColor  = Color.Transparent ;
			this.fillColor    = Color.Yellow ;
			this.lightEffect  = LightEffect.None ;

			this.name   = "PiePiece" ;
			this.text   = "Text" ;

			this.status = PiePieceStatus.Center ;
			this.highlightColor = Color.Transparent ;
		}

		public PiePiece( PointF location , float radius , float start , float sweep ): this()
		{
			this.location   = location ;
			this.radius     = radius ;
			this.start      = start ;
			this.sweepAngle = sweep ;
			this.status     = PiePieceStatus.Center ;
			this.highlightColor =  Color.Transparent ;
		}

		/// <summary>
		/// Like the other style setters, this one raises StyleChanged only when the value really
		/// changes, so assigning the current value is silent.
		/// </summary>
		public PiePieceStatus Status
		{
			get => status ;
			set
			{
				if( this.status != value )
				{
					this.status = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public string Text 
		{
			get => text ;
			set
			{
				if( this.text != value )
				{
					this.text = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		/// <summary>
		/// Unlike the style setters, Name never raises StyleChanged.
		/// </summary>
		public string Name 
		{
			get => name ;
			set
			{
				if( this.name != value )
					this.name = value ;
			}
		}

		public LightEffect LightEffect
		{
			get => lightEffect ;
			set
			{
				if( this.lightEffect != value )
				{
					this.lightEffect = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}

		}

		public Color HighLightColor 
		{
			get => highlightColor ;
			set
			{
				if( this.highlightColor != value )
				{
					this.highlightColor = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}
		public Color FillColor 
		{
			get => fillColor ;
			set
			{
				if( this.fillColor != value )
				{
					this.fillColor = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public Color BorderColor 
		{
			get => borderColor ;
			set
			{
				if( this.borderColor != value )
				{
					this.borderColor = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public int BorderWidth 
		{
			get => borderWidth ;
			set
			{
				if( this.borderWidth != value )
				{
					this.borderWidth = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public PointF Location
		{
			get => location ;
			set
			{
				if( location != value )
				{
					location = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public float Radius
		{
			get => radius ;
			set
			{
				if( radius != value )
				{
					radius = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public float StartAngle
		{
			get => start ;
			set
			{
				if( start != value )
				{
					start = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		public float SweepAngle 
		{
			get => sweepAngle ;
			set
			{
				if( value != sweepAngle )
				{
					sweepAngle = value ;
					OnStyleChanged( EventArgs.Empty ) ;
				}
			}
		}

		/// <summary>
		/// Nothing is drawn for a non-positive radius or a zero sweep; a negative sweep still
		/// draws, counter-clockwise.
		/// </summary>
		public virtual void Draw( Graphics g )
		{
			if( radius > 0 && sweepAngle != 0 )
			{
				RectangleF rect = new RectangleF( 
					this.location.X - this.radius,
					this.location.Y - this.radius,
					this.radius * 2,
					this.radius * 2 );

				Color fill = fillColor ;
				if( highlightColor != Color.Transparent )
					fill = highlightColor ;


				// A Transparent fill skips both the fill and the light effect, but the border
				// below can still be drawn.
				if( fill != Color.Transparent ) 
				{
					SolidBrush brush = new SolidBrush( fill ) ;
			
					g.FillPie( brush , rect.X , rect.Y , rect.Width , rect.Height , this.start , this.sweepAngle );

					// The effect paints semi-transparent shading over the solid fill already
					// drawn, so it must come after FillPie.
					switch( lightEffect ) 
					{
						case LightEffect.Light :
							FillLightEffect( g , rect ) ;
							break ;
						case LightEffect.Glass :
							FillGlassEffect( g , fill , rect ) ;
							break ;
					}
					brush.Dispose() ;
				}

				// With the defaults from the constructor (border color Transparent), no outline
				// appears until BorderColor is set.
				if( borderWidth > 0 && borderColor != Color.Transparent )
				{
					Pen p = new Pen( borderColor , (float) borderWidth ) ;
					g.DrawPie( p , rect.X , rect.Y , rect.Width , rect.Height , start , sweepAngle );
					p.Dispose() ;
				}

			}
		}

		protected virtual void FillLightEffect( Graphics g , RectangleF pieBound )
		{
			// Grows the square by 0.3 on every side, so a 100-wide square becomes 100.6 wide,
			// covering the edge of the fill below.
			pieBound.Inflate( 0.3f , 0.3f ) ;

			float focusScale = 0.8f ;

			GraphicsPath piePath = new GraphicsPath () ;
			piePath.AddPie(pieBound.X , pieBound.Y , pieBound.Width , pieBound.Height , this.start , this.sweepAngle );

			PathGradientBrush pgBrush = new PathGradientBrush( piePath ) ;
			// Centering the gradient on the circle's center makes the shading radiate from the
			// pie's middle, not from the slice's own centroid.
			pgBrush.CenterPoint = new PointF( location.X , location.Y ) ;
			pgBrush.CenterColor = Color.FromArgb( 128 , Color.White ) ;
			pgBrush.FocusScales = new PointF( focusScale ,focusScale ) ;
			pgBrush.SurroundColors = new Color[] {Color.FromArgb( 128 , Color.Black )} ;

			g.FillPie( pgBrush , pieBound.X , pieBound.Y , pieBound.Width , pieBound.Height , this.start , this.sweepAngle );

			pgBrush.Dispose() ;
			piePath.Dispose() ;
		}

		/// <summary>
		/// Three passes: two use a gradient over the whole inflated ellipse, fading from
		/// translucent white toward the given color at focus scales 0.85 then 0.70; the third
		/// reuses the brush with the pie center and a white-to-black shading as in FillLightEffect.
		/// </summary>
		protected virtual void FillGlassEffect( Graphics g , Color color , RectangleF pieBound )
		{
			
			pieBound.Inflate( 0.3f , 0.3f ) ;

			float focusScale1 = 0.9f ;
			float focusScale2 = 0.85f ;
			float focusScale3 = 0.70f ;

			GraphicsPath pieBoundPath = new GraphicsPath();
			pieBoundPath.AddEllipse( pieBound ) ;


			PathGradientBrush brsh = new PathGradientBrush( pieBoundPath );
			brsh.CenterColor = Color.FromArgb( 80 , Color.White ) ;
			brsh.FocusScales = new PointF( focusScale2 ,focusScale2 ) ;
			brsh.SurroundColors = new Color[] { color } ;

			g.FillPie(brsh , pieBound.X , pieBound.Y , pieBound.Width , pieBound.Height , start , sweepAngle ) ;
			brsh.FocusScales = new PointF( focusScale3 , focusScale3 ) ;

			g.FillPie(brsh , pieBound.X , pieBound.Y , pieBound.Width , pieBound.Height , start , sweepAngle ) ;

			// Rebuilds the path as the slice before the last pass; the same brush object is then
			// retuned with a new center, colors and focus.
			pieBoundPath.Reset() ;
			pieBoundPath.AddPie(pieBound.X , pieBound.Y , pieBound.Width , pieBound.Height , this.start , this.sweepAngle );
			brsh.CenterPoint = new PointF( location.X , location.Y ) ;
			brsh.CenterColor = Color.FromArgb( 128 , Color.White ) ;
			brsh.FocusScales = new PointF( focusScale1 ,focusScale1 ) ;
			brsh.SurroundColors = new Color[] { Color.FromArgb( 128 , Color.Black ) };

			g.FillPie(brsh , pieBound.X , pieBound.Y , pieBound.Width , pieBound.Height , start , sweepAngle ) ;
			brsh.Dispose() ;
			pieBoundPath.Dispose() ;
		}

		/// <summary>
		/// Hit test against the same shape Draw fills, without the 0.3 inflation; it builds a fresh
		/// path on each call.
		/// </summary>
		public bool Contains(int x , int y )
		{
			RectangleF rect = new RectangleF( 
				this.location.X - this.radius,
				this.location.Y - this.radius,
				this.radius * 2,
				this.radius * 2 );

			GraphicsPath path = new GraphicsPath() ;

			path.AddPie(rect.X , rect.Y , rect.Width , rect.Height , start , sweepAngle );
			bool isVisible = path.IsVisible( x , y );
			path.Dispose() ;

			return isVisible ;
		}

		/// <summary>
		/// The caller owns the returned path and must dispose it.
		/// </summary>
		public GraphicsPath GetPath( )
		{
			RectangleF rect = new RectangleF( 
				this.location.X - this.radius,
				this.location.Y - this.radius,
				this.radius * 2,
				this.radius * 2 );

			GraphicsPath path = new GraphicsPath() ;
			path.AddPie(rect.X , rect.Y , rect.Width , rect.Height , start , sweepAngle );

			return path ;
		}

		internal PiePieceStatus GetStatus(PointF center )
		{
			PiePieceStatus stat = PiePieceStatus.Center ;
			return stat ;
		}

		/// <summary>
		/// Share of a full circle in percent, e.g. a 90 degree sweep gives 25.
		/// </summary>
		public float GetPercentageValue()
		{
			return GetPercentageValue( 360 ) ;
		}
		
		/// <summary>
		/// A maximumAngle of zero divides by zero in float, giving Infinity or NaN rather than an
		/// exception.
		/// </summary>
		public float GetPercentageValue( float maximumAngle )
		{
			return this.sweepAngle / maximumAngle * 100 ;
		}

		/// <summary>
		/// Point on the slice's bisector at half the radius, e.g. center (100,100), radius 50,
		/// start 0, sweep 90 gives angle 45 and about (117.7, 117.7).
		/// </summary>
		public PointF GetCenter( )
		{
			PointF pCenter = new PointF( 0 , 0 ) ;
			// This factor scales the degree angle into radians for Math.Cos and Math.Sin.
			double angle = 0.017453292519943295 * (start + sweepAngle / 2.0 )   ;

			pCenter.X  = ( float ) ( location.X  + (radius / 2.0) * Math.Cos( angle ) );
			pCenter.Y  = ( float ) ( location.Y  + (radius / 2.0) * Math.Sin( angle ) );

			return pCenter ;
		}

		/// <summary>
		/// The parameter shadows the radius field, so the point lies on the bisector at the given
		/// distance, not at the slice's radius.
		/// </summary>
		public PointF GetPoint( int radius )
		{
			PointF pCenter = new PointF( 0 , 0 ) ;
			double angle = 0.017453292519943295 * (start + sweepAngle / 2.0 )   ;


			pCenter.X  = ( float ) ( location.X  + (radius ) * Math.Cos( angle ) );
			pCenter.Y  = ( float ) ( location.Y  + (radius ) * Math.Sin( angle ) );

			return pCenter ;
		}

		/// <summary>
		/// Same bisector as GetCenter but at the full radius, i.e. the middle of the outer arc.
		/// </summary>
		public PointF GetRim( )
		{
			PointF pCenter = new PointF( 0 , 0 ) ;
			double angle = 0.017453292519943295 * (start + sweepAngle / 2.0 )   ;

			pCenter.X  = ( float ) ( location.X  + radius * Math.Cos( angle ) );
			pCenter.Y  = ( float ) ( location.Y  + radius * Math.Sin( angle ) );

			return pCenter ;
		}

		/// <summary>
		/// True gives the arc point at the start angle, false the point at start plus sweep.
		/// </summary>
		protected PointF PointInArc( bool start )
		{
			PointF point = new PointF( 0 ,0 ) ;
			double angle = 0.0 ;

			if( start )
				angle = 0.017453292519943295 * (this.start )   ;
			else 
				angle = 0.017453292519943295 * (this.start + sweepAngle  )   ;

			point.X  = ( float ) ( location.X  + radius * Math.Cos( angle ) );
			point.Y  = ( float ) ( location.Y  + radius * Math.Sin( angle ) );
			return point ;
		}

		/// <summary>
		/// Arc point at the given number of degrees past the start angle.
		/// </summary>
		protected PointF PointInArc( int sweep )
		{
			PointF point = new PointF( 0 ,0 ) ;
			double angle = 0.0 ;

			angle = 0.017453292519943295 * (this.start + sweep  )   ;

			point.X  = ( float ) ( location.X  + radius * Math.Cos( angle ) );
			point.Y  = ( float ) ( location.Y  + radius * Math.Sin( angle ) );
			return point ;
		}

		/// <summary>
		/// Uses the passed start rather than the field, keeping the field center and radius.
		/// </summary>
		protected PointF PointInArc( float start , float sweep )
		{
			PointF point = new PointF( 0 ,0 ) ;
			double angle = 0.0 ;

			angle = 0.017453292519943295 * (start + sweep  )   ;

			point.X  = ( float ) ( location.X  + radius * Math.Cos( angle ) );
			point.Y  = ( float ) ( location.Y  + radius * Math.Sin( angle ) );
			return point ;
		}

		protected virtual void OnStyleChanged(EventArgs e)
		{
			// The event field is null while nobody has subscribed.
			if (StyleChanged != null)
			{
				StyleChanged(this, e) ;
			}
		}
	}

	/// <summary>
	/// Holds pieces in an ArrayList; only Add renames pieces and wires their StyleChanged to
	/// ItemChanged.
	/// </summary>
	public class PiePieceCollection : ICollection
	{
		ArrayList items ;
		public event EventHandler ItemChanged ;

		public PiePieceCollection()
		{
			items = new ArrayList() ;
		}

		public PiePiece this[int index] 
		{
			get
			{
				// Accepts only 0 to Count-1 and throws ArgumentOutOfRangeException otherwise.
				if( index < 0 || index >= items.Count )
					throw new System.ArgumentOutOfRangeException( "index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString())) ;

				return (PiePiece) items[index] ;
			}
		}

		public int Add(PiePiece item) 
		{
			// Pieces still bearing the constructor's default name get the current count appended,
			// so the third piece added becomes "PiePiece2"; custom names are kept.
			if( item.Name == "PiePiece" )
				item.Name = "PiePiece" + items.Count.ToString() ;

			int index =  items.Add( item ) ;
			// Attaches the ItemChanged subscribers present at this moment; handlers added to
			// ItemChanged later are not attached to pieces already in the list, and nothing is
			// attached if it has none.
			item.StyleChanged += this.ItemChanged ;

			return index ;
		}
		/// <summary>
		/// Adds the items as given, without renaming them or attaching ItemChanged.
		/// </summary>
		public void AddRange(ICollection items)
		{
			this.items.AddRange( items ) ;
		}

		/// <summary>
		/// Only takes the piece out of the list; any handler attached in Add stays on the piece.
		/// </summary>
		public virtual void Remove(PiePiece obj)
		{
			items.Remove( obj ) ;
		}

		public virtual void RemoveAt(int index) 
		{
			items.RemoveAt( index ) ;
		}

		public void Clear() 
		{
			items.Clear() ;
		}

		public virtual int IndexOf(object value) 
		{
			return items.IndexOf( value ) ;
		}

		/// <summary>
		/// Inserts without renaming or attaching ItemChanged, and accepts any object, which the
		/// indexer later casts to PiePiece.
		/// </summary>
		public virtual void Insert(int index, object value) 
		{
			items.Insert( index , value ) ;
		}

		public virtual bool Contains(object item) 
		{
			return items.Contains( item ) ;
		}

		public IEnumerator GetEnumerator() 
		{
			return items.GetEnumerator() ;
		}

		#region ICollection Members

		public int Count 
		{
			get => items.Count ;
		}

		public bool IsSynchronized 
		{
			get => items.IsSynchronized ;
		}

		public object SyncRoot 
		{
			get => items.SyncRoot ;
		}

		public void CopyTo(Array array , int index)
		{
			items.CopyTo( array , index ) ;
		}

		#endregion

		private void OnItemChanged(object sender, EventArgs e)
		{
			if (ItemChanged != null ) 
			{
				ItemChanged(sender , e) ;
			}
		}
	}

}
