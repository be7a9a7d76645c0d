/*
 * Builds a rounded-rectangle GraphicsPath for the round-button drawing in BarItem2D, or a plain
 * rectangle path when the corner size is zero.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing2D
{
    /// <summary>
    /// 绘图的功能类
    /// </summary>
    public class DrawUtil
    {
        /// <summary>
        /// 构造方法
        /// </summary>
        public DrawUtil()
        {
        }

        /// <summary>
        /// 获取绘图路径
        /// </summary>
        /// <param name="rect">区域范围</param>
        /// <param name="roundCorner">圆角半径</param>
        /// <returns>绘图路径</returns>
        public static GraphicsPath GetGraphicsPath(Rectangle rect, int roundCorner)
        {
            GraphicsPath gp = new GraphicsPath();
            // A zero corner size yields a plain rectangle, which matches the fallback the callers
            // use.
            if (roundCorner == 0)
                gp.AddRectangle(rect);
            else
            {
                // The outline is traced clockwise from the top-left: each corner arc sits in a
                // square of side roundCorner at that corner, and the straight edges run between
                // the arcs.
                gp.AddArc(new Rectangle(rect.X, rect.Y, roundCorner, roundCorner), 180, 90);
                gp.AddLine(rect.X + roundCorner, rect.Y, rect.Right - roundCorner, rect.Y);
                gp.AddArc(new Rectangle(rect.Right - roundCorner, rect.Y, roundCorner, roundCorner), 270, 90);
                // The side lines are offset by rect.X and rect.Y, so the path lines up wherever
                // rect sits.
                gp.AddLine(rect.Right, rect.Y + roundCorner, rect.Right, rect.Bottom - roundCorner);
                gp.AddArc(new Rectangle(rect.Right - roundCorner, rect.Bottom - roundCorner, roundCorner, roundCorner), 0, 90);
                gp.AddLine(rect.Right - roundCorner, rect.Bottom, rect.X + roundCorner, rect.Bottom);
                gp.AddArc(new Rectangle(rect.X, rect.Bottom - roundCorner, roundCorner, roundCorner), 90, 90);
                // The last edge runs up the left side back toward the first arc.
                gp.AddLine(rect.X, rect.Bottom - roundCorner, rect.X, rect.Y + roundCorner);
            }
            // The caller owns the returned path, and the shown callers fill it and then dispose of
            // it.
            return gp;
        }
    }
}
