/*
 * Static GDI+ helpers for chart elements: they build rounded-rectangle, per-corner and callout
 * outlines as GraphicsPath objects, then fill or stroke them with solid, hatched and path-gradient
 * brushes to make frames and soft shadows, and they draw legend keys. The path builders return a
 * new path that the caller must dispose, while most fill and draw helpers build their own path
 * from a bound and paint straight onto the caller's Graphics. DrawLegendSymbol picks a drawing by
 * the item's symbol kind and falls back to the stripe helpers or to markers. DrawSurfaceLegend
 * labels a gradient bitmap made by CreateColorPalette or CreateVerticalColorPalette. Nothing is
 * kept between calls, so the helpers can run in any order.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Valdezo.Utils.Debug;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Elements;
using Valdezo.Elements.Legend;
using Valdezo.Elements.Markers;
using Valdezo.Elements.Frame;
using Valdezo.Elements.Background;
using Valdezo.Glib.Container.Layout;
namespace Valdezo.Glib.Drawing
{
	public class DrawingUtils
	{
		/// <summary>
		/// Empty constructor; every member is static, so an instance carries nothing.
		/// </summary>
		public DrawingUtils()
		{

		}
		
		/// <summary>
		/// Strokes the rounded outline from the integer DefinePath with a one-pixel pen of the
		/// given colour, then disposes the path and pen it created.
		/// </summary>
		public static void DrawRoundRectangle(Graphics g, Color color, Rectangle bound, int radius)
		{
        	GraphicsPath gp = DefinePath(bound.X, bound.Y, bound.Width, bound.Height, radius);
			Pen pen = new Pen(color);
			g.DrawPath(pen, gp);
			gp.Dispose();
			pen.Dispose();
		}
		
        /// <summary>
        /// Builds a closed callout: a rounded rectangle whose top edge has a gap, and two lines
        /// join that gap to the tip at location. offset is a percentage of the bound's width, so
        /// width 200 and offset 10 give dx = 20. radius is the side of each arc's bounding square,
        /// as in DefinePath. The returned path is new and belongs to the caller.
        /// </summary>
        public static GraphicsPath GetBalloon(PointF location, RectangleF bound, int offset, int radius, bool left)
        {
        	GraphicsPath gp = new GraphicsPath();
            float dx = bound.Width * offset * .01f;
        	float x = bound.X;
        	float y = bound.Y;
        	float width = bound.Width;
        	float height = bound.Height;
        	
        	// Left: the tail base lies on the top edge between x + dx and x + 2dx. With x = 100
        	// and dx = 20 the path starts at location, runs to (140, y), goes clockwise round the
        	// rectangle, ends at (120, y), and CloseFigure returns to location.
        	if (left) {
	        	gp.AddLine(location.X, location.Y, x + dx * 2, y);
	        	gp.AddLine(x + dx * 2 + radius, y, x + width - radius, y);
	        	gp.AddArc(x + width - radius, y, radius, radius, 270, 90);
	        	gp.AddLine(x + width, y + radius, x + width, y + height - radius);
	        	gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90);
	        	gp.AddLine(x + width - radius, y + height, x + radius, y + height);
	        	gp.AddArc(x, y + height - radius, radius, radius, 90, 90);
	        	gp.AddLine(x, y + height - radius, x, y + radius);
	        	gp.AddArc(x, y, radius, radius, 180, 90);
	        	// This last segment stops at x + dx, so the closing line back to location forms
	        	// the tail's second side.
	        	gp.AddLine(x + radius, y, x + dx, y);
	        	gp.CloseFigure();
	        } else {
	        	// Otherwise the rectangle is moved so that its left edge is width + dx to the left
	        	// of bound.X. With bound.X = 300, width 200 and dx 20, x becomes 80 and the tail
	        	// base spans 240 to 260 on the top edge.
	        	x -= width + dx;
	        	gp.AddLine(location.X, location.Y, x + (width - dx), y);
	        	gp.AddLine(x + (width - dx) + radius, y, x + width - radius, y);
	        	gp.AddArc(x + width - radius, y, radius, radius, 270, 90);
	        	gp.AddLine(x + width, y + radius, x + width, y + height - radius);
	        	gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90);
	        	gp.AddLine(x + width - radius, y + height, x + radius, y + height);
	        	gp.AddArc(x, y + height - radius, radius, radius, 90, 90);
	        	gp.AddLine(x, y + height - radius, x, y + radius);
	        	gp.AddArc(x, y, radius, radius, 180, 90);
	        	gp.AddLine(x + radius, y, x + (width - dx * 2), y);
	        	gp.CloseFigure();
	        }
            return gp;
        }		
        
        /// <summary>
        /// Draws a soft shadow offset 5 pixels right and down, then the solid rounded rectangle on
        /// top of it. The shadow is a path gradient that is shadowColor inside its focus and fades
        /// to transparent at the outline.
        /// </summary>
        public static void FillRoundShadowRectangle(Graphics g, Color color, Color shadowColor, Rectangle bound, int radius)
        {
            float shadow = 5f;
        	GraphicsPath gp = DefinePath(bound.X, bound.Y, bound.Width, bound.Height, radius);

            // Focus scale that leaves a 5-pixel fade band on each side: a path 110 wide gives 1 -
            // 10/110 ≈ 0.91. The same ratio is used vertically, so the band height depends on the
            // width, not the height.
            float ratio = 1 - shadow * 2 / gp.GetBounds().Width;
            
            // The brush takes its geometry from the path before the translation below, so it is
            // shifted with it, and its centre is the rectangle's centre.
            PathGradientBrush pb = new PathGradientBrush(gp);
            pb.CenterPoint = new PointF(bound.X + bound.Width / 2f, bound.Y + bound.Height / 2f);
            pb.TranslateTransform(shadow, shadow);
            pb.CenterColor = shadowColor;
            pb.FocusScales = new PointF(ratio, ratio);
            pb.SurroundColors = new Color[]{Color.Transparent};

            // The path is moved by the same 5 pixels as the brush, so the filled shape and its
            // gradient stay aligned.
            Matrix matrix = new Matrix();
            matrix.Translate(shadow, shadow);
            gp.Transform(matrix);
            
            g.FillPath(pb, gp);
            
        	// Painted after the shadow so the body hides it, except for a band along the right and
        	// bottom edges.
        	FillRoundRectangle(g, color, bound, radius);
        	
         	gp.Dispose();
         	matrix.Dispose();
         	pb.Dispose();
        }
        
        /// <summary>
        /// Fills the integer rounded outline with one solid colour, then disposes the path and
        /// brush.
        /// </summary>
        public static void FillRoundRectangle(Graphics g, Color color, Rectangle bound, int radius)
        {
        	GraphicsPath gp = DefinePath(bound.X, bound.Y, bound.Width, bound.Height, radius);
			SolidBrush brush = new SolidBrush(color);
			g.FillPath(brush, gp);
			gp.Dispose();
			brush.Dispose();
        }
        
        /// <summary>
        /// Traces a closed rectangle clockwise from the top edge: top, top-right arc, right,
        /// bottom-right arc, bottom, bottom-left arc, left, top-left arc. Each arc fits a
        /// radius-by-radius square, and GraphicsPath joins each segment's end to the next segment's
        /// start with a straight line. The caller owns the returned path and must dispose it.
        /// </summary>
        public static GraphicsPath DefinePath(int x, int y, int width, int height, int radius)
        {
            GraphicsPath gp = new GraphicsPath();
        	gp.AddLine(x + radius, y, x + width - radius, y);
        	gp.AddArc(x + width - radius, y, radius, radius, 270, 90);
        	gp.AddLine(x + width, y + radius, x + width, y + height - radius);
        	gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90);
        	gp.AddLine(x + width - radius, y + height, x + radius, y + height);
        	gp.AddArc(x, y + height - radius, radius, radius, 90, 90);
        	gp.AddLine(x, y + height - radius, x, y + radius);
        	gp.AddArc(x, y, radius, radius, 180, 90);        	
        	gp.CloseFigure();
        	return gp;
        }

        /// <summary>
        /// Float version with per-corner rounding. roundCorner must hold at least four flags, or
        /// indexing throws IndexOutOfRangeException. Flag 0 zeroes lt and drops the top-left arc,
        /// flag 1 zeroes rt and drops the top-right arc, flag 2 zeroes rb and drops the bottom-left
        /// arc, and flag 3 zeroes lb and drops the bottom-right arc. With all four set, the outline
        /// matches the integer overload.
        /// </summary>
        public static GraphicsPath DefinePath(float x, float y, float width, float height, float radius, params bool[] roundCorner)
        {
            GraphicsPath gp = new GraphicsPath();
            float lt = radius, rt = radius, rb = radius, lb = radius;
            if (!roundCorner[0]) lt = 0;
            if (!roundCorner[1]) rt = 0;
            if (!roundCorner[2]) rb = 0;
            if (!roundCorner[3]) lb = 0;
        	gp.AddLine(x + lt, y, x + width - rt, y);
            if (roundCorner[1]) gp.AddArc(x + width - radius, y, radius, radius, 270, 90);
        	gp.AddLine(x + width, y + rt, x + width, y + height - lb);
            if (roundCorner[3]) gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90);
        	gp.AddLine(x + width - lb, y + height, x + rb, y + height);
            if (roundCorner[2]) gp.AddArc(x, y + height - radius, radius, radius, 90, 90);
        	gp.AddLine(x, y + height - rb, x, y + lt);
            if (roundCorner[0]) gp.AddArc(x, y, radius, radius, 180, 90);
        	gp.CloseFigure();
            return gp;

        }

        /// <summary>
        /// Returns the area left inside a frame. The rectangle is shrunk by borderWidth on every
        /// side, then by shadowWidth on the side or sides the shadow takes for shadowAngle. It is
        /// then traced like the float DefinePath with the same four corner flags. The inputs are
        /// logged through MDebug first.
        /// </summary>
        public static GraphicsPath DefineInternalPath(float x, float y, float width, float height,
            float cornerRadius, int borderWidth, int shadowAngle, float shadowWidth, params bool[] roundCorner)
        {

            GraphicsPath gp;
            Valdezo.Utils.Debug.MDebug.Log(" (DrawingUtils) DefineInternalPath X : " + x.ToString() + ", Y: " + y.ToString()
                                                      + "{" + width.ToString() + ", " + height.ToString() + "}"
                                                      + "RoundRadius" + cornerRadius + " BorderWidth : " + borderWidth.ToString()
                                                      + " ShadowWidth: " + shadowWidth.ToString());
            gp = new GraphicsPath();
            // The edge insets are taken from cornerRadius here, before it is reduced below, so the
            // lines use the original radius while the arcs use the reduced one.
            float lt = cornerRadius, rt = cornerRadius, rb = cornerRadius, lb = cornerRadius;

            // The arc size shrinks by twice the border only when the result stays positive: radius
            // 10 with border 2 gives 6, while radius 3 with border 2 stays 3.
            if (cornerRadius > borderWidth * 2) cornerRadius = cornerRadius - borderWidth * 2;
            x = x + borderWidth;
            y = y + borderWidth;
            width = width - borderWidth * 2;
            height = height - borderWidth * 2;

            // Exact angles trim one side: 0 the right, 90 the top, 180 the left, 270 the bottom.
            // The ranges between them trim two sides: 1–89 top and right, 91–179 top and left,
            // 181–269 left and bottom, 271–359 right and bottom. Any other angle leaves only the
            // border inset. Example: (0, 0, 100, 80) with border 2, angle 45 and shadow 5 gives
            // (2, 7, 91, 71).
            if (shadowAngle == 0)
            {
                width = width - shadowWidth;
            }
            else if (shadowAngle == 90)
            {
                y = y + shadowWidth;
                height = height - shadowWidth;
            }
            else if (shadowAngle == 180)
            {
                x = x + shadowWidth;
                width = width - shadowWidth;
            }
            else if (shadowAngle == 270)
            {
                height = height - shadowWidth;
            }
            else if (shadowAngle >= 1 && shadowAngle <= 89)
            {
                y = y + shadowWidth;
                width = width - shadowWidth;
                height = height - shadowWidth;
            }
            else if (shadowAngle >= 91 && shadowAngle <= 179)
            {
                y = y + shadowWidth;
                x = x + shadowWidth;
                width = width - shadowWidth;
                height = height - shadowWidth;
            }
            else if (shadowAngle >= 181 && shadowAngle <= 269)
            {
                x = x + shadowWidth;
                width = width - shadowWidth;
                height = height - shadowWidth;
            }
            else if (shadowAngle >= 271 && shadowAngle <= 359)
            {
                width = width - shadowWidth;
                height = height - shadowWidth;
            }

                        // A cleared flag zeroes the matching edge inset and, below, skips its arc,
                        // with the same index-to-corner mapping as the float DefinePath.
                        if (!roundCorner[0]) lt = 0;
                        if (!roundCorner[1]) rt = 0;
                        if (!roundCorner[2]) rb = 0;
                        if (!roundCorner[3]) lb = 0;

                        gp.AddLine(x + lt, y, x + width - rt, y);
                        if (roundCorner[1]) gp.AddArc(x + width - cornerRadius, y, cornerRadius, cornerRadius, 270, 90);
                        gp.AddLine(x + width, y + rt, x + width, y + height - lb);
                        if (roundCorner[3]) gp.AddArc(x + width - cornerRadius, y + height - cornerRadius, cornerRadius, cornerRadius, 0, 90);
                        gp.AddLine(x + width - lb, y + height, x + rb, y + height);
                        if (roundCorner[2]) gp.AddArc(x, y + height - cornerRadius, cornerRadius, cornerRadius, 90, 90);
                        gp.AddLine(x, y + height - rb, x, y + lt);
                        if (roundCorner[0]) gp.AddArc(x, y, cornerRadius, cornerRadius, 180, 90);
            gp.CloseFigure();
            return gp;

        }
        
        /// <summary>
        /// Cuts percentage margins from a frame of the given size and shapes the remaining image
        /// area with DefineInternalPath, using no border. For width 200, leftFactor 10 and
        /// rightFactor 5, the area starts 20 in and is 170 wide; the vertical factors work the same
        /// way on the height.
        /// </summary>
        public static GraphicsPath DefineImageFrameInnerPath(
        				float x, float y, float width, float height, 
        				float leftFactor, float rightFactor, 
        				float topFactor, float bottomFactor, 
        				float cornerRadius,
                        int shadowAngle, float shadowWidth,
                        params bool[] roundCorner)
        {
            float imageX = (leftFactor/100) * width;
            float imageY = (topFactor/100) * height;
            float imageW = width - imageX - (rightFactor/100* width);
            float imageH = height - imageY - (bottomFactor/100 * height);
            
            return DefineInternalPath(imageX, imageY,imageW, imageH, cornerRadius,0, shadowAngle, shadowWidth, roundCorner);
        }

        /// <summary>
        /// Chooses a covering rounded rectangle scaled to size. The shade2 style gets 96% of the
        /// size, an offset of 0.7% of that and corner size 16; every other style gets 95.4%, 0.85%
        /// and corner size 1. For a 500×400 shade2 frame the result is 480×384 at (3, 2), since
        /// 3.36 and 2.688 truncate.
        /// </summary>
        public static GraphicsPath GetCoveringPath(ImageFrameStyle imageFrameStyle, Size size){
        	MDebug.Log("Getting Path for ..." + imageFrameStyle.ToString());
        	if (imageFrameStyle.Equals(ImageFrameStyle.shade2)) {
		        float rectOffsetRatio = .007f;
		        float rectStretch = .96f;
				float radius = 16;
				int rectWidth = (int)(size.Width * rectStretch); int rectHeight = (int)(size.Height * rectStretch);
				int rectX = (int)(rectWidth * rectOffsetRatio); int rectY = (int)(rectHeight * rectOffsetRatio);
				// Width and height are recomputed with the same expressions as rectWidth and
				// rectHeight, so they equal them.
				return DrawingUtils.DefinePath(rectX, rectY, (int)(size.Width * rectStretch), (int)(size.Height * rectStretch), (int)radius);
        	} else {
		        float rectOffsetRatio = .0085f;
		        float rectStretch = .954f;
				int rectWidth = (int)(size.Width * rectStretch); int rectHeight = (int)(size.Height * rectStretch);
				int rectX = (int)(rectWidth * rectOffsetRatio); int rectY = (int)(rectHeight * rectOffsetRatio);
				return DrawingUtils.DefinePath(rectX, rectY, rectWidth, rectHeight, 1);
        	}
        }
        
        
        /// <summary>
        /// Fills a rounded frame with a path gradient that is WhiteSmoke at a focus point and
        /// shadowColor at the outline. If the bound is under 10 pixels in either direction, nothing
        /// is drawn.
        /// </summary>
        public static void FillFrameShadow(Graphics g, RectangleF bound, float cornerRadius, float borderWidth, float shadowWidth, float shadowAngle, Color shadowColor, params bool[] roundCorner)
        {
            if (bound.Width < 10 || bound.Height < 10) return;

            GraphicsPath gp = DrawingUtils.DefinePath(bound.X, bound.Y, bound.Width, bound.Height, cornerRadius, roundCorner);
            // The focus covers the frame minus border plus shadow: width 200, border 4 and shadow
            // 6 give ratioX = 1 - 10/200 = 0.95, and ratioY is found the same way from the height.
            float ratioX = 1 - (borderWidth + shadowWidth) / (float)bound.Width;
            float ratioY = 1 - (borderWidth + shadowWidth) / (float)bound.Height;
            PointF brabeRen;

            // The gradient centre moves with the angle: 0 puts it at the left middle, 90 at the
            // bottom middle, 180 at the right middle and 270 at the top middle. Any other angle
            // uses the point that Graphics2D.PointinArc returns for the bound's centre, half the
            // smaller side and 180 - shadowAngle.
            if (shadowAngle == 0) brabeRen = new PointF(bound.X, (bound.Top + bound.Bottom) / 2);
            else if (shadowAngle == 90) brabeRen = new PointF((bound.Left + bound.Right) / 2, bound.Bottom);
            else if (shadowAngle == 180) brabeRen = new PointF(bound.Right, (bound.Top + bound.Bottom) / 2);
            else if (shadowAngle == 270) brabeRen = new PointF((bound.Left + bound.Right) / 2, bound.Top);
            else brabeRen = Graphics2D.PointinArc(new PointF((bound.Left + bound.Right) / 2, (bound.Top + bound.Bottom) / 2), (float)Math.Min(bound.Width, bound.Height) / 2, 180 - shadowAngle);

            PathGradientBrush pp = new PathGradientBrush(gp);
            pp.CenterPoint = brabeRen;
            pp.CenterColor = Color.WhiteSmoke;
            pp.FocusScales = new PointF(ratioX, ratioY);
            pp.SurroundColors = new Color[] { shadowColor };

            g.FillPath(pp, gp);
         	gp.Dispose();
         	pp.Dispose();

        }

        /// <summary>
        /// Uses the same focus and centre rules as FillFrameShadow, with four differences. The path
        /// comes from the caller, who keeps owning it, and only the brush is disposed. There is no
        /// border term. The centre is transparent, so only the band near the outline shows
        /// shadowColor.
        /// </summary>
        public static void FillPathShadow(Graphics g, GraphicsPath gp, float shadowWidth, float shadowAngle, Color shadowColor)
        {
            // Measured from the path's own bounds; a path under 10 pixels wide or tall is left
            // unpainted.
            RectangleF bound = gp.GetBounds();
            if (bound.Width < 10 || bound.Height < 10) return;
            float ratioX = 1 - shadowWidth / (float)bound.Width;
            float ratioY = 1 - shadowWidth / (float)bound.Height;
            PointF brabeRen;

            if (shadowAngle == 0) brabeRen = new PointF(bound.X, (bound.Top + bound.Bottom) / 2);
            else if (shadowAngle == 90) brabeRen = new PointF((bound.Left + bound.Right) / 2, bound.Bottom);
            else if (shadowAngle == 180) brabeRen = new PointF(bound.Right, (bound.Top + bound.Bottom) / 2);
            else if (shadowAngle == 270) brabeRen = new PointF((bound.Left + bound.Right) / 2, bound.Top);
            else brabeRen = Graphics2D.PointinArc(new PointF((bound.Left + bound.Right) / 2, (bound.Top + bound.Bottom) / 2), (float)Math.Min(bound.Width, bound.Height) / 2, 180 - shadowAngle);

            PathGradientBrush pp = new PathGradientBrush(gp);
            pp.CenterPoint = brabeRen;
            pp.CenterColor = Color.Transparent;
            pp.FocusScales = new PointF(ratioX, ratioY);
            pp.SurroundColors = new Color[] { shadowColor };

            g.FillPath(pp, gp);
            pp.Dispose();

        }

        /// <summary>
        /// Strokes the per-corner outline with a pen of borderWidth and dashStyle. Inset alignment
        /// keeps the stroke inside the path, so the frame does not spill past bound.
        /// </summary>
        public static void DrawColorFrame(Graphics g, RectangleF bound, float borderWidth, float cornerRadius, Color frameColor, DashStyle dashStyle, params bool[] roundCorner)
        {
            GraphicsPath gp = DrawingUtils.DefinePath(bound.X, bound.Y, bound.Width, bound.Height, cornerRadius, roundCorner);
            Pen pen = new Pen(frameColor, borderWidth);
            pen.DashStyle = dashStyle;
            pen.Alignment = PenAlignment.Inset;
            g.DrawPath(pen, gp);
            gp.Dispose();
            pen.Dispose();
        }

        /// <summary>
        /// Like DrawColorFrame, but the pen paints a hatch pattern: foreColor for the hatch lines
        /// and frameColor for the background between them.
        /// </summary>
        public static void DrawHatchFrame(Graphics g, RectangleF bound, float borderWidth, float cornerRadius, Color frameColor, Color foreColor, DashStyle dashStyle, HatchStyle hatchStyle, params bool[] roundCorner)
        {
            GraphicsPath gp = DrawingUtils.DefinePath(bound.X, bound.Y, bound.Width, bound.Height, cornerRadius, roundCorner);
            HatchBrush hatch = new HatchBrush(hatchStyle, foreColor, frameColor);
            Pen pen = new Pen(hatch, borderWidth);
            pen.DashStyle = dashStyle;
            pen.Alignment = PenAlignment.Inset;
            g.DrawPath(pen, gp);
            gp.Dispose();
            pen.Dispose();
        }

        /// <summary>
        /// Draws a legend key into bound according to item.Symbol, choosing among the item's
        /// background fill, its brush, its several colours or its single colour. It turns on
        /// anti-aliasing on the caller's Graphics and leaves it on.
        /// </summary>
        public static void DrawLegendSymbol(Graphics g, RectangleF bound, LegendItem item)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            switch (item.Symbol)
            {
                // Line: a 2-pixel horizontal line through the middle, or five coloured dashes when
                // the item has more than one colour, with an optional marker on top.
                case LegendSymbol.Line:
                    Pen pen = new Pen(item.SymbolColor, 2F);
                    if (item.SymbolColors.Length > 1) DrawMultiColorLineSymbol(g, bound, item.SymbolColors);
                    else g.DrawLine(pen, bound.Location.X, bound.Location.Y + bound.Height / 2, bound.Location.X + bound.Width, bound.Location.Y + bound.Height / 2);
                    if (item.MarkerType != null)
                    {
                        // The marker box is shrunk by 20% of the width on every side, so a 20×10
                        // bound becomes 12×2 at (x + 4, y + 4). Inflate shrinks the height by the
                        // same dx, so short, wide bounds leave little height.
                        float dx = bound.Width * .2F;
                        bound.Inflate(-dx, -dx);
                        // MarkerType is a string parsed into the MarkerType enum by name; a name
                        // that matches no member makes Enum.Parse throw.
                        Marker marker = MarkerFactory.MakeMarker((MarkerType)Enum.Parse(typeof(MarkerType), item.MarkerType));
                        marker.Draw(g, Rectangle.Round(bound), item.SymbolColor);
                    }
                    pen.Dispose();
                    break;
                // Pie: the box is enlarged 1.8 times from its top-left corner, and only the
                // quarter from 180° to 270°, the upper-left quadrant, is drawn. For a 20×20 bound
                // the ellipse is 36×36 and the quarter spans (x, y) to (x + 18, y + 18), inside
                // the original box.
                case LegendSymbol.Pie:
            	    bound.Width *= 1.8F;
            		bound.Height *= 1.8F;
                    if (item.BackgroundFillObject != null)
                    {
                        GraphicsPath gp = new GraphicsPath();
                        gp.AddPie(Rectangle.Round(bound), 180, 90);
                        item.BackgroundFillObject.ApplyBackground(g, 255, gp);
                        gp.Dispose();
                    }
                    else if (item.Brush != null) g.FillPie(item.Brush, Rectangle.Round(bound), 180, 90);
                    else
                    {
                        SolidBrush brush = new SolidBrush(item.SymbolColor);
                        g.FillPie(brush, Rectangle.Round(bound), 180, 90);
                        brush.Dispose();
                    }
                    // A black edge is drawn over whichever fill was used.
                    g.DrawPie(Pens.Black, Rectangle.Round(bound), 180, 90);
                    break;
                // Circle: the item's brush comes first. Otherwise bubble lighting shades from
                // white at the centre out to the item's colours, with an outline in SymbolColor.
                // Failing both, a plain solid ellipse fills the rounded bound.
                case LegendSymbol.Circle:
                    if (item.Brush != null) g.FillEllipse(item.Brush, bound);
                    else if (item.BubbleLighting)
                    {
                        GraphicsPath gp = new GraphicsPath();
                        gp.AddEllipse(bound);
                        PathGradientBrush gradient = new PathGradientBrush(gp);
                        gradient.CenterPoint = new PointF((bound.Left + bound.Right) / 2, (bound.Top + bound.Bottom) / 2);
                        gradient.CenterColor = Color.White;
                        gradient.SurroundColors = item.SymbolColors;
                        g.FillEllipse(gradient, bound);
                        Pen edge = new Pen(item.SymbolColor);
                        g.DrawEllipse(edge, bound);
                        gradient.Dispose();
                        gp.Dispose();
                    }
                    else g.FillEllipse(new SolidBrush(item.SymbolColor), Rectangle.Round(bound));
                    break;

                // Scatter: only a marker, drawn in the full bound; with no marker type nothing is
                // drawn.
                case LegendSymbol.Scatter:
                    if (item.MarkerType != null)
                    {
                        Marker marker = MarkerFactory.MakeMarker((MarkerType)Enum.Parse(typeof(MarkerType), item.MarkerType));
                        marker.Draw(g, Rectangle.Round(bound), item.SymbolColor);
                    }
                    break;

                // Doughnut: a quarter ring from 180° to 270° is handed to Graphics2D.FillDoughnut,
                // with the bound's bottom-right corner as its centre and 0.4 × width and width as
                // its sizes. A background fill is first copied into a new BackgroundStyle through
                // Clone; without one, black and SymbolColor are passed instead.
                case LegendSymbol.Doughnut:
                	Valdezo.Glib.Drawing.Drawing2D.Graphics2D dg = new Valdezo.Glib.Drawing.Drawing2D.Graphics2D();
                    if (item.BackgroundFillObject != null)
                    {
                    	Valdezo.Elements.Background.BackgroundStyle bs = new BackgroundStyle();
                    	bs.FillObject.Clone(item.BackgroundFillObject);
                    	dg.FillDoughnut(g, bs, new PointF(bound.Right, bound.Bottom), bound.Width * 0.4f, bound.Width, 180, 90);
                    	bs = null;
                    }
            		else dg.FillDoughnut(g, new PointF(bound.Right, bound.Bottom), bound.Width * .4F, bound.Width, 180, 90, Color.Black, item.SymbolColor, true);
            		dg = null;
                    break;
                    
                // Any other symbol fills the whole rectangle: the background fill first, then five
                // stripes when there are several colours, otherwise SymbolColor.
                default:
                    if (item.BackgroundFillObject != null) item.BackgroundFillObject.ApplyBackground(g, 255, bound);
                    else if (item.SymbolColors.Length > 1) DrawMultiColorSymbol(g, bound, item.SymbolColors);
                    else
                    {
                        SolidBrush brush = new SolidBrush(item.SymbolColor);
                        g.FillRectangle(brush, bound);
                        brush.Dispose();
                    }
                    break;
            }
        }

        /// <summary>
        /// Fills five equal vertical stripes across bound, cycling through colors: with three
        /// colours the stripes are c0, c1, c2, c0, c1. colors must not be empty, since colors[0]
        /// seeds the brush.
        /// </summary>
        public static void DrawMultiColorSymbol(Graphics g, RectangleF bound, Color[] colors)
        {
            float dx = bound.Width * .2F;
            SolidBrush brush = new SolidBrush(colors[0]);
            for (int i = 0; i < 5; i++)
            {
                brush.Color = colors[i % colors.Length];
                g.FillRectangle(brush, bound.X + i * dx, bound.Y, dx, bound.Height);
            }
            brush.Dispose();
        }

        /// <summary>
        /// Uses the same five-way colour cycle as DrawMultiColorSymbol, but each stripe is a
        /// 2-pixel band ending at the vertical middle, so together they read as a dashed line.
        /// </summary>
        public static void DrawMultiColorLineSymbol(Graphics g, RectangleF bound, Color[] colors)
        {
            float dx = bound.Width * .2F;
            SolidBrush brush = new SolidBrush(colors[0]);
            for (int i = 0; i < 5; i++)
            {
                brush.Color = colors[i % colors.Length];
                g.FillRectangle(brush, bound.X + i * dx, (bound.Top + bound.Bottom) / 2 - 2, dx, 2);
            }
            brush.Dispose();
        }

        /// <summary>
        /// Draws a high-low-open-close key. A vertical bar runs from 20% to 80% of the height, with
        /// an open tick to the left at 40% and a close tick to the right at 60%. High sits above,
        /// Low below, and Open and Close appear in vertical text at the tick ends.
        /// </summary>
        public static void DrawHLOCLegend(Graphics g, RectangleF bound, Color fillColor, Color foreColor, Font font)
        {
            Pen pen = new Pen(fillColor, 1.5F);
            // The pen starts at 1.5 and grows to the ceiling of 5% of the smaller side when that
            // exceeds 2; a 60×80 bound gives 3.
            float stepW = (float)Math.Ceiling((Math.Min(bound.Width * .05F, bound.Height * .05F)));
            if (stepW > 2) pen.Width = stepW;
            SolidBrush brush = new SolidBrush(foreColor);
            PointF pt1 = new PointF((bound.Left + bound.Right) / 2, bound.Top + bound.Height * .2F);
            PointF pt2 = new PointF((bound.Left + bound.Right) / 2, bound.Bottom - bound.Height * .2F);
            PointF pt3 = new PointF((bound.Left + bound.Right) / 2, bound.Top + bound.Height * .4F);
            PointF pt4 = new PointF(bound.Left + bound.Width * .3F, bound.Top + bound.Height * .4F);
            PointF pt5 = new PointF((bound.Left + bound.Right) / 2, bound.Top + bound.Height * .6F);
            PointF pt6 = new PointF(bound.Left + bound.Width * .7F, bound.Top + bound.Height * .6F);

            g.DrawLine(pen, pt1, pt2);
            g.DrawLine(pen, pt3, pt4);
            g.DrawLine(pen, pt5, pt6);
            // Far line alignment puts the text's bottom at the point, so High sits above the bar;
            // Near then hangs Low below it.
            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Far;

            g.DrawString("High", font, brush, pt1, sf);
            sf.LineAlignment = StringAlignment.Near;
            g.DrawString("Low", font, brush, pt2, sf);
            // DirectionVertical rotates the Open and Close labels; the format flags stay set for
            // the rest of this method.
            sf.FormatFlags = StringFormatFlags.DirectionVertical;
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Far;
            g.DrawString("Open", font, brush, pt4, sf);
            sf.LineAlignment = StringAlignment.Near;
            g.DrawString("Close", font, brush, pt6, sf);

            brush.Dispose();
            pen.Dispose();
        }

        /// <summary>
        /// Splits bound in half along its longer side, then draws a filled-body candle in the first
        /// half (left or top) and a white-body candle in the second half.
        /// </summary>
        public static void DrawCandleLegend(Graphics g, RectangleF bound, Color fillColor, Color foreColor, Font font)
        {
            RectangleF whiteCandle, blackCandle; // for black stick and white stick
            if (bound.Width > bound.Height)
            {
                whiteCandle = new RectangleF(bound.Location, new SizeF(bound.Width / 2, bound.Height));
                blackCandle = new RectangleF((bound.Left + bound.Right) / 2, bound.Y, bound.Width / 2, bound.Height);
            }
            else
            {
                whiteCandle = new RectangleF(bound.Location, new SizeF(bound.Width, bound.Height / 2));
                blackCandle = new RectangleF(bound.X, (bound.Top + bound.Bottom) / 2, bound.Width, bound.Height / 2);
            }

            DrawBlackCandleLegend(g, whiteCandle, fillColor, foreColor, font);
            DrawWhiteCandleLegend(g, blackCandle, fillColor, foreColor, font);
        }

        /// <summary>
        /// Draws a candle whose wick runs from 20% to 80% of the height. Its body, filled with
        /// fillColor, spans 40% to 60% of the width and 30% to 70% of the height. For a 40×100
        /// bound the body is 8×40 at (16, 30) from the bound's corner. Open is written left of the
        /// body's top-left corner and Close right of its bottom-right corner.
        /// </summary>
        private static void DrawBlackCandleLegend(Graphics g, RectangleF bound, Color fillColor, Color foreColor, Font font)
        {
            Pen pen = new Pen(fillColor, 1.5F);
            pen.Alignment = PenAlignment.Center;
            // Same pen sizing as DrawHLOCLegend: 1.5, unless the ceiling of 5% of the smaller side
            // is larger than 2.
            float stepW = (float)Math.Ceiling((Math.Min(bound.Width * .05F, bound.Height * .05F)));
            if (stepW > 2) pen.Width = stepW;
            SolidBrush foreBrush = new SolidBrush(foreColor);
            SolidBrush fillBrush = new SolidBrush(fillColor);
            PointF pt1 = new PointF((bound.Left + bound.Right) / 2, bound.Top + bound.Height * .2F);
            PointF pt2 = new PointF((bound.Left + bound.Right) / 2, bound.Bottom - bound.Height * .2F);
            PointF pt3 = new PointF(bound.Left + bound.Width * .4F, bound.Top + bound.Height * .3F);
            PointF pt4 = new PointF(bound.Left + bound.Width * .6F, bound.Top + bound.Height * .7F);
            g.DrawLine(pen, pt1, pt2);
            g.FillRectangle(fillBrush, pt3.X, pt3.Y, Math.Abs(pt3.X - pt4.X), Math.Abs(pt3.Y - pt4.Y));

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Far;
            g.DrawString("High", font, foreBrush, pt1, sf);
            sf.LineAlignment = StringAlignment.Near;
            g.DrawString("Low", font, foreBrush, pt2, sf);

            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Far;
            g.DrawString("Open", font, foreBrush, pt3, sf);
            sf.Alignment = StringAlignment.Near;
            g.DrawString("Close", font, foreBrush, pt4, sf);
            foreBrush.Dispose();
            fillBrush.Dispose();
            pen.Dispose();
        }

        /// <summary>
        /// Same geometry as DrawBlackCandleLegend, but the body is white with a 0.5-pixel outline
        /// in fillColor. The labels also swap: Close goes at the top-left corner and Open at the
        /// bottom-right.
        /// </summary>
        private static void DrawWhiteCandleLegend(Graphics g, RectangleF bound, Color fillColor, Color foreColor, Font font)
        {
            Pen pen = new Pen(fillColor, 1.5F);
            pen.Alignment = PenAlignment.Center;
            float stepW = (float)Math.Ceiling((Math.Min(bound.Width * .05F, bound.Height * .05F)));
            if (stepW > 2) pen.Width = stepW;
            SolidBrush foreBrush = new SolidBrush(foreColor);
            SolidBrush fillBrush = new SolidBrush(Color.White);
            PointF pt1 = new PointF((bound.Left + bound.Right) / 2, bound.Top + bound.Height * .2F);
            PointF pt2 = new PointF((bound.Left + bound.Right) / 2, bound.Bottom - bound.Height * .2F);
            PointF pt3 = new PointF(bound.Left + bound.Width * .4F, bound.Top + bound.Height * .3F);
            PointF pt4 = new PointF(bound.Left + bound.Width * .6F, bound.Top + bound.Height * .7F);
            g.DrawLine(pen, pt1, pt2);
            g.FillRectangle(fillBrush, pt3.X, pt3.Y, Math.Abs(pt3.X - pt4.X), Math.Abs(pt3.Y - pt4.Y));

            // The outline reuses the wick pen, narrowed after the wick is drawn so that the body's
            // border stays thin.
            pen.Width = .5F;
            pen.Alignment = PenAlignment.Center;
            g.DrawRectangle(pen, pt3.X, pt3.Y, Math.Abs(pt3.X - pt4.X), Math.Abs(pt3.Y - pt4.Y));

            StringFormat sf = new StringFormat();
            sf.Alignment = StringAlignment.Center;
            sf.LineAlignment = StringAlignment.Far;
            g.DrawString("High", font, foreBrush, pt1, sf);
            sf.LineAlignment = StringAlignment.Near;
            g.DrawString("Low", font, foreBrush, pt2, sf);

            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Far;
            g.DrawString("Close", font, foreBrush, pt3, sf);
            sf.Alignment = StringAlignment.Near;
            g.DrawString("Open", font, foreBrush, pt4, sf);
            foreBrush.Dispose();
            fillBrush.Dispose();
            pen.Dispose();
        }

        /// <summary>
        /// Draws a colour scale with one label per colour. For the Right and Bottom positions the
        /// palette runs left to right and the labels are written in vertical text along the width.
        /// Otherwise the palette runs bottom to top and the labels are stacked up the height. When
        /// min and max are both zero the labels are percentages; otherwise they are values from min
        /// to max with two decimals.
        /// </summary>
        public static void DrawSurfaceLegend(Graphics g, RectangleF bound, Color[] colors, float min, float max, Position position, Color foreColor, Font font)
        {
            bool vertical = position == Position.Right || position == Position.Bottom;
            int divider = colors.Length;
            float uDelta;
            bool roomEnough = true;
            float roomForPalette;
            SolidBrush brush = new SolidBrush(foreColor);
            StringFormat sf = new StringFormat();
            sf.LineAlignment = StringAlignment.Center;

            // Checks whether a label fits in the 60% left beside a palette that takes 40%. The
            // test text is the max value, or the sample "99.99" in percentage mode. If it does not
            // fit, roomEnough is cleared and the palette takes the whole extent, with the labels
            // centred over it.
            if (max == 0 && min == 0)
            {
                if (!vertical)
                    if (g.MeasureString("99.99", font).Width > bound.Width * .6f)
                        roomEnough = false;
                if (vertical)
                    if (g.MeasureString("99.99", font).Width > bound.Height * .6f)
                        roomEnough = false;
            }
            else
            {
                if (!vertical)
                    if (g.MeasureString(max.ToString("F2"), font).Width > bound.Width * .6f)
                        roomEnough = false;
                if (vertical)
                    if (g.MeasureString(max.ToString("F2"), font).Width > bound.Height * .6f)
                        roomEnough = false;
            }

            if (vertical)
            {
                sf.FormatFlags = StringFormatFlags.DirectionVertical;

                if (roomEnough)
                    roomForPalette = bound.Height * .4F;
                else roomForPalette = bound.Height;

                g.DrawImage(CreateColorPalette(new RectangleF(0, 0, bound.Width, roomForPalette), colors), Rectangle.Ceiling(bound), new RectangleF(0, 0, bound.Width, bound.Height), GraphicsUnit.Pixel);
                // Labels are spaced evenly so that the first and last sit at the two ends; a
                // 200-wide bound with 5 colours puts them 50 apart.
                uDelta = bound.Width / (divider - 1);
                float top = bound.Top + roomForPalette;
                float left = bound.Left;

                if (!roomEnough)
                {
                    top = bound.Top + bound.Height * .5F;
                    sf.Alignment = StringAlignment.Center;
                }

                float uMargin = bound.Height * .05F;

                string value = string.Empty;
                PointF pt = PointF.Empty;

                // With min 0, max 10 and three colours the labels read 0.00, 5.00 and 10.00; in
                // percentage mode they read 0%, 50% and 100%.
                for (int i = 0; i < divider; i++)
                {
                    if (max == 0 && min == 0) value = ((float)i / (float)(divider - 1) * 100F).ToString("F0") + "%";
                    else
                    {
                        if (i == 0) value = min.ToString("F2");
                        else if (i == divider - 1) value = max.ToString("F2");
                        else value = (min + (float)i / (float)(divider - 1) * (max - min)).ToString("F2");
                    }
                    // The end labels are aligned Near and Far, and the middle ones are centred on
                    // their position along the scale.
                    if (i == 0) sf.LineAlignment = StringAlignment.Near;
                    else if (i == divider - 1) sf.LineAlignment = StringAlignment.Far;
                    else sf.LineAlignment = StringAlignment.Center;
                    pt = new PointF(left, top + uMargin);
                    g.DrawString(value, font, brush, pt, sf);
                    left += uDelta;
                }
            }
            else
            {
                if (roomEnough)
                    roomForPalette = bound.Width * .4F;
                else roomForPalette = bound.Width;

                g.DrawImage(DrawingUtils.CreateVerticalColorPalette(new RectangleF(0, 0, roomForPalette, bound.Height), colors),
                    Rectangle.Round(bound), new RectangleF(0, 0, bound.Width, bound.Height), GraphicsUnit.Pixel);

                // Labels run upward from the bottom, one step per colour: an 80-tall bound with 5
                // colours gives steps of 20.
                uDelta = bound.Height / (divider - 1);
                float bottom = bound.Bottom;
                float left = bound.Left + roomForPalette;
                if (!roomEnough)
                {
                    left = bound.Left + bound.Width * .5F;
                    sf.Alignment = StringAlignment.Center;
                }

                float uMargin = bound.Width * .05F;

                string value = string.Empty;
                PointF pt = PointF.Empty;

                for (int i = 0; i < divider; i++)
                {
                    if (max == 0 && min == 0) value = ((float)i / (float)(divider - 1) * 100F).ToString("F0") + "%";
                    else
                    {
                        if (i == 0) value = min.ToString("F2");
                        else if (i == divider - 1) value = max.ToString("F2");
                        else value = (min + (float)i / (float)(divider - 1) * (max - min)).ToString("F2");
                    }

                    // In this branch the first label, at the bottom, aligns Far so its text sits
                    // above the bottom edge. The last, at the top, aligns Near so it hangs below
                    // the top.
                    if (i == 0) sf.LineAlignment = StringAlignment.Far;
                    else if (i == divider - 1) sf.LineAlignment = StringAlignment.Near;
                    else sf.LineAlignment = StringAlignment.Center;

                    pt = new PointF(left + uMargin, bottom);
                    g.DrawString(value, font, brush, pt, sf);
                    bottom -= uDelta;
                }
            }
            brush.Dispose();
            sf.Dispose();
        }

        /// <summary>
        /// Renders a gradient bitmap that runs bottom to top through colors, using black to white
        /// when fewer than two colours are given. The height is split into n = colours - 1 bands,
        /// and each band is a linear gradient from colors[i] to colors[i + 1] at -90°, so the
        /// colours blend upward. For height 100 and three colours, 50–100 blends c0 to c1 and 0–50
        /// blends c1 to c2. The new bitmap belongs to the caller.
        /// </summary>
        internal static Bitmap CreateVerticalColorPalette(RectangleF paletteBound, params Color[] colors)
        {
            if (colors == null || colors.Length < 2) colors = new Color[] { Color.Black, Color.White };

            Bitmap bmp = new Bitmap((int)paletteBound.Width, (int)paletteBound.Height);
            int n = colors.Length - 1;
            float uDelta = paletteBound.Height / n;
            LinearGradientBrush gradient = null;
            Graphics g = Graphics.FromImage(bmp);
            // Bands start at paletteBound.Bottom and move up by one band height on each step.
            float top = paletteBound.Bottom;
            for (int i = 0; i < n; i++)
            {
                RectangleF r;
                if (i < n) r = new RectangleF(0, top - uDelta, paletteBound.Width, uDelta);
                else r = RectangleF.FromLTRB(0, paletteBound.Top, paletteBound.Right, paletteBound.Top + uDelta);
                gradient = new LinearGradientBrush(r, colors[i], colors[i + 1], -90.0F);
                g.FillRectangle(gradient, r);
                top -= uDelta;
            }
            gradient.Dispose();
            return bmp;
        }

        /// <summary>
        /// Horizontal counterpart: bands of width / n run left to right from x = 0, each blending
        /// colors[i] into colors[i + 1] at 0°. A 100-wide palette with five colours has four
        /// 25-pixel bands.
        /// </summary>
        internal static Bitmap CreateColorPalette(RectangleF paletteBound, params Color[] colors)
        {
            if (colors == null || colors.Length < 2) colors = new Color[] { Color.Black, Color.White };

            Bitmap bmp = new Bitmap((int)paletteBound.Width, (int)paletteBound.Height);
            int n = colors.Length - 1;
            float uDelta = paletteBound.Width / n;
            LinearGradientBrush gradient = null;
            Graphics g = Graphics.FromImage(bmp);
            float left = 0;
            for (int i = 0; i < n; i++)
            {
                RectangleF r;
                if (i < n) r = new RectangleF(left, 0, uDelta, paletteBound.Height);
                else r = RectangleF.FromLTRB(paletteBound.Right - left, 0, paletteBound.Right, paletteBound.Bottom);
                gradient = new LinearGradientBrush(r, colors[i], colors[i + 1], 0.0F);
                g.FillRectangle(gradient, r);
                left += uDelta;
            }
            gradient.Dispose();
            return bmp;
        }
        /// <summary>
        /// Same banding on a fixed 100×1 strip: with four colours each band is 100 / 3 ≈ 33.3
        /// pixels wide. The caller owns the returned bitmap.
        /// </summary>
        internal static Bitmap CreateColorPalette(params Color[] colors)
        {
            if (colors == null || colors.Length < 2) colors = new Color[] { Color.Black, Color.White };

            RectangleF bound = new RectangleF(0, 0, 100, 1);
            Bitmap bmp = new Bitmap((int)bound.Width, (int)bound.Height);
            int n = colors.Length - 1;
            float uDelta = bound.Width / n;
            LinearGradientBrush gradient = null;
            Graphics g = Graphics.FromImage(bmp);
            float left = 0;
            for (int i = 0; i < n; i++)
            {
                RectangleF r;
                if (i < n) r = new RectangleF(left, 0, uDelta, bound.Height);
                else r = RectangleF.FromLTRB(bound.Right - left, 0, bound.Right, bound.Bottom);
                gradient = new LinearGradientBrush(r, colors[i], colors[i + 1], 0.0F);
                g.FillRectangle(gradient, r);
                left += uDelta;
            }
            gradient.Dispose();
            return bmp;
        }

    }
}
