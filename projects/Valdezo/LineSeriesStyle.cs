/*
 * Holds the drawing settings of one line series (dash pattern, end cap, join, thickness,
 * visibility, marker size and marker type) and raises ValueChanged when a setter actually changes
 * one of them. Each setter compares the new value with the stored one first, so assigning the
 * current value stays silent. LineSeriesStyleCollection subscribes to ValueChanged and passes it
 * on as its own Changed event.
 */
using System; 
using Valdezo.Glib.Design.TypeConverters;
using Valdezo.Glib.Design.UIEditors;
using Valdezo.Elements.Markers;

using System.Drawing;
using System.Drawing.Design; 
using System.Drawing.Drawing2D; 
using System.ComponentModel;
using System.Xml.Serialization; 
namespace Valdezo
{
    [TypeConverter(typeof(LineSeriesStyleTypeConverter))]	
    public sealed class LineSeriesStyle
    {
        #region Private members
        /// <summary>
        /// Fields the constructor leaves unset start at their enum's zero value, which for
        /// dashStyle, endCapStyle and lineJoin is Solid, Flat and Miter, matching their
        /// DefaultValue attributes.
        /// </summary>
        private DashStyle dashStyle; 
        private LineCap endCapStyle;
        private LineJoin lineJoin; 
        private int thickness ; 
        private bool visible;
        private int markerSize;
        private MarkerType markerType; 
        #endregion

        #region Contructors 
        /// <summary>
        /// Assigns the fields directly instead of through the setters, so no event fires; nothing
        /// can have subscribed yet anyway.
        /// </summary>
        public LineSeriesStyle() :base()
        {
            this.markerSize = 10;
            this.thickness = 2 ; 
            this.visible = true; 
        }
        #endregion
        #region Public Properties 
		[EditorAttribute(typeof(DashStyleEditor), typeof(UITypeEditor))]
        [Category("SereisStyle")] 
        [Description("The style used for dashed lines drawn with this Serie.")]
        [DefaultValueAttribute(DashStyle.Solid)]  
        public DashStyle DashStyle
        {
            get { return dashStyle; } 
            set 
            {
                // Example: with the style at Solid, assigning Dash stores it and raises
                // ValueChanged, assigning Dash again does nothing, and assigning Custom is dropped
                // without an exception or an event, leaving Dash.
                if (dashStyle != value)
                {
                    // we dont accept DashStyle.Custom 
                    if (value == DashStyle.Custom)
                        return; 
                    dashStyle = value;
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }

        [EditorAttribute(typeof(EndCapStyleEditor), typeof(UITypeEditor))]
        [Category("SereisStyle")] 
        [Description("the cap style used at the end of lines drawn with this Serie.")]
        [DefaultValueAttribute(LineCap.Flat)]
        public LineCap EndCapStyle
        {
            get { return endCapStyle; } 
            set 
            {
                if (endCapStyle != value)
                {
                    endCapStyle = value;
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }

        [Category("SereisStyle")] 
        [Description("the join style for the ends of two consecutive lines drawn with this Serie.")]
        [DefaultValueAttribute(LineJoin.Miter)]
        public LineJoin LineJoin
        {
            get { return lineJoin; } 
            set 
            {
                if (lineJoin != value)
                {
                    lineJoin = value;
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }

        [Category("SereisStyle")] 
        [Description("the width of this Serie.")]
        [DefaultValueAttribute(1)]
        public int Thickness
        {
            get { return thickness; } 
            set 
            {
                // No range check: zero or negative widths are stored and reported like any other
                // value.
                if (thickness != value)
                {
                    thickness = value;
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }
        [Category("SereisStyle")] 
        [Description("Determines whether the Serie Style visible or hidden")]
        [DefaultValueAttribute(true)]
        public bool Visible
        {
            get { return visible; } 
            set 
            {
                if (visible != value)
                {
                    visible = value;
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }
        [Category("Marker")]
        [Description("Marker Size")]
        public int MarkerSize
        {
            get 
            { return markerSize; } 
            set 
            {
                // As with Thickness, any int is accepted, including zero or negative sizes.
                if (markerSize != value)
                {
                    markerSize = value; 
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }
        /// <summary>
        /// Starts at the zero value of MarkerType, since the constructor leaves it unset.
        /// </summary>
        [Category("Marker")]
        [Description("Marker Size")]
        public MarkerType MarkerType
        { 
            get 
            { 
                return this.markerType; 
            }
            set 
            {
                if (markerType != value)
                {
                    this.markerType = value ; 
                    Value_Changed(EventArgs.Empty); 
                }
            }
        }
        #endregion

        #region Event Fireing 
        /// <summary>
        /// Raised with the style as sender and EventArgs.Empty from every setter after the field is
        /// updated, so handlers reading the style see the new value.
        /// </summary>
        public event EventHandler ValueChanged; 
        private void Value_Changed (EventArgs e) 
        {
            // The delegate field is null while nobody has subscribed, so it is checked before
            // invoking.
            if( ValueChanged != null)
                ValueChanged( this, e); 
        }

        #endregion 
    }
}
