using System.Drawing;


namespace Valdezo.Glib.Axis.Label
{
    /// <summary>
    /// Places user-defined text labels at positions taken from each item's mapping value; only
    /// items whose value lies within the scale's start and stop are kept.
    /// </summary>
    public class CustomLabelBuilder : AxisLabelBuilder
    {
        private AxisLabels axisLabel = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="CustomLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="customItems">The custom items.</param>
        /// <param name="dataBound">The data bound.</param>
        /// <param name="fitBorder">if set to <c>true</c> [fit border].</param>
        public CustomLabelBuilder(ScaleInfo scaleInfo, AxisStyle style, 
            CustomAxisLabelCollection customItems, RectangleF dataBound, bool fitBorder) :
            base(scaleInfo, style, dataBound)
        {
            // With no items the label set stays null, so GetInstance returns null.
            if (customItems.Count > 0)
            {
                axisLabel = new StringLabels();
                double start = scaleInfo.Start;
                double stop = scaleInfo.Stop;
                float scale = (float)scaleInfo.Scale;

                double val;
                string str = string.Empty;
                PointF pt = new PointF(dataBound.Left, dataBound.Top);

                for (int i = 0; i < customItems.Count; i++)
                {
                    val = customItems[i].GetMapValue();
                    // An item with no numeric mapping value is spaced by its index, e.g. index 3
                    // with a scale of 2 sits at 6.
                    if (val == double.MaxValue) { val = i * scale; }
                    if (val >= start && val <= stop)
                    {
                        // Only the coordinate along the axis changes; the other keeps the data
                        // bound's left or top edge.
                        if (style.AxisType == AxisTypes.Horizontal) pt.X = (float)val;
                        else pt.Y = (float)val ;
                        axisLabel.Add(new StringItem(pt, customItems[i].Text));
                    }
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CustomLabelBuilder"/> class.
        /// </summary>
        /// <param name="scaleInfo">The scale info.</param>
        /// <param name="style">The style.</param>
        /// <param name="customItems">The custom items.</param>
        /// <param name="dataBound">The data bound.</param>
        /// <param name="fitBorder">if set to <c>true</c> [fit border].</param>
        /// <param name="xUnitScale">The x unit scale.</param>
        public CustomLabelBuilder(ScaleInfo scaleInfo, AxisStyle style,
            CustomAxisLabelCollection customItems, RectangleF dataBound, bool fitBorder, double xUnitScale)
            : base(scaleInfo, style, dataBound)
        {
            Valdezo.Utils.Debug.MDebug.Log(" (CustomlabelBuilder) Constructor with xUnitScale " + scaleInfo.ToString() + " XUnitScale : " + xUnitScale.ToString() + dataBound.ToString() );
            // A zero unit scale would divide by zero below, so it is treated as 1.
            if (xUnitScale == 0) xUnitScale = 1;

            if (customItems.Count > 0)
            {
                axisLabel = new StringLabels();
                double start = scaleInfo.Start;
                double stop = scaleInfo.Stop;
                // Data units are converted to drawing units; e.g. a scale of 10 with an xUnitScale
                // of 2 gives 5 per unit.
                float scale = (float)(scaleInfo.Scale / xUnitScale);

                double val;
                string str = string.Empty;
                float linepos = 0;
                PointF pt = Point.Empty;
                // The point starts at the origin, so linepos is always 0 here and positions are
                // simply value times scale.
                if (style.AxisType == AxisTypes.Horizontal) linepos = pt.X; else linepos = pt.Y;
                for (int i = 0; i < customItems.Count; i++)
                {
                    val = customItems[i].GetMapValue();
                    // Here an unparsable item falls back to its raw index before scaling, unlike
                    // the other constructor, which multiplies by scale.
                    if (val == double.MaxValue) { val = i; }
                    if (val >= start && val <= stop)
                    {
                        if (style.AxisType == AxisTypes.Horizontal) pt.X = (float)(linepos + val) * scale;
                        else pt.Y = (float)(linepos + val) * scale;
                        axisLabel.Add(new StringItem(pt, customItems[i].Text));
                    }
                }
            }
        }

        /// <summary>
        /// Returns an <see cref="AxisLabels"/> instance
        /// </summary>
        /// <returns>returns an already built axis label <see cref="AxisLabels"/></returns>
        public override AxisLabels GetInstance()
        { return axisLabel; }
    }
}
