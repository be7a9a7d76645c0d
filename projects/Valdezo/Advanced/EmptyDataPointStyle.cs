using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Web;
using System.Xml.Serialization;
using System.Windows.Forms.Design;

namespace Valdezo.Advanced
{
	/// <summary>
	/// ShowZeroDataPoint is true if you want to show the zero value on graph.If the value is false the zero value is 
	/// not shown and not count in grapph draw.
	/// HiddenValue is value that your defined as empty or hidden in data.
	/// ConnectedStyle is how to connect point in data with HiddenValue.
	/// </summary>
	[DefaultEvent("StyleChanged"),DefaultProperty("HiddenValue"),TypeConverter(typeof(ExpandableObjectConverter))]
	public sealed class EmptyDataPointStyle
	{
        private bool showZeroDataPoint;
        /// <summary>
        /// Gets or sets the value indicating whether the zero Point value is displayed.
        /// </summary>
        /// <value>
        /// <para>
        /// <b>true</b> if you want to show the zero-point value that shown "0" on grapph; otherwise, <b>false</b>.
        /// </para>
        /// </value>
        /// <remarks>
        /// <para>
        /// ShowZeroDataPoint is true if you want to show the zero value on graph.If the value is false the zero value is 
        /// not shown and not count in grapph draw.
        /// </para>
        /// </remarks>
		[
			DefaultValue(false),
			Description("Determines whether the zero data is shon or hidden."),
			NotifyParentProperty(true)
		]
		public bool ShowZeroDataPoint
		{
            get
            {
                return ( showZeroDataPoint );
            }
            set
            {
                if(showZeroDataPoint!=value)
                {
                    showZeroDataPoint = value;
                    this.OnStyleChanged(EventArgs.Empty);
                }
            }
		}
		private string hiddenValue;
        /// <summary>
        /// Gets or sets the Point value that you want to mark as empty or hidden on the graph.
        /// </summary>
        /// <value>
        /// <para>
        /// <b>Value</b> is Point value that user marks as empty on graph. 
        /// </para>
        /// </value>
        /// <remarks>
        /// <para> Default value is "" ,if user wants to hide value is equal 0 this property value is set "0" and determins the 
        /// point properties in ConnectedStyle.
        /// </para>
        /// <seealso cref="Valdezo.Advanced.EmptyDataPointStyle.ConnectedStyle"/>
        /// </remarks>
		[
			DefaultValue(""),
			Description("A value that you want to mark as empty or hidden."),
			NotifyParentProperty(true)
		]
		public string HiddenValue
		{
			get
			{			
				return (hiddenValue);
			}
			set
			{
				if(hiddenValue!=value)
				{
					hiddenValue= value;
					this.OnStyleChanged(EventArgs.Empty);
				}
			}
		}
		private ConnectedStyle connectedStyle;
        /// <summary>
        /// Gets or sets the ConnectedStyle value , that is user want to draw point that indicates as HiddenValue.
        /// </summary>
        /// <value>
        /// <para>
        /// <b>Value</b> is ConnectedStyle value that user marks as draw point that indicates as hiddenvalue.
        /// </para>
        /// </value>
        /// <remarks>
        /// <para> Default value is ConnectedStyle.Hidden.
        /// </para>
        /// <seealso cref="Valdezo.Advanced.ConnectedStyle"/>
        /// </remarks>
		[
			NotifyParentProperty(true),
			DefaultValue(ConnectedStyle.Hidden),
			Description("Determines how datapoint that compose the HiddenValue property are connected.")
		]
		public ConnectedStyle ConnectedStyle
		{
			get
			{
				return (connectedStyle);
			}
			set
			{
				if(connectedStyle!=value)
				{
					connectedStyle = value ;
					this.OnStyleChanged(EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Create a new empty data point style with ConnectedStyle.Hidden, zero points hidden and no hidden value.
		/// </summary>
		public EmptyDataPointStyle()
		{
            connectedStyle = ConnectedStyle.Hidden;
            showZeroDataPoint = false;
            hiddenValue = "";
		}
		#region internal
		/// <summary>
		/// check value of hiddenValue can be applied
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsApply
		{
			get
			{
				return (showZeroDataPoint || !HiddenValue.Equals(""));
			}
		}
		/// <summary>
		/// Copy the settings of emptyStyle into this style
		/// </summary>
		public bool Clone(EmptyDataPointStyle emptyStyle)
		{
			try
			{
                this.ConnectedStyle = emptyStyle.ConnectedStyle;
				HiddenValue = emptyStyle.HiddenValue;
				ShowZeroDataPoint = emptyStyle.ShowZeroDataPoint;
			}
			catch
			{
				return (false);
			}
			return (true);
		}
		private double tempHiddenValue;
		/// <summary>
		/// return value of hiddenvalue property
		/// </summary>
		public double GetHiddenValue()
		{	
			if (HiddenValue.Equals("None"))
				return (double.NaN);
			
			if (tempHiddenValue.ToString().Equals(HiddenValue))
				return (tempHiddenValue);
			try
			{
				tempHiddenValue = double.Parse(HiddenValue);
				return (tempHiddenValue);
			}
			catch
			{
				tempHiddenValue = double.NaN;
				return (tempHiddenValue);
			}
		}
		#endregion
        #region StyleChanged
        public event EventHandler StyleChanged;
        private void OnStyleChanged(EventArgs e)
        {
            if (StyleChanged != null)
            {
                StyleChanged(this, e);
            }
        }
        #endregion
    }
}
