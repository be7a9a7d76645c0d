/*
 * Static geometry helpers for chart layout on RectangleF: docking a child to a parent edge,
 * subtracting docked children from the free area, clipping axes to a crossing region, and carving
 * axis and scroll-bar strips off a plot bound. CalculateAxisSpace and CalculateScrollBarSpace work
 * as a pair: the first takes an axis strip plus a scroll-bar gap off the bound, and the second,
 * given that strip, returns the gap beside it. GetBounds and SetBounds copy a bound to and from a
 * control's Internal coordinates.
 */
using System;
using System.Drawing;
using System.Text;

namespace Valdezo.Glib.Container.Layout
{
	public class LayoutUtils
	{
		public LayoutUtils()
		{
		}

        /// <summary>
        /// Custom keeps the caller's location and size; an edge position keeps only the size across
        /// the edge and stretches along it to the full parent. For example parent (0,0,200,100)
        /// with size 50x20 gives (0,80,200,20) for Bottom and (150,0,50,100) for Right.
        /// </summary>
        public static RectangleF GetControlDockStyleBound(RectangleF parentBound, PointF location, SizeF size, Position dockPosition)
        {
            if(dockPosition == Position.Custom) 
                return new RectangleF(location, size);

            switch(dockPosition)
            {
                case Position.Top:
                    return new RectangleF(parentBound.X, parentBound.Y, parentBound.Width, size.Height);

                case Position.Bottom:
                    return new RectangleF(parentBound.X, parentBound.Bottom - size.Height, parentBound.Width, size.Height);

                case Position.Left:
                    return new RectangleF(parentBound.X, parentBound.Y, size.Width, parentBound.Height);
               
                case Position.Right:
                    return new RectangleF(parentBound.Right - size.Width, parentBound.Y, size.Width, parentBound.Height);
                
            }

            return new RectangleF(location, size);
        }

        public static RectangleF GetBounds(Valdezo.Glib.Container.ILayoutableControl  control)
        {
            return new RectangleF(control.InternalX, control.InternalY, control.InternalWidth, control.InternalHeight);
        }

        public static void SetBounds(Valdezo.Glib.Container.ILayoutableControl control, RectangleF newBound)
        {
            control.InternalX = newBound.X;
            control.InternalY = newBound.Y;
            control.InternalWidth = newBound.Width;
            control.InternalHeight = newBound.Height;
        }

        /// <summary>
        /// Each child is tested against the parent's edges, not the shrinking free area, so
        /// children are expected to be docked against this same parent. A child at the parent's
        /// origin with full height counts as left-docked, with full width as top-docked; one flush
        /// right or bottom only shortens the free width or height, and any other child changes
        /// nothing. Example: parent (0,0,200,100) with children (0,0,30,100) and (170,0,30,100)
        /// gives (30,0,140,100).
        /// </summary>
        public static RectangleF GetContolFreeSpace(RectangleF parentBound, params RectangleF[] childsControl)
        {
            RectangleF freeSpace = new RectangleF(parentBound.Location, parentBound.Size);
            for(int i=0; i<childsControl.Length; i++)
            {
                if (parentBound.Location.Equals(childsControl[i].Location))
                {
                    // Height is checked before width, so a child equal to the whole parent is
                    // treated as left-docked and cuts the free width to zero.
                    if (parentBound.Height.Equals(childsControl[i].Height))
                    {
                        freeSpace.X += childsControl[i].Width;
                        freeSpace.Width -= childsControl[i].Width;
                    }
                    else if (parentBound.Width.Equals(childsControl[i].Width))
                    {
                        freeSpace.Y += childsControl[i].Height;
                        freeSpace.Height -= childsControl[i].Height;
                    }
                }
                else if (parentBound.Right.Equals(childsControl[i].Right) && (childsControl[i].Width < parentBound.Width))                    
                    freeSpace.Width -= childsControl[i].Width;
                else if (parentBound.Bottom.Equals(childsControl[i].Bottom) && (childsControl[i].Height < parentBound.Height))                    
                    freeSpace.Height -= childsControl[i].Height;
            }

            return freeSpace;
        }

        /// <summary>
        /// Builds a "left,top,right,bottom" list as used by an HTML image-map rect area; X=10,
        /// Y=20, Width=30, Height=40 gives "10,20,40,60".
        /// </summary>
        public static string GetImageMapBounds(ILayoutableControl control)
        {
            StringBuilder bound = new StringBuilder();

            bound.Append(control.InternalX);
            bound.Append(",");
            bound.Append(control.InternalY);
            bound.Append(",");
            bound.Append(control.InternalX + control.InternalWidth);
            bound.Append(",");
            bound.Append(control.InternalY + control.InternalHeight);

            return bound.ToString();
        }

        /// <summary>
        /// Any object other than AdditionalAxis, Axis or XYAxis throws ArgumentException before a
        /// bound is touched. Vertical axes are clipped to the cross region's columns over the full
        /// height, horizontal axes to its rows over the full width; when the axis bound misses that
        /// strip, RectangleF.Intersect leaves it empty.
        /// </summary>
        public static void CrossIntersect(RectangleF fullBound, RectangleF crossBound, object control)
        {
            if(!(control is AdditionalAxis) && !(control is Axis.Axis) && !(control is Axis.XYAxis))
                throw new ArgumentException("contol must be a AdditionalAxis, Axis, or XYAxis only.");

            // Example: fullBound (0,0,400,300) and crossBound (50,20,300,250) give leftIntersect
            // (0,20,400,250) and rightIntersect (50,0,300,300).
            RectangleF leftIntersect = RectangleF.FromLTRB(fullBound.Left, crossBound.Top, fullBound.Right, crossBound.Bottom);
            RectangleF rightIntersect = RectangleF.FromLTRB(crossBound.Left, fullBound.Top, crossBound.Right, fullBound.Bottom);

            if (control is AdditionalAxis)
            {
                if (((AdditionalAxis) control).AxisType == Axis.AxisTypes.Vertical)
                    ((AdditionalAxis)control).Bound = RectangleF.Intersect(((AdditionalAxis) control).Bound, rightIntersect);
                else 
                    ((AdditionalAxis)control).Bound = RectangleF.Intersect(((AdditionalAxis) control).Bound, leftIntersect);
            }
            else if(control is Axis.XYAxis || control is Axis.Axis)
            {
                // XYAxis instances reach this branch through the cast to Axis.Axis and are sorted
                // by Style.AxisType.
                if (((Axis.Axis) control).Style.AxisType == Axis.AxisTypes.Vertical)
                    ((Axis.Axis) control).Bound = RectangleF.Intersect(((Axis.Axis) control).Bound, rightIntersect);
                else 
                    ((Valdezo.Glib.Axis.Axis) control).Bound = RectangleF.Intersect(((Axis.Axis) control).Bound, leftIntersect);
            }
        }

        /// <summary>
        /// Edge sides return a strip spaceInfo.Width thick at that edge and shrink the ref bound by
        /// Width plus SrollBarWidth, leaving a gap for the scroll bar. Example bound (0,0,400,300),
        /// Width 40, SrollBarWidth 10: Left returns (0,0,40,300) and leaves bound (50,0,350,300);
        /// Right returns (360,0,40,300) and leaves (0,0,350,300). Inside sides offset the strip
        /// from center by the scroll-bar width and leave bound unchanged; any other side gives an
        /// empty rectangle.
        /// </summary>
        public static RectangleF CalculateAxisSpace(Point center, ref RectangleF bound, Valdezo.Glib.Axis.AxisSpaceInfo spaceInfo)
        {
            Valdezo.Utils.Debug.MDebug.Log(" (LayoutUtils) CalculateAxisSpace ");

            if (spaceInfo.Side == Axis.AxisSide.Left)
            {
                float x = bound.X;
                bound.X += spaceInfo.Width + spaceInfo.SrollBarWidth;
                bound.Width -= spaceInfo.Width + spaceInfo.SrollBarWidth;
                return new RectangleF(x, bound.Y, spaceInfo.Width, bound.Height);
            }
            else if (spaceInfo.Side == Axis.AxisSide.Right)
            {
                // x is read before the width shrinks; swapping these two lines would pull the
                // strip inward by Width plus SrollBarWidth.
                float x = bound.Right - spaceInfo.Width;
                bound.Width -= spaceInfo.Width + spaceInfo.SrollBarWidth;
                return new RectangleF(x, bound.Y, spaceInfo.Width, bound.Height);
            }
            else if (spaceInfo.Side == Axis.AxisSide.Top)
            {
                float y = bound.Y;
                bound.Y += spaceInfo.Width + spaceInfo.SrollBarWidth;
                bound.Height -= spaceInfo.Width + spaceInfo.SrollBarWidth;
                return new RectangleF(bound.X, y, bound.Width, spaceInfo.Width);
            }
            else if (spaceInfo.Side == Axis.AxisSide.Bottom)
            {
                float y = bound.Bottom - spaceInfo.Width;
                bound.Height -= spaceInfo.Width + spaceInfo.SrollBarWidth;
                return new RectangleF(bound.X, y, bound.Width, spaceInfo.Width);;
            }
            else if (spaceInfo.Side == Axis.AxisSide.VerticalInside)
                    return new RectangleF(bound.X, center.Y + spaceInfo.SrollBarWidth, bound.Width, spaceInfo.Width);
            else if (spaceInfo.Side == Axis.AxisSide.HorizontalInside)
                    return new RectangleF(center.X + spaceInfo.SrollBarWidth, bound.Y, spaceInfo.Width, bound.Height);
            else
                    return Rectangle.Empty;
        }

        /// <summary>
        /// Given the axis strip from CalculateAxisSpace, returns the scrollBarWidth gap on its plot
        /// side. Continuing that example, axis (0,0,40,300) on Left gives (40,0,10,300) and axis
        /// (360,0,40,300) on Right gives (350,0,10,300), exactly the gaps that call left. Inside
        /// sides put the bar just before the strip, between it and the center line; any other side
        /// gives an empty rectangle.
        /// </summary>
        public static RectangleF CalculateScrollBarSpace(RectangleF bound, Axis.AxisSide axisSide, int scrollBarWidth)
        {
            Valdezo.Utils.Debug.MDebug.Log(" (LayoutUtils) CalculateScrollBarSpace ");

            if (axisSide == Axis.AxisSide.Left)
            {
                float x = bound.Right;
                return new RectangleF(x, bound.Y, scrollBarWidth, bound.Height);
            }
            else if (axisSide == Axis.AxisSide.Right)
            {
                float x = bound.Left - scrollBarWidth;
                return new RectangleF(x, bound.Y, scrollBarWidth, bound.Height);
            }
            else if (axisSide == Axis.AxisSide.Top)
            {
                float y = bound.Bottom;
                return new RectangleF(bound.X, y, bound.Width, scrollBarWidth);
            }
            else if (axisSide == Axis.AxisSide.Bottom)
            {
                float y = bound.Top - scrollBarWidth;
                return new RectangleF(bound.X, y, bound.Width, scrollBarWidth);
            }
            else if (axisSide == Axis.AxisSide.VerticalInside)
                return new RectangleF(bound.X, bound.Y - scrollBarWidth, bound.Width, scrollBarWidth);
            else if (axisSide == Axis.AxisSide.HorizontalInside)
                return new RectangleF(bound.X - scrollBarWidth, bound.Y, scrollBarWidth, bound.Height);
            else
                return Rectangle.Empty;
        }

        /// <summary>
        /// Alignment takes the horizontal part (Left to Near, Center to Center, Right to Far) and
        /// LineAlignment the vertical part (Top to Near, Middle to Center, Bottom to Far); other
        /// values are centered both ways. Each call creates a new StringFormat, which is
        /// IDisposable and the caller's to dispose.
        /// </summary>
        public static StringFormat ConvertEnumtoStrigFormat(System.Drawing.ContentAlignment textAlign)
        {
            StringFormat localTextFormat = new StringFormat();

            switch (textAlign)
            {
                case ContentAlignment.BottomCenter:
                    localTextFormat.Alignment = StringAlignment.Center;
                    localTextFormat.LineAlignment = StringAlignment.Far;
                    break;
                case ContentAlignment.BottomLeft:
                    localTextFormat.Alignment = StringAlignment.Near;
                    localTextFormat.LineAlignment = StringAlignment.Far;
                    break;
                case ContentAlignment.BottomRight:
                    localTextFormat.Alignment = StringAlignment.Far;
                    localTextFormat.LineAlignment = StringAlignment.Far;
                    break;
                case ContentAlignment.MiddleCenter:
                    localTextFormat.Alignment = StringAlignment.Center;
                    localTextFormat.LineAlignment = StringAlignment.Center;
                    break;
                case ContentAlignment.MiddleLeft:
                    localTextFormat.Alignment = StringAlignment.Near;
                    localTextFormat.LineAlignment = StringAlignment.Center;
                    break;
                case ContentAlignment.MiddleRight:
                    localTextFormat.Alignment = StringAlignment.Far;
                    localTextFormat.LineAlignment = StringAlignment.Center;
                    break;
                case ContentAlignment.TopCenter:
                    localTextFormat.Alignment = StringAlignment.Center;
                    localTextFormat.LineAlignment = StringAlignment.Near;
                    break;
                case ContentAlignment.TopLeft:
                    localTextFormat.Alignment = StringAlignment.Near;
                    localTextFormat.LineAlignment = StringAlignment.Near;
                    break;
                case ContentAlignment.TopRight:
                    localTextFormat.Alignment = StringAlignment.Far;
                    localTextFormat.LineAlignment = StringAlignment.Near;
                    break;
                default:
                    localTextFormat.Alignment = StringAlignment.Center;
                    localTextFormat.LineAlignment = StringAlignment.Center;
                    break;
            }

            return localTextFormat;
        }

	}
}
