using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Drawing.Printing;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Utils.TxtFormat;

#pragma warning disable 1591

namespace Valdezo.Charts
{



	/// <summary>
	/// Summary description for DataPointLabel.
	/// </summary>
	/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//CLASS[@name="DataPointLabel"]/*' />
	public class DataPointLabel : Valdezo.Charts.IDataPointLabel
	{
		private System.Collections.ArrayList datapointItems;		
		private float verticalOffset;
		private float horizontalOffSet;
		private bool firstLabel;
		private bool dataSeriesInColumn;
		private bool fitBorder;
		private float maximum;
		private float minimum;
		private Rectangle bound;
		private bool usePlot;

		/// <summary>
		/// initialize a new instance of <see cref="DataPointLabel" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//CONSTRUCTOR[@name="DataPointLabel"]/*' />
		public DataPointLabel():base()
		{
			this.firstLabel=true;
			this.usePlot=true;

			this.datapointItems=new ArrayList();

		}

		/// <summary>
		/// get the <see cref="DataPoint" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//METHOD[@name="DataPointLabel.GetDataPoint(int)"]/*' />
		public DataPoint GetDataPoint(int index)
		{
			// Throws when the index is outside the list.
			return (DataPoint)this.Items[index];
		}

		/// <summary>
		/// get the <see cref="DataPoint" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//METHOD[@name="DataPointLabel.GetDataPoint(int,int)"]/*' />
		public DataPoint GetDataPoint(int col,int row)
		{
			// Returns the first match on both column and row, or DataPoint.Empty when none
			// matches.
			foreach(DataPoint dp in this.Items)
			{
				if(dp.RowNumber==row && dp.ColumnNumber==col)
					return dp;
			}

			return DataPoint.Empty;
		}

		/// <summary>
		/// summarize the  <see cref="DataPoint" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//METHOD[@name="DataPointLabel.Count"]/*' />
		public int Count
		{
			get
			{
				return this.Items.Count;

			}
			
		}

		/// <summary>
		/// Clear all <see cref="DataPoint" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//METHOD[@name="DataPointLabel.Clear"]/*' />
		public  void Clear()
		{
			this.Items.Clear();

		}


		/// <summary>
		/// get or set the maximum <see cref="DataPoint" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.MaximumData"]/*' />
		public float MaximumData
		{
				
				get{return this.maximum;}

				set
				{
					if (this.maximum!= value)
						this.maximum= value;
				}
		}

		/// <summary>
		/// get or set the  bound
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.Bound"]/*' />
		public Rectangle Bound
		{
				
			get{return this.bound;}

			set
			{
				if (this.bound!= value)
					this.bound= value;
			}
		}

		/// <summary>
		///get or set the minimum <see cref="DataPoint" />
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.MinimumData"]/*' />
		public float MinimumData
		{
				
				get{return this.minimum;}

				set
				{
					if (this.minimum!= value)
						this.minimum= value;
				}
		}


		/// <summary>
		/// EVENT
		/// </summary>
		public event System.EventHandler ValueChanged;

		/// <summary>
		/// EVENT
		/// </summary>
		public event AutoDrawEventHandler AutoAlignmentDrawRequest;

		/// <summary>
		/// get or set data point whether fit border
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.FitBorder"]/*' />
		public bool FitBorder
		{
			get{return this.fitBorder;}
			set
			{
				// FitBorder and FirstDataPoint share one flag: setting FitBorder overwrites
				// FirstDataPoint with its opposite.
				this.fitBorder=value;
				if(this.fitBorder==true)this.firstLabel=false;
				else this.firstLabel=true;
			}
		}

		/// <summary>
		/// get or set data point whether use plot
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.UsePlot"]/*' />
		public	bool UsePlot
		{
			get{return usePlot;}
			set{this.usePlot=value;}
		}

		/// <summary>
		/// get or set data point whether in column
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.DataSeriesInColumn"]/*' />
		public bool DataSeriesInColumn
		{
			set
			{
				if (this.dataSeriesInColumn!= value)
				{
					this.dataSeriesInColumn= value;
				}
			}
			get{return dataSeriesInColumn;}
		}

		/// <summary>
		/// get -or set first data point
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.FirstLabel"]/*' />
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool FirstDataPoint
		{
			set
			{
				if (this.firstLabel!= value)
				{
					this.firstLabel= value;
				}
			}
			get{return firstLabel;}
		}
	
		/// <summary>
		/// Get items of Data points
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.Items"]/*' />
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public System.Collections.ArrayList Items
		{
			set
			{
				// ValueChanged is raised only when a different list instance is assigned. Add,
				// AddRange and Clear change the list without raising it.
				if(value!=this.datapointItems)
				{
					this.datapointItems=value;
					this.OnValueChanged();
				}
			}
			get
			{
				return this.datapointItems;
			}
		}

		/// <summary>
		/// get -or set the vertical data point offset
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.VerticalOffset"]/*' />
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public float VerticalOffSet
		{
			get{return this.verticalOffset;}
			set{this.verticalOffset=value;}
		}

		/// <summary>
		/// get -or set the horizontal data point offset
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//PROPERTY[@name="DataPointLabel.HorizontalOffset"]/*' />
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public float HorizontalOffSet
		{
			get{return this.horizontalOffSet;}
			set{this.horizontalOffSet=value;}
		}

		/// <summary>
		/// add one item of <see cref="DataPoint" />
		/// </summary>
		public void Add(DataPoint dataPoint)
		{
			this.datapointItems.Add(dataPoint);
		}

		/// <summary>
		/// add many items of <see cref="DataPoint" />
		/// </summary>
		public virtual void AddRange(DataPoint[] dataPoint)
		{
			this.datapointItems.AddRange(dataPoint);
		}

		/// <summary>
		/// Seach the data point by Binary
		/// </summary>
		public virtual int Search(DataPoint dataPoint)
		{

			// BinarySearch assumes the list is sorted in the order DataPoint compares by. On an
			// unsorted list the result is undefined. A negative result means not found.
			return this.datapointItems.BinarySearch(dataPoint);
		}

		/// <summary>
		/// Seach the data point by column and row
		/// </summary>
		public virtual  DataPoint Search(int column,int row)
		{
			DataPoint tempDataPoint=new DataPoint();

			// The loop runs to the end, so with duplicates the last match wins. With no match, a
			// new default DataPoint is returned.
			foreach(DataPoint point in this.datapointItems )
			{
				if (point.ColumnNumber == column && point.RowNumber ==row)
				{
					tempDataPoint=point;
				}

			}


			return tempDataPoint;
		}

		/// <summary>
		/// update data point
		/// </summary>
		/// <param name="column">column number</param>
		/// <param name="row">row number</param>
		/// <param name="point">3Dpoint</param>
		public virtual bool UpdatePoint(int column,int row,Point3DF point)
		{
			// The stored point is only set when the lookup finds a matching DataPoint. In that
			// case the method returns true. DataPoint is a struct, so the changed copy is written
			// back into the list.
			DataPoint dataPoint=this.Search(column,row);
			int index=this.datapointItems.LastIndexOf(dataPoint);

			if(index!=-1)
			{
				dataPoint.Point=point;
				this.datapointItems[index]=dataPoint;
			}
			else
				return false;

			return true;
	

		}

		/// <summary>
		/// Draw data point
		/// </summary>
		/// <param name="g">a target graphic</param>
		/// <param name="plot">styple object</param>
		/// <param name="styles">data point label styles object</param>
		public void DrawDataPoint( System.Drawing.Graphics g,Plot plot, DataPointLabelStyle styles)
		{
			// Styles without per-series entries use one shared look. Visible is tested per point
			// inside that path, but here only for the per-series path.
			if(styles.DataPointStyles.Count==0)
				DrawSingleStyleDataPoint(g,plot,styles);
			else if(styles.Visible)
			{
				// Each series style is drawn as its own pass over all points. A point mapped by
				// two styles gets two labels.
				foreach (DataPointStyle style in styles.DataPointStyles)
				{
					DrawMultiSeriesDataPoint(g,plot,style,styles.Format);
						
				}
			}

				
		}

		/// <summary>
		/// Convert data point to drawing point
		/// </summary>
		protected virtual PointF ConvertPoint(float x,float y,Valdezo.Glib.Drawing.Drawing2D.Graphics2D plot2D)
		{


			return (PointF)plot2D.World2Screen(x,y);
		}

		/// <summary>
		/// Convert data point to drawing point
		/// </summary>
		protected virtual PointF ConvertPoint(float x, float y,float z, Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot3D)
		{
			return (PointF)plot3D.World2Screen(x,y,z);
		}

		/// <summary>
		/// Darw data points by single styple
		/// </summary>
		/// <param name="g">a target graphic</param>
		/// <param name="plot">Graphics styple</param>
		/// <param name="styles">data points style object</param>
		protected virtual void DrawSingleStyleDataPoint(System.Drawing.Graphics g,Plot plot, DataPointLabelStyle styles)
		{
			PointF ptWorld;
			Point3DF point3D;
			bool inRanger=true;
			
			// This is an exact type comparison. Any plot whose type is not exactly Graphics2D,
			// including a subclass of it, takes the 3D branch.
			if(plot.GetType()==typeof(Valdezo.Glib.Drawing.Drawing2D.Graphics2D))
			{
				Valdezo.Glib.Drawing.Drawing2D.Graphics2D plot2D=plot as Valdezo.Glib.Drawing.Drawing2D.Graphics2D;
				foreach(DataPoint dataPoint in this.datapointItems)
				{

					// The first-row rule: the label on row 0 is drawn only when FirstDataPoint is
					// true. FitBorder true turns FirstDataPoint off.
					if(styles.Visible)
					if(FirstDataPoint || dataPoint.RowNumber!=0)
					{

						// Clipping is switched on before each conversion. The inRanger flag filled
						// in by World2Screen then decides whether the label is drawn at all.
						plot2D.Clipping=true;

						// With UsePlot off, the stored point is taken as screen coordinates and
						// used without conversion or a range check.
						if(this.UsePlot==true)
						{
							// A point with no stored coordinates falls back to row number on X and
							// value on Y.
							if(dataPoint.Point.IsEmpty)
								ptWorld=(PointF)plot2D.World2Screen(new PointF(dataPoint.RowNumber,dataPoint.Value),ref inRanger);

							else

								ptWorld=(PointF )plot2D.World2Screen(new PointF (dataPoint.Point.X,dataPoint.Point.Y),ref inRanger);
						}
						else
							ptWorld=dataPoint.Point.ToPoint2D();

						if(inRanger)
							DrawDataPoint(g,plot2D,dataPoint.ToString(styles.Format),
								styles.Font,styles.ForeColor,styles.Alignment,
								this.VerticalOffSet,this.HorizontalOffSet,
								ptWorld,ptWorld);
					}
				}
			}
			else
			{
				Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot3D=plot as Valdezo.Glib.Drawing.Drawing3D.Graphics3D;
				foreach(DataPoint dataPoint in this.datapointItems)
				{	
					if(styles.Visible)
						if(FirstDataPoint || dataPoint.RowNumber!=0)
					{
						// With no stored point, the row goes on X, the column centre on Y and the
						// value on Z. The 0.5 places the label mid-way across the column's depth
						// slot.
						if(dataPoint.Point.IsEmpty)
							point3D=new Point3DF(dataPoint.RowNumber,dataPoint.ColumnNumber+0.5f,dataPoint.Value);
						else
						{
							// A stored point with Z of 0 is treated as 2D: its Y becomes the
							// height on Z, and the column centre is used for depth.
							if(dataPoint.Point.Z==0)
								point3D=new Point3DF(dataPoint.Point.X,
									dataPoint.ColumnNumber+0.5f,dataPoint.Point.Y);
							else
								point3D=dataPoint.Point;
						}
					
						DrawDataPoint(g,plot3D,dataPoint.ToString(styles.Format),
							styles.Font,styles.ForeColor,styles.Alignment,
							this.VerticalOffSet,this.HorizontalOffSet,
							point3D);
					}
				}

			}


		}

		


		/// <summary>
		/// Draw 3D data point
		/// </summary>
		/// <param name="g">a target graphic</param>
		/// <param name="plot3D">plot 3D styple</param>
		/// <param name="txt">text</param>
		/// <param name="font">text font</param>
		/// <param name="color">txt color </param>
		/// <param name="align">txt alignment</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">Horizontal offset</param>
		/// <param name="pt">point</param>
		protected virtual void DrawDataPoint(System.Drawing.Graphics g,Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot3D,
			string txt,Font font,Color color,ValdezoContentAlignment align,float Voffset,float Hoffset,Point3DF pt)
		{

			// The 3D point is projected to the screen first, so the offsets are applied in
			// screen space.
			DrawDataPoint(g,txt,font,color,align,Voffset,Hoffset,this.ConvertPoint(pt.X,pt.Y,pt.Z,plot3D));
		}
		/// <summary>
		/// Draw data points
		/// </summary>
		/// <param name="g">a target graphic</param>
		/// <param name="plot2D">plot 2d styple</param>
		/// <param name="txt">text</param>
		/// <param name="font">text font</param>
		/// <param name="color">txt color </param>
		/// <param name="align">txt alignment</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">Horizontal offset</param>
		/// <param name="pt">point</param>
		protected virtual void DrawDataPoint(System.Drawing.Graphics g,Valdezo.Glib.Drawing.Drawing2D.Graphics2D plot2D,
			string txt,Font font,Color color,ValdezoContentAlignment align,float Voffset,float Hoffset,PointF pt)
		{	
			StringFormat format=new StringFormat();

			txt=CustomFormat.ToString(txt);

			pt=DataPointAlignment(pt,Voffset,Hoffset,align ,format,txt,font,g);

			SolidBrush brush=new SolidBrush(color);
			g.DrawString(txt,font,brush,pt,format);
			brush.Dispose();
			format.Dispose();
		}

		/// <summary>
		/// Draw data points
		/// </summary>
		/// <param name="g">a target graphic</param>
		/// <param name="plot2D">plot 2d styple</param>
		/// <param name="txt">text</param>
		/// <param name="font">text font</param>
		/// <param name="color">txt color </param>
		/// <param name="align">txt alignment</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">Horizontal offset</param>
		/// <param name="outpt">out point of Data point</param>
		/// <param name="inpt">in point of Data point</param>
		protected virtual void DrawDataPoint(System.Drawing.Graphics g,Valdezo.Glib.Drawing.Drawing2D.Graphics2D plot2D,
			string txt,Font font,Color color,ValdezoContentAlignment align,float Voffset,float Hoffset,PointF outpt,PointF inpt)
		{	
			StringFormat format=new StringFormat();

			txt=CustomFormat.ToString(txt);

			outpt=DataPointAlignment(outpt,inpt,Voffset,Hoffset,align ,format,txt,font,g);

			SolidBrush brush=new SolidBrush(color);
			g.DrawString(txt,font,brush,outpt,format);
			brush.Dispose();
			format.Dispose();
		}


		/// <summary>
		/// Draw data points
		/// </summary>
		/// <param name="g">a target graphic</param>
		/// <param name="txt">text</param>
		/// <param name="font">text font</param>
		/// <param name="color">txt color </param>
		/// <param name="align">txt alignment</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">Horizontal offset</param>
		/// <param name="pt">point</param>
		protected virtual void DrawDataPoint(System.Drawing.Graphics g, string txt,Font font,Color color,ValdezoContentAlignment align,float Voffset,float Hoffset,PointF pt)
		{	
			StringFormat format=new StringFormat();

			txt=CustomFormat.ToString(txt);
			pt=DataPointAlignment(pt,pt,Voffset,Hoffset,align ,format,txt,font,g);

			SolidBrush brush=new SolidBrush(color);
			g.DrawString(txt,font,brush,pt,format);
			brush.Dispose();
			format.Dispose();

		}
		/// <summary>
		/// Draw direct line to identify Datapoints
		/// </summary>
		protected virtual void DrawDirectLine(System.Drawing.Graphics g,PointF pt1,PointF pt2)
		{
			// The round anchor marks the label end of the connector, since the line runs from the
			// start point to the label point.
			Pen line=new Pen(Color.Black);

			line.EndCap=System.Drawing.Drawing2D.LineCap.RoundAnchor;
			g.DrawLine(line,pt1,pt2);

			line.Dispose();




		}
		/// <summary>
		/// Draw data point by multi-style
		/// </summary>
		/// <param name="g">Graphics object</param>
		/// <param name="plot">Plot object</param>
		/// <param name="style">data point style</param>
		/// <param name="format">data point format</param>
		protected virtual void DrawMultiSeriesDataPoint(System.Drawing.Graphics g,Plot plot, DataPointStyle style,DataPointFormat format)
		{

			// Null or empty MappingRange means the style matches no series, so nothing is drawn.
			if(style.MappingRange==null)
				return;
			if(style.MappingRange.Length==0)
				return;

			if(!style.Visible)return;
		


			if(plot.GetType()==typeof(Valdezo.Glib.Drawing.Drawing2D.Graphics2D))
			{
				Valdezo.Glib.Drawing.Drawing2D.Graphics2D plot2D=plot as Valdezo.Glib.Drawing.Drawing2D.Graphics2D;
				PointF ptWorld;

				int tempNumber;

				ArrayList FirstDataPointArray=new ArrayList();

                foreach (DataPoint dataPoint in this.datapointItems)
				{
					// The series number is read from the row when series run in columns, otherwise
					// from the column. It is matched against each entry of MappingRange. A
					// duplicate entry in MappingRange draws the same label twice.
					if (this.DataSeriesInColumn)
						tempNumber = dataPoint.RowNumber;
					else
						tempNumber = dataPoint.ColumnNumber;

					for (int i = 0; i < style.MappingRange.Length; i++)
					{
						if (tempNumber == style.MappingRange[i])
						{
							if (FirstDataPointArray.IndexOf(style.MappingRange[i]) == -1)
								FirstDataPointArray.Add(style.MappingRange[i]);

							// Unlike the single-style path, no range check is made. An empty stored
							// point falls back to row number on X and value on Y.
							if (dataPoint.Point.IsEmpty)
								ptWorld = this.ConvertPoint(dataPoint.RowNumber, dataPoint.Value, plot2D);
							else
								ptWorld = this.ConvertPoint(dataPoint.Point.X, dataPoint.Point.Y, plot2D);

                            // The connector is drawn before the label, so the label and its
                            // background paint over the line's end.
                            if (style.DirectLine)
                            {
                                // An empty start point means no connector for this point.
                                if (!dataPoint.StartDirecLinePoint.IsEmpty)
                                {

                                    this.DrawDirectLine(g, (PointF)plot2D.World2Screen(dataPoint.StartDirecLinePoint.X, dataPoint.StartDirecLinePoint.Y), ptWorld);
                                }
							}


							if(this.FirstDataPoint || dataPoint.RowNumber!=0)
								this.DrawDataPointWithBackgroud(g,style,dataPoint.ToString(format),ptWorld);
						}
					}
				}
			
			
		
			}
			else
			{
				Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot3D=plot as Valdezo.Glib.Drawing.Drawing3D.Graphics3D;
				Point3DF point;

				int tempNumber;

				ArrayList FirstDataPointArray=new ArrayList();

				foreach (DataPoint dataPoint in this.datapointItems)
				{
					if (this.DataSeriesInColumn)
						tempNumber = dataPoint.RowNumber;
					else
						tempNumber = dataPoint.ColumnNumber;

					for (int i = 0; i < style.MappingRange.Length; i++)
					{
						if (tempNumber == style.MappingRange[i])
						{
							if (FirstDataPointArray.IndexOf(style.MappingRange[i]) == -1)
								FirstDataPointArray.Add(style.MappingRange[i]);

							if(dataPoint.Point.IsEmpty)
								point=new Point3DF(dataPoint.RowNumber,dataPoint.ColumnNumber+0.5f,dataPoint.Value);
							else
							{
								if(dataPoint.Point.Z==0)
									point=new Point3DF(dataPoint.Point.X,dataPoint.ColumnNumber+0.5f,dataPoint.Point.Y);
								else
									point = dataPoint.Point;
							
							}

							// This path formats with the configured label format, as the 2D path
							// does.
							if(this.FirstDataPoint || dataPoint.RowNumber!=0)
								this.DrawDataPointWithBackgroud(g,plot3D,style,dataPoint.ToString(format),point);
						}
					}
				}

			
			}


		}

		private void DrawDataPointWithBackgroud(System.Drawing.Graphics g,DataPointStyle style,string txt,PointF point)
		{
			StringFormat format=new StringFormat();

			txt=CustomFormat.ToString(txt);
			PointF pointF=DataPointAlignment(point,point,VerticalOffSet,HorizontalOffSet,style.Alignment ,format ,txt,style.Font,g);

			SolidBrush brush=new SolidBrush(style.ForeColor);
			SizeF txtMeasureSize=g.MeasureString(txt,style.Font);

			// The bound is computed from the unaligned point because GetDataPointAlignmentBound
			// applies the offsets itself.
			RectangleF rect=this.GetDataPointAlignmentBound(point,txtMeasureSize,VerticalOffSet,HorizontalOffSet ,style.Alignment );
			
			// The background and border go down before the text so the text stays on top. Rounding
			// to whole pixels keeps the fill and the border on the same rectangle.
			style.BackgroundObject.ApplyBackgroundStyle(g,(RectangleF)Rectangle.Round(rect));
			style.BackgroundObject.BorderObject.ApplyBorder(g,style.BackgroundObject.Alpha ,Rectangle.Round(rect));


			g.DrawString(txt,style.Font,brush,pointF,format);
			brush.Dispose();
			format.Dispose();
		}

		private void DrawDataPointWithBackgroud(System.Drawing.Graphics g,Valdezo.Glib.Drawing.Drawing3D.Graphics3D plot3D,DataPointStyle style,string txt,Point3DF point)
		{	
			// The 3D point is projected to the screen, and the background and the text are both
			// placed from that screen point by the 2D overload.
			DrawDataPointWithBackgroud(g,style,txt,this.ConvertPoint(point.X,point.Y,point.Z ,plot3D));
		}


	

		/// <summary>
		/// Get Alignment bound of data point
		/// </summary>
		/// <param name="point">point</param>
		/// <param name="txtMeasureSize">text size</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">horizontal offset</param>
		/// <param name="align">alignment type </param>
		protected virtual RectangleF GetDataPointAlignmentBound (PointF point,SizeF txtMeasureSize,float Voffset,float Hoffset,ValdezoContentAlignment align)
		{
			// The box starts centred on the point, so each case below moves it by half its own
			// size plus the offset. That puts its edge where the string format anchors the text.
			// Example: 40 x 12 text at (100, 50) with TopRight, Hoffset 5 and Voffset 3: X = 100 -
			// 20 + 5 + 20 = 105 and Y = 50 - 6 - 3 - 6 = 35. That gives (105, 35, 40, 12), whose
			// left edge is at X 105 and bottom at Y 47, the same anchor DataPointAlignment
			// returns.
			float X=point.X-txtMeasureSize.Width/2;
			float Y=point.Y-txtMeasureSize.Height /2;
			float width=txtMeasureSize.Width;
			float height=txtMeasureSize.Height;

			switch (align)
			{
				case  ValdezoContentAlignment.TopLeft :
					// Each case here must mirror the matching case in DataPointAlignment, or the
					// background box and the drawn text drift apart.
					X=X-Hoffset-width/2;
					Y=Y-Voffset-height/2;
					break;
				case  ValdezoContentAlignment.TopCenter :
					Y=Y-Voffset-height/2;	
					break;
				case  ValdezoContentAlignment.TopRight :
					X=X+Hoffset+width/2;
					Y=Y-Voffset-height/2;
					break;
				case ValdezoContentAlignment.BottomLeft :
					X=X-Hoffset-width/2;
					Y=Y+Voffset+height/2;
					break;
				case  ValdezoContentAlignment.BottomCenter :
					Y=Y+Voffset+height/2;	
					break;
				case  ValdezoContentAlignment.BottomRight :
					X=X+Hoffset+width/2;
					Y=Y+Voffset+height/2;
					break;
				// MiddleCenter and any value not listed fall through, so the box stays centred on
				// the point.
				case ValdezoContentAlignment.MiddleLeft :
					X=X-Hoffset-width/2;
					break;
				case  ValdezoContentAlignment.MiddleRight :
					X=X+Hoffset+width/2;
					break;
				case ValdezoContentAlignment.Auto:
					RectangleF autoRectF=this.GetDataPointAutoAlignmentBound(point,txtMeasureSize,Voffset,Hoffset,align);
					X=autoRectF.X;
					Y=autoRectF.Y;
					width=autoRectF.Width;
					height=autoRectF.Height;
					break;
						
			}

			return new RectangleF(X,Y,width,height);
		}

		/// <summary>
		/// Get Alignment bound of data point
		/// </summary>
		/// <param name="point">point</param>
		/// <param name="txtMeasureSize">text size</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">horizontal offset</param>
		/// <param name="align">alignment type </param>
		protected virtual RectangleF GetDataPointAutoAlignmentBound (PointF pt,SizeF txtMeasureSize,float Voffset,float Hoffset,ValdezoContentAlignment align)
		{
			float X=pt.X-txtMeasureSize.Width/2;
			float Y=pt.Y-txtMeasureSize.Height /2;
			float width=txtMeasureSize.Width;
			float height=txtMeasureSize.Height;

			return new RectangleF(X,Y,width,height);
		}

		/// <summary>
		/// Data points alignment
		/// </summary>
		/// <param name="pt">point</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">horizontal offset</param>
		/// <param name="align">alignment type </param>
        /// <param name="format">output a string format</param>
		/// <param name="font">text font</param>
		/// <param name="txt">text</param>
		protected virtual PointF DataPointAlignment(PointF pt,PointF pt2,float Voffset,float Hoffset,ValdezoContentAlignment align,
			StringFormat format,string txt,Font font,Graphics g)
		{
			float X=pt.X;
			float Y=pt.Y;

			// The point moves by the offsets, and the StringFormat decides which side of the moved
			// point the text grows from. Far alignment makes the text end at the point, so TopLeft
			// places the text above and to the left. The caller's format is changed in place and
			// must be the one passed to DrawString.
			switch (align)
			{
				
				case   ValdezoContentAlignment.TopLeft :
					X=X-Hoffset;
					Y=Y-Voffset;
					format.Alignment= StringAlignment.Far;
					format.LineAlignment = StringAlignment.Far;
					break;
				case  ValdezoContentAlignment.TopCenter :
					Y=Y-Voffset;
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Far;
					break;
				case  ValdezoContentAlignment.TopRight :
					X=X+Hoffset;
					Y=Y-Voffset;
					format.Alignment= StringAlignment.Near;
					format.LineAlignment = StringAlignment.Far;
					break;
				case ValdezoContentAlignment.BottomLeft :
					X=X-Hoffset;
					Y=Y+Voffset;
					format.Alignment= StringAlignment.Far;
					format.LineAlignment = StringAlignment.Near;
					break;
				case  ValdezoContentAlignment.BottomCenter :
					Y=Y+Voffset;
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Near;
					break;
				case  ValdezoContentAlignment.BottomRight :
					X=X+Hoffset;
					Y=Y+Voffset;
					format.Alignment= StringAlignment.Near;
					format.LineAlignment = StringAlignment.Near;
					break;
				case ValdezoContentAlignment.MiddleLeft :
					X=X-Hoffset;
					format.Alignment= StringAlignment.Far;
					format.LineAlignment = StringAlignment.Center;
					break;
				case  ValdezoContentAlignment.MiddleRight :
					X=X+Hoffset;
					format.Alignment= StringAlignment.Near;
					format.LineAlignment = StringAlignment.Center;
					break;
				case ValdezoContentAlignment.MiddleCenter :
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Center;
					break;
				// Auto defers to DataPointAutoAlignment. As shown, that centres the text on the
				// unmoved point and ignores both offsets.
				case ValdezoContentAlignment.Auto:
					PointF autoPt=this.DataPointAutoAlignment(pt,pt2,Voffset,Hoffset,format,txt,font ,g);
					X=autoPt.X;
					Y=autoPt.Y;
					break;
				default:
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Center;
					break;
			}

			return new PointF(X,Y);



		}

		/// <summary>
		/// Data points alignment
		/// </summary>
		/// <param name="pt">point</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">horizontal offset</param>
		/// <param name="align">alignment type </param>
		/// <param name="format"><see cref="System.Drawing.StringFormat"/></param>
		/// <param name="font">text font</param>
		/// <param name="txt">text</param>
		protected virtual PointF DataPointAlignment(PointF pt,float Voffset,float Hoffset,ValdezoContentAlignment align,
			StringFormat format,string txt,Font font,Graphics g)
		{
			float X=pt.X;
			float Y=pt.Y;

			// This matches the two-point overload, except that Auto here is given no second point,
			// text or font.
			switch (align)
			{
				
				case ValdezoContentAlignment.TopLeft  :
					X=X-Hoffset;
					Y=Y-Voffset;
					format.Alignment= StringAlignment.Far;
					format.LineAlignment = StringAlignment.Far;
					break;
				case ValdezoContentAlignment.TopCenter :
					Y=Y-Voffset;
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Far;
					break;
				case ValdezoContentAlignment.TopRight :
					X=X+Hoffset;
					Y=Y-Voffset;
					format.Alignment= StringAlignment.Near;
					format.LineAlignment = StringAlignment.Far;
					break;
				case ValdezoContentAlignment.BottomLeft :
					X=X-Hoffset;
					Y=Y+Voffset;
					format.Alignment= StringAlignment.Far;
					format.LineAlignment = StringAlignment.Near;
					break;
				case ValdezoContentAlignment.BottomCenter :
					Y=Y+Voffset;
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Near;
					break;
				case ValdezoContentAlignment.BottomRight :
					X=X+Hoffset;
					Y=Y+Voffset;
					format.Alignment= StringAlignment.Near;
					format.LineAlignment = StringAlignment.Near;
					break;
				case ValdezoContentAlignment.MiddleLeft :
					X=X-Hoffset;
					format.Alignment= StringAlignment.Far;
					format.LineAlignment = StringAlignment.Center;
					break;
				case ValdezoContentAlignment.MiddleRight :
					X=X+Hoffset;
					format.Alignment= StringAlignment.Near;
					format.LineAlignment = StringAlignment.Center;
					break;
				case ValdezoContentAlignment.MiddleCenter :
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Center;
					break;
				case ValdezoContentAlignment.Auto:
					PointF autoPt=this.DataPointAutoAlignment(pt,Voffset,Hoffset,format);
					X=autoPt.X;
					Y=autoPt.Y;
					break;
				default:
					format.Alignment= StringAlignment.Center;
					format.LineAlignment = StringAlignment.Center;
					break;
			}

			return new PointF(X,Y);



		}
		/// <summary>
		/// Data points alignment
		/// </summary>
		/// <param name="pt">point</param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">horizontal offset</param>
		/// <param name="format"><see cref="System.Drawing.StringFormat"/></param>
		public virtual PointF DataPointAutoAlignment(PointF pt,float Voffset,float Hoffset,StringFormat format)
		{
			format.Alignment= StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;

			return pt;
			
		}
		/// <summary>
		/// Data points alignment
		/// </summary>
		/// <param name="pt">point</param>
		///  <param name="pt2"><see cref="System.Drawing.PointF"/></param>
		/// <param name="Voffset">vertical offset</param>
		/// <param name="Hoffset">horizontal offset</param>
		/// <param name="format"><see cref="System.Drawing.StringFormat"/></param>
		/// <param name="font">text font</param>
		/// <param name="txt">text</param>
		public virtual PointF DataPointAutoAlignment(PointF pt,PointF pt2,float Voffset,float Hoffset,StringFormat format,string txt,Font font,Graphics g)
		{
			format.Alignment= StringAlignment.Center;
			format.LineAlignment = StringAlignment.Center;

			return pt;
			
		}

	
		/// <summary>
		/// execute ValueChanged event
		/// </summary>
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//METHOD[@name="DataPointLabel.OnValueChanged()"]/*' />
		/// <include file='Document/ExtendedControls/DataPoints/DataPointLabel.xml' path='//EVENT[@name="DataPointLabel.ValueChanged()"]/*' />
		protected virtual void OnValueChanged()
		{
			// The null test avoids a call when no handler is attached.
			if (this.ValueChanged != null)
				this.ValueChanged(this, EventArgs.Empty);
		}

	}
}
