using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Resources;

using Valdezo.Utils.TxtFormat;
using Valdezo.Utils.Debug;
using Valdezo.Utils.Serialization;
using Valdezo.Glib.Styles;
using Valdezo.Elements.Background;
using Valdezo.Glib.Design.TypeConverters;
namespace Valdezo
{
	/// <summary>
	/// Datapoint Style
	/// </summary>
	[TypeConverter(typeof(DataPointStyleTypeConverter))]
	public class DataPointStyle
	{
		private ValdezoContentAlignment align;
		private BackgroundStyle backgroundObject;
		private Color foreColor;
		private Font font;

		// range because of multi-series support
		private string mappingSeries = null;
		private bool visible;
		private bool directLine;

		// range because of multi-series support
		private int [] mappingRange = null;

		#region notification events

		public event EventHandler ValueChanged;
		#endregion

		#region constructor
		public DataPointStyle():base()
		{
			this.foreColor = Color.Black;
			this.backgroundObject  = new BackgroundStyle();
			this.backgroundObject.ValueChanged+=new EventHandler(this.Datapoint_BackgroundChanged);
			// Font is left null and created on first read of the Font property.
			this.visible= false;
		}
		#endregion

		#region public properties


		/// <summary>
		/// Gets or sets a value indicating whether a direct line is drawn
		/// to the datapoint.
		/// </summary>
		[DefaultValue(false)]
		[Category("Style")]
		public bool DirectLine
		{
			get
			{
				return directLine;
			}
			set
			{
				if(this.directLine!=value)
				{
					directLine = value;
					OnValueChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets a ValdezoContentAlignment specifying how to position text.
		/// </summary>
		[Category("Style")]
		[DefaultValue(ValdezoContentAlignment.Auto)]
		public ValdezoContentAlignment Alignment
		{
			get
			{
				return  this.align;
			}
			set
			{	
				if(this.align!=value)
				{
					this.align = value;
					this.OnValueChanged();
				}
			}
		}


		/// <summary>
		/// Gets or set the <B>Color</B> of the text of datapoint
		/// </summary>
		[DefaultValue(typeof(Color),"Black")]
		[Category("Style")]
		public Color ForeColor
		{
			get
			{
				return this.foreColor;
			}
			set
			{
				if(this.foreColor!=value)
				{
					this.foreColor = value;
					this.OnValueChanged();
				}
			}
		}


		/// <summary>
		/// Gets or sets the <B>Font</B> of the text to be drawn of datapoint.
		/// </summary>
		[Category("Style")]
		public Font Font
		{
			get
			{
				// Lazily creates the default font, so the getter never returns null.
				if (font == null)
					font = new Font("Tahoma", 8f);
				return this.font;
			}
			set
			{
				if(this.font!=value)
				{
					this.font = value;
					this.OnValueChanged();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether display datapoint or not.
		/// </summary>
		[DefaultValue(false)]
		[Category("Style")]
		public bool Visible
		{
			get
			{
				return this.visible;
			}
			set
			{
				if(this.visible!=value)
				{
					this.visible = value;
					this.OnValueChanged();
				}
			}
		}

		/// <summary>
		/// Gets a <B>BackgroundStyle</B> object that is used to see the color and image in the background.
		/// </summary>
		[Category("Background")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BackgroundStyle BackgroundObject
		{
			get
			{
				return this.backgroundObject;
			}
			set
			{
				if(this.backgroundObject!=null)
					this.backgroundObject.ValueChanged-=new EventHandler(this.Datapoint_BackgroundChanged);
				this.backgroundObject = value;
				if(this.backgroundObject!=null)
					this.backgroundObject.ValueChanged+=new EventHandler(this.Datapoint_BackgroundChanged);
			}
		}
		/// <summary>
		/// Gets the the  range of  values in the series.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int[] MappingRange
		{
			get
			{
				return mappingRange;
			}
		}
		/// <summary>
		/// Gets or sets the the  range of  values in the series.
		/// </summary>
		[DefaultValue(null)]
		[Category("Mapping")]
		public string MappingSeries
		{
			get
			{
				return mappingSeries;
			}
			set
			{
				if(mappingSeries != value)
				{
					int [] newRange;
					// Null or empty clears the range; any other text is parsed, and a parse
					// failure throws before any field changes or ValueChanged is raised.
					if (value == null || value.Equals(string.Empty))
						newRange=null;
					else
						newRange = CalculateRange(value);	
					mappingSeries = value;
					mappingRange = newRange;
					OnValueChanged();	
				}
			}
		}

		/// <summary>
		/// Gets range of values by ValdezoDataSet layer,
		/// input as "1-3,4,5".
		/// </summary>
		/// <param name="input"></param>
		/// <returns></returns>
		int [] CalculateRange( string input )
		{		
			string[] Temp = CustomFormat.FindRangeWord(input);		

			int [] range;
			ArrayList TempRange = new ArrayList(); 
			// Only tests whether a part contains a dash between digits; the named pattern below
			// extracts the full multi-digit bounds.
			Regex rg = new Regex(@"(\d)-(\d)?");
			Regex temp = new Regex(@"(?<start>[\d]+)-(?<stop>[\d]+)");
			Match mh;
			int start = 0;
			int stop = 0;
			try
			{
				if(Temp.Length>0)
				{
					for( int i = 0 ; i < Temp.Length ;i ++)
						if(rg.IsMatch(Temp[i]))   
						{
							mh = temp.Match(Temp[i]);
							if(mh.Success)
							{
								start = int.Parse(mh.Groups["start"].Value);
								stop = int.Parse(mh.Groups["stop"].Value);
								// Both bounds are inclusive and each value is shifted down by one.
								for(int j = start;j <= stop;j++)
									TempRange.Add(j-1);
							}							
							else
								throw new Exception ("Can't Convert this Statment to Data Range ");
						}
						else
							TempRange.Add(int.Parse(Temp[i].Trim()) -1);
				}
			}
			catch
			{
				// Every parse error, including non-numeric parts and int overflow, surfaces as
				// this single exception type and message.
				throw new Exception ("Can't Convert this Statment to Data Range ");
			}
			
			range = new int[TempRange.Count];
			TempRange.CopyTo(range);
			return range;
		}
		#endregion
		#region private methods
		/// <summary>
		/// Gets the background changed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Datapoint_BackgroundChanged(object sender, EventArgs e)
		{
			OnValueChanged();
		}
		/// <summary>
		///  Fires the ValueChanged event.
		/// </summary>
		private void OnValueChanged()
		{
			if(this.ValueChanged!=null)
				this.ValueChanged(this,EventArgs.Empty);
		}		
		/// <summary>
		/// Determines if <see cref="Font"/> should be persisted.
		/// </summary>
		/// <returns></returns>
		private bool ShouldSerializeFont()
		{
			Font defFont = new Font("Tahoma",8);	
			// Reads the field, not the property; a font not yet created is the default.
			bool ret = this.font != null && !this.font.Equals(defFont);
			defFont.Dispose();
			return ret;
		}
		#endregion
	}
}
