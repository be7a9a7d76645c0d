/*
 * Static GDI+ helpers that draw a value bar as a run of shaded segments inside a bounding
 * rectangle, either stacked upward from the bottom or laid out from left to right. Each bar method
 * cuts the bound into squares whose side equals the bar's thickness, clips the last one to the
 * bound, and draws each segment either as a shaded disc through DrawPieButton or through a
 * BarButton set up for that segment. DrawPieButton and the two round-button methods save the
 * Graphics state, translate to the target rectangle, fill a solid shape, lay a white-to-gray path
 * gradient over it for a raised look, then restore the state.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Valdezo.Glib.Drawing.Drawing2D
{
    /// <summary>
    /// 2D条状图绘制类
    /// 提供2维柱状
    ///       2维圆柱
    /// 可以方便地改变样式、大小
    /// </summary>
    public class BarItem2D
    {
        #region 构造方法
        /// <summary>
        /// 构造方法
        /// </summary>
        public BarItem2D()
        {
        }
        #endregion

        #region 条状图成员

        /// <summary>
        /// 绘制2D立体圆柱体（垂直）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="valueBound">条状图区域</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawValueCylinder2DVertical(Graphics g, Rectangle valueBound, Color faceColor)
        {
            try
            {
                // Segments are squares as tall as the bar is wide; buttonCount counts whole ones,
                // and the loop runs one extra pass for the leftover part.
                int buttonWidth = valueBound.Width;
                // A zero-width bound makes this division throw, and the empty catch absorbs it, so
                // nothing is drawn.
                int buttonCount = valueBound.Height / valueBound.Width;
                int buttonHeight = valueBound.Width;
                Point buttonPoint = new Point(valueBound.Left, valueBound.Bottom);
                int buttonGap = 0;

                // Start with the bottom segment, whose top edge sits one segment height above the
                // bound's bottom.
                int locY = valueBound.Bottom - buttonHeight;
                // Worked case: a bound 10 wide and 35 tall with Bottom 100 gives buttonCount 3 and
                // locY 90, 80, 70, then 60; on that last pass the segment is cut to 5 high at y
                // 65.
                for (int i = 0; i <= buttonCount; i++)
                {
                    // When the next segment would rise above the bound, it is shrunk by the
                    // overshoot and pinned to the top; the shortened height carries into any later
                    // pass.
                    if (locY < valueBound.Top)
                    {
                        buttonHeight -= valueBound.Top - locY;
                        locY = valueBound.Top;
                    }

                    // When the height divides exactly by the width, the extra pass is cut to zero
                    // height and skipped here.
                    if (!buttonHeight.Equals(0))
                    {
                        // A clipped segment becomes a smaller disc centered across the bar, so a
                        // segment 5 high in a bar 10 wide starts at Left + 2.
                        buttonPoint = new Point(valueBound.Left + (buttonWidth - buttonHeight) / 2, locY);
                        DrawPieButton(g, new Rectangle(buttonPoint, new System.Drawing.Size(buttonHeight, buttonHeight)), faceColor);
                    }
                    // Move up by the height just drawn plus the gap, which is zero here, so the
                    // discs touch.
                    locY = locY - buttonHeight - buttonGap;

                }
            }
            catch (System.Exception)
            {

            }
        }

        /// <summary>
        /// 绘制2D立体圆柱体（垂直）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="valueBound">条状图区域</param>
        /// <param name="roundPercent">圆角比率（1-100）</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawValueRoundBar2DVertical(Graphics g, Rectangle valueBound, int roundPercent, Color faceColor)
        {
            int buttonWidth = valueBound.Width;
            // This method has no try block, so the division by a zero width throws to the caller.
            int buttonCount = valueBound.Height / valueBound.Width;
            int buttonHeight = valueBound.Width;
            Point buttonPoint = new Point(valueBound.Left, valueBound.Bottom);
            // Unlike the cylinder variant, a one-pixel gap separates the segments, while
            // buttonCount still counts steps without the gap.
            int buttonGap = 1;

            int locY = valueBound.Bottom - buttonHeight;

            for (int i = 0; i <= buttonCount; i++)
            {
                // Same top clipping as the cylinder variant; only the height is reduced, and the
                // segment keeps the full bar width.
                if (locY < valueBound.Top)
                {
                    buttonHeight -= valueBound.Top - locY;
                    locY = valueBound.Top;
                }
                buttonPoint = new Point(valueBound.Left, locY);

                // A new BarButton is set up for each segment with its current size, position and
                // color, and draws itself onto g.
                BarButton button = new BarButton();
                button.Width = buttonWidth;
                button.Height = buttonHeight;
                button.Location = buttonPoint;
                button.BackColor = faceColor;
                button.ButtonRoundCorner = 10;
                button.DrawBarButton(g);
                locY = locY - buttonHeight - buttonGap;
            }
        }

        /// <summary>
        /// 绘制2D立体圆柱体（水平）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="valueBound">条状图区域</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawValueCylinder2DHorizontal(Graphics g, Rectangle valueBound, Color faceColor)
        {
            try
            {
                // The horizontal layout mirrors the vertical one: segments are squares as wide as
                // the bar is tall, placed from Left toward Right.
                int buttonHeight = valueBound.Height;
                // A zero height throws here, and the catch below reports it in a message box.
                int buttonCount = valueBound.Width / valueBound.Height;
                int buttonWidth = valueBound.Height;
                Point buttonPoint = new Point(valueBound.Left, valueBound.Top);
                int buttonGap = 0;

                int locX = valueBound.Left;
                for (int i = 0; i <= buttonCount; i++)
                {
                    // Worked case: a bound 10 high and 25 wide at Left 0 gives segments at x 0, 10
                    // and 20; the last is cut to 5 wide so that it ends at Right.
                    if (locX + buttonWidth > valueBound.Right)
                        buttonWidth = valueBound.Right - locX;

                    // DrawPieButton draws a segment narrower than it is tall as a smaller disc
                    // centered vertically, and it skips the zero-width leftover that an exact
                    // division produces.
                    DrawPieButton(g, new Rectangle(buttonPoint, new System.Drawing.Size(buttonWidth, buttonHeight)), faceColor);
                    locX = locX + buttonWidth + buttonGap;
                    // The next segment's position is built only after locX advances, so the first
                    // draw uses the bound's top-left corner.
                    buttonPoint = new Point(locX, valueBound.Top);
                }
            }
            catch (Exception ex)
            {
                // Any exception during drawing is shown to the user with its message and stack
                // trace instead of being rethrown.
                MessageBox.Show(ex.Message + " : " + ex.StackTrace);
            }
        }

        /// <summary>
        /// 绘制2D立体圆柱体（水平）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="valueBound">条状图区域</param>
        /// <param name="roundPercent">圆角比率（1-100）</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawValueRoundBar2DHorizontal(Graphics g, Rectangle valueBound, int roundPercent, Color faceColor)
        {
            // This is the horizontal counterpart of DrawValueRoundBar2DVertical without the gap;
            // it also has no try block, so a zero-height bound throws to the caller.
            int buttonHeight = valueBound.Height;
            int buttonCount = valueBound.Width / valueBound.Height;
            int buttonWidth = valueBound.Height;
            Point buttonPoint = new Point(valueBound.Left, valueBound.Top);
            int buttonGap = 0;

            int locX = valueBound.Left;
            for (int i = 0; i <= buttonCount; i++)
            {
                if (locX + buttonWidth > valueBound.Right)
                    buttonWidth = valueBound.Right - locX;

                // Each segment gets its own BarButton with the clipped width and the full bar
                // height.
                BarButton button = new BarButton();
                button.Width = buttonWidth;
                button.Height = buttonHeight;
                button.Location = buttonPoint;
                button.BackColor = faceColor;
                button.ButtonRoundCorner = 10;
                button.DrawBarButton(g);

                locX = locX + buttonWidth + buttonGap;
                buttonPoint = new Point(locX, valueBound.Top);
            }
        }

        #endregion

        #region 绘制按钮

        /// <summary>
        /// 绘制按钮（饼型、球型）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="rect">按钮区域</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawPieButton(Graphics g, System.Drawing.Rectangle rect, Color faceColor)
        {
            // left and top offset the disc inside the translated coordinates; they stay zero
            // unless the rectangle is taller than it is wide.
            int left = 0;
            int top = 0;

            // The rectangle is reduced to a square on its shorter side: a tall one is centered
            // vertically, and a wide one keeps its left edge.
            if (rect.Width < rect.Height)
            {
                left = 0;
                // Example: a 20 by 50 rectangle gives top 25 - 10 = 15, so a 20 by 20 disc is
                // drawn 15 pixels down.
                top = rect.Height / 2 - rect.Width / 2;
                rect.Height = rect.Width;
            }
            else
                rect.Width = rect.Height;

            // A zero size returns before the state is saved, so that path needs no Restore.
            if (rect.Width.Equals(0) || rect.Height.Equals(0))
                return;

            // Saving first lets Restore undo the translation below, which leaves the caller's
            // transform unchanged.
            System.Drawing.Drawing2D.GraphicsState ptState = g.Save();
            g.TranslateTransform(rect.X, rect.Y);
            System.Drawing.Rectangle pieRect = new System.Drawing.Rectangle(left, top, rect.Width, rect.Height);

            // The solid fill gives the base color, and the gradient fill drawn over it adds the
            // shading.
            SolidBrush pieBrush = new SolidBrush(faceColor);
            GraphicsPath gp = new GraphicsPath();
            gp.AddEllipse(pieRect);
            g.FillPath(pieBrush, gp);

            // The gradient uses the same ellipse path and runs from half-transparent white at the
            // disc's center to a faint translucent gray at its rim, so the disc looks lit from the
            // middle.
            PathGradientBrush gradientBrush = new PathGradientBrush(gp);
            gradientBrush.CenterColor = Color.FromArgb(128, Color.White);
            gradientBrush.CenterPoint = new PointF(left + rect.Width / 2.0f, top + rect.Height / 2.0f);
            gradientBrush.SurroundColors = new Color[] { Color.FromArgb(100, Color.FromArgb(128, 128, 128)) };
            g.FillPath(gradientBrush, gp);
            gradientBrush.Dispose();
            pieBrush.Dispose();
            gp.Dispose();
            g.Restore(ptState);
        }

        /// <summary>
        /// 绘制按钮（饼型、球型）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="rect">按钮区域</param>
        /// <param name="roundPercent">圆角比率（1-100）</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawRoundButton(Graphics g, System.Drawing.Rectangle rect, int roundPercent, Color faceColor)
        {
            // Everything runs inside a try whose empty catch swallows any exception, so a failed
            // draw silently does nothing.
            try
            {
                // Clamp the percentage to 0 through 100 before it feeds the corner-size and
                // shading calculations.
                if (roundPercent > 100)                  //圆角百分比
                    roundPercent = 100;
                if (roundPercent < 0)                    //圆角百分比
                    roundPercent = 0;

                // newRect has the same size but sits at the origin, because drawing happens after
                // translating to rect's corner.
                Rectangle newRect = new Rectangle(0, 0, rect.Width, rect.Height);  //相对坐标区域

                //计算圆角半径
                int roundSize = (int)(roundPercent / 100.0f * rect.Width);
                // The corner size is the percentage of the shorter side: a 40 by 20 rectangle at
                // 50 percent gives 20 and 10, so 10 is used.
                int roundSizeLeft = (int)(roundPercent / 100.0f * rect.Height);
                if (roundSizeLeft < roundSize)
                    roundSize = roundSizeLeft;

                //保存当前状态
                GraphicsState ptState = g.Save();
                g.TranslateTransform(rect.X, rect.Y);

                //创建路径
                GraphicsPath gp = new GraphicsPath();
                if (roundSize > rect.Width)
                    roundSize = rect.Width / 2;

                // A zero corner size, from zero percent or a very small rectangle, gives a plain
                // rectangle path.
                if (roundSize > 0)
                    gp = DrawUtil.GetGraphicsPath(newRect, roundSize);
                else
                    gp.AddRectangle(newRect);

                SolidBrush roundBrush = new SolidBrush(faceColor);
                g.FillPath(roundBrush, gp);

                // roundHeight sets the width in pixels of the shaded band at the edge, from 0 at
                // 100 percent up to 10 at 0 percent.
                float roundHeight = (100 - roundPercent) / 10.0f;

                PathGradientBrush gradientBrush = new PathGradientBrush(gp);
                gradientBrush.CenterColor = Color.FromArgb(128, Color.White);
                gradientBrush.CenterPoint = new PointF(newRect.Width / 2.0f, newRect.Height / 2.0f);
                // FocusScales shrinks the area held at the center color so that a band of about
                // roundHeight pixels remains on each side; for 40 by 20 at 50 percent, a
                // roundHeight of 5 gives scales of 0.75 and 0.5.
                gradientBrush.FocusScales = new PointF(1.0f - roundHeight * 2.0f / newRect.Width, 1.0f - roundHeight * 2.0f / newRect.Height);
                gradientBrush.SurroundColors = new Color[] { Color.FromArgb(100, Color.FromArgb(128, 128, 128)) };
                g.FillPath(gradientBrush, gp);

                gradientBrush.Dispose();
                roundBrush.Dispose();
                gp.Dispose();
                g.Restore(ptState);
            }
            catch
            {
            }
        }

        /// <summary>
        /// 绘制按钮（饼型、球型）
        /// </summary>
        /// <param name="g">绘图</param>
        /// <param name="rect">按钮区域</param>
        /// <param name="roundPercent">圆角比率（1-100）</param>
        /// <param name="faceColor">表面颜色</param>
        public static void DrawRoundButton2(Graphics g, System.Drawing.Rectangle rect, int roundPercent, Color faceColor)
        {
            // The drawing matches DrawRoundButton; only the clamping and the corner-size
            // calculation sit outside the try block.
            if (roundPercent > 100)                  //圆角百分比
                roundPercent = 100;
            if (roundPercent < 0)                    //圆角百分比
                roundPercent = 0;

            Rectangle newRect = new Rectangle(0, 0, rect.Width, rect.Height);  //相对坐标区域

            int roundSize = (int)(roundPercent / 100.0f * rect.Width);
            int roundSizeLeft = (int)(roundPercent / 100.0f * rect.Height);
            if (roundSizeLeft < roundSize)
                roundSize = roundSizeLeft;

            try
            {
                //保存当前状态
                GraphicsState ptState = g.Save();
                g.TranslateTransform(rect.X, rect.Y);

                //创建路径
                GraphicsPath gp = new GraphicsPath();
                if (roundSize > rect.Width)
                    roundSize = rect.Width / 2;

                if (roundSize > 0)
                    gp = DrawUtil.GetGraphicsPath(newRect, roundSize);
                else
                    gp.AddRectangle(newRect);

                SolidBrush roundBrush = new SolidBrush(faceColor);
                g.FillPath(roundBrush, gp);

                float roundHeight = (100 - roundPercent) / 10.0f;

                PathGradientBrush gradientBrush = new PathGradientBrush(gp);
                gradientBrush.CenterColor = Color.FromArgb(128, Color.White);
                gradientBrush.CenterPoint = new PointF(newRect.Width / 2.0f, newRect.Height / 2.0f);
                gradientBrush.FocusScales = new PointF(1.0f - roundHeight * 2.0f / newRect.Width, 1.0f - roundHeight * 2.0f / newRect.Height);
                gradientBrush.SurroundColors = new Color[] { Color.FromArgb(100, Color.FromArgb(128, 128, 128)) };
                g.FillPath(gradientBrush, gp);

                gradientBrush.Dispose();
                roundBrush.Dispose();
                gp.Dispose();
                g.Restore(ptState);
            }
            catch
            {
            }
        }
        #endregion
    }
}
