/*
 * Paints a filled button onto a caller-supplied Graphics, either as a rounded rectangle or as an
 * ellipse. Each shape gets a solid base fill, then a path-gradient overlay that fades from
 * half-transparent white at the centre to translucent grey at the edge. Position, size, corner
 * radius and colour live in fields set by the constructors and properties, and every draw method
 * reads them at paint time. Each draw method saves the Graphics state and translates the origin to
 * the button's location, so the shape is built at (0,0). It then restores that state, leaving the
 * caller's transform unchanged.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing2D
{
    public partial class BarButton
    {
        private int width = 0;
        private int height = 0;
        private int buttonRoundCorner = 0;
        private Point location;
        private Color backColor;
        private Rectangle bound;

        #region Properties
        public int Width
        {
            get
            {
                return width;
            }
            set
            {
                // GetButtonRectangle runs only when the width actually changes, so assigning the
                // same value does nothing; Height and Location follow the same rule.
                if (this.width != value)
                {
                    this.width = value;
                    this.GetButtonRectangle();
                }
            }
        }

        public int Height
        {
            get
            {
                return height;
            }
            set
            {
                if (this.height != value)
                {
                    this.height = value;
                    this.GetButtonRectangle();
                }
            }
        }

        /// <summary>
        /// Unlike the size and location setters, changing the radius calls nothing; the new value
        /// takes effect on the next draw.
        /// </summary>
        public int ButtonRoundCorner
        {
            get
            {
                return buttonRoundCorner;
            }
            set
            {
                this.buttonRoundCorner = value;
            }
        }

        public Color BackColor
        {
            get
            {
                return backColor;
            }
            set
            {
                this.backColor = value;
            }
        }

        public Point Location
        {
            get
            {
                return this.location;
            }
            set
            {
                if (this.location != value)
                {
                    this.location = value;
                    this.GetButtonRectangle();
                }
            }
        }
        #endregion

        /// <summary>
        /// Defaults to a 50x50 dark-blue button with a corner radius of 0.
        /// </summary>
        public BarButton(Point point)
        {
            this.location = point;
            this.width = 50;
            this.height = 50;
            this.backColor = Color.DarkBlue;
        }

        /// <summary>
        /// Takes size and location from the rectangle and also stores it as the bound.
        /// </summary>
        public BarButton(Rectangle rect, Color backcolor)
        {
            this.location = rect.Location;
            this.width = rect.Width;
            this.height = rect.Height;
            this.bound = rect;
            this.backColor = backcolor;
        }

        public void DrawRectRoundButton(Graphics g)
        {
            // The saved state lets the Restore at the end undo the TranslateTransform.
            GraphicsState formState = g.Save();

            g.TranslateTransform(this.location.X, this.location.Y);

            Rectangle barRect = new Rectangle(0, 0, this.width, this.height);
            SolidBrush barBrush = new SolidBrush(this.backColor);

            // The corner radius goes to DrawUtil.GetGraphicsPath unchanged, without the clamping
            // DrawBarButton applies.
            System.Drawing.Drawing2D.GraphicsPath gpath = DrawUtil.GetGraphicsPath(barRect, this.buttonRoundCorner);
            g.FillPath(barBrush, gpath);

            int focusWidth = 5;
            // The highlight inset scales with width: for width 50 it is 1 - 10/50 = 0.8, so the
            // white centre colour holds over the inner 80% before fading.
            float focusScale = 1 - (float)(focusWidth) * 2 / width;

            using (System.Drawing.Drawing2D.PathGradientBrush pgb
                  = new System.Drawing.Drawing2D.PathGradientBrush(gpath))
            {
                pgb.CenterColor = Color.FromArgb(128, Color.White);
                pgb.CenterPoint = new PointF(width / 2.0F, height / 2.0F);
                pgb.FocusScales = new PointF(focusScale, focusScale);
                // A single surround colour applies to every point of the path's outline.
                pgb.SurroundColors = new Color[] { Color.FromArgb(100, 128, 128, 128) };
                g.FillPath(pgb, gpath);
            }

            // These are disposed by hand, so an exception thrown earlier would skip the disposal
            // and the Restore.
            barBrush.Dispose();
            gpath.Dispose();

            g.Restore(formState);
        }

        /// <summary>
        /// Like DrawRectRoundButton, but it clamps the corner radius to the shorter side and guards
        /// cleanup with try/finally.
        /// </summary>
        public void DrawBarButton(Graphics g)
        {
            GraphicsState formState = null;
            SolidBrush barBrush = null;
            System.Drawing.Drawing2D.GraphicsPath gpath = null;
            try
            {
                formState = g.Save();

                g.TranslateTransform(this.location.X, this.location.Y);

                Rectangle barRect = new Rectangle(0, 0, this.width, this.height);
                barBrush = new SolidBrush(this.backColor);

                int roundCorner = 0;
                int focusWidth = 5;
                float focusScale;

                // The shorter side limits the radius, while focusScale is computed from the longer
                // side.
                if (barRect.Height < barRect.Width)
                {
                    // Example: a 100x30 bar with ButtonRoundCorner 40 gets radius 30/2 = 15, and
                    // focusScale 1 - 10/100 = 0.9.
                    if (barRect.Height < this.buttonRoundCorner)
                        roundCorner = barRect.Height / 2;
                    else
                        roundCorner = this.buttonRoundCorner;


                    focusScale = 1 - (float)(focusWidth) * 2 / width;
                }
                else
                {
                    if (barRect.Width < this.buttonRoundCorner)
                        roundCorner = barRect.Width / 2;
                    else
                        roundCorner = this.buttonRoundCorner;


                    focusScale = 1 - (float)(focusWidth) * 2 / height;
                }

                // A radius of zero or less, such as a zero ButtonRoundCorner, is raised to 1
                // before the path is built.
                if (roundCorner <= 0)
                    roundCorner = 1;

                gpath = DrawUtil.GetGraphicsPath(barRect, roundCorner);
                g.FillPath(barBrush, gpath);

                using (System.Drawing.Drawing2D.PathGradientBrush pgb
                       = new System.Drawing.Drawing2D.PathGradientBrush(gpath))
                {
                    pgb.CenterColor = Color.FromArgb(128, Color.White);
                    pgb.CenterPoint = new PointF(width / 2.0F, height / 2.0F);
                    pgb.FocusScales = new PointF(focusScale, focusScale);
                    pgb.SurroundColors = new Color[] { Color.FromArgb(100, 128, 128, 128) };
                    g.FillPath(pgb, gpath);
                }

            }
            catch
            {
            }
            finally
            {
                // Any exception thrown while drawing is swallowed by the empty catch. These checks
                // still dispose whatever was created and restore the state only if Save succeeded.
                if (barBrush != null)
                    barBrush.Dispose();
                if (gpath != null)
                    gpath.Dispose();
                if (formState != null)
                    g.Restore(formState);
            }
        }

        /// <summary>
        /// Draws an ellipse filling the button's width and height, with the same two-pass fill.
        /// </summary>
        public void DrawPieButton(Graphics g)
        {
            GraphicsState formState = g.Save();

            g.TranslateTransform(this.location.X, this.location.Y);

            Rectangle barRect = new Rectangle(0, 0, this.width, this.height);
            SolidBrush barBrush = new SolidBrush(this.backColor);

            System.Drawing.Drawing2D.GraphicsPath gpath = new System.Drawing.Drawing2D.GraphicsPath();
            gpath.AddEllipse(barRect);
            g.FillPath(barBrush, gpath);

            using (System.Drawing.Drawing2D.PathGradientBrush pgb
                  = new System.Drawing.Drawing2D.PathGradientBrush(gpath))
            {

                pgb.CenterColor = Color.FromArgb(128, Color.White);
                pgb.CenterPoint = new PointF(width / 2.0F, height / 2.0F);
                // No FocusScales is set, so the gradient fades continuously from the centre point
                // out to the ellipse edge.
                pgb.SurroundColors = new Color[] { Color.FromArgb(100, 128, 128, 128) };
                g.FillPath(pgb, gpath);
            }

            barBrush.Dispose();
            gpath.Dispose();

            g.Restore(formState);
        }

        /// <summary>
        /// Uses only the given rectangle and colour, ignoring the button's own location, size and
        /// colour.
        /// </summary>
        public void DrawPieButton(Graphics g, Rectangle rect, Color faceColor)
        {
            GraphicsState formState = g.Save();

            g.TranslateTransform(rect.X, rect.Y);

            Rectangle barRect = new Rectangle(0, 0, rect.Width, rect.Height);
            SolidBrush barBrush = new SolidBrush(faceColor);

            System.Drawing.Drawing2D.GraphicsPath gpath = new System.Drawing.Drawing2D.GraphicsPath();
            gpath.AddEllipse(barRect);
            g.FillPath(barBrush, gpath);

            using (System.Drawing.Drawing2D.PathGradientBrush pgb
                   = new System.Drawing.Drawing2D.PathGradientBrush(gpath))
            {

                pgb.CenterColor = Color.FromArgb(128, Color.White);
                pgb.CenterPoint = new PointF(rect.Width / 2.0F, rect.Height / 2.0F);
                pgb.SurroundColors = new Color[] { Color.FromArgb(100, 128, 128, 128) };
                g.FillPath(pgb, gpath);
            }

            barBrush.Dispose();
            gpath.Dispose();

            g.Restore(formState);
        }
    }
}
