using System;
using System.Drawing;

namespace Valdezo.Glib.Drawing
{
    #region 绘图类别
    /// <summary>
    /// 绘图类别
    /// 提供显示区域（用于生成绘图视口）、世界坐标区域、裁剪区域、水平和垂直翻转，还有世界坐标转视口的转换功能。
    /// </summary>
    public abstract class Plot
    {
        /// <summary>
        /// 显示区域（视口区域）
        /// </summary>
        public abstract Rectangle ViewportBound{get;set;}

        /// <summary>
        /// 世界坐标区域
        /// </summary>
        public abstract RectangleF WorldBound{get;set;}

        /// <summary>
        /// 裁剪区域
        /// </summary>
        public abstract RectangleF ClipBound{get;set;}

        /// <summary>
        /// 坐标转换（世界坐标到视口屏幕坐标）
        /// </summary>
        /// <param name="pt">相对的世界坐标</param>
        /// <returns>屏幕坐标</returns>
        public abstract Point World2Screen(PointF pt);

        /// <summary>
        /// 坐标转换（世界坐标到视口屏幕坐标）
        /// </summary>
        /// <param name="x">相对的世界坐标x</param>
        /// <param name="y">相对的世界坐标y</param>
        /// <returns>屏幕坐标</returns>
        public abstract Point World2Screen(float x, float y);
        
        /// <summary>
        /// Inversion flags default to false. Derived classes can override the properties, so these
        /// fields are not the only source of truth.
        /// </summary>
        private bool hInvert;
        private bool vInvert;

        /// <summary>
        /// 水平方向的反转
        /// </summary>
        public virtual bool HorizontalInvert{get{return hInvert;}set{hInvert=value;}}

        /// <summary>
        /// 垂直方向的反转
        /// </summary>
        public virtual bool VerticalInvert{get{return vInvert;}set{vInvert=value;}}

        /// <summary>
        /// 世界坐标转为视口坐标时，是强制限制在世界范围内还是根据比例计算实际位置
        /// </summary>
        protected bool clipping;
        /// <summary>
        /// 世界坐标转为视口坐标时，是强制限制在世界范围内还是根据比例计算实际位置
        /// </summary>
        public bool Clipping
        {
            // Controls whether World2Screen clamps points to the world bound or scales them beyond
            // it. Only derived implementations can honour it; this setter raises no PlotChanged.
            get { return clipping; }
            set
            {
                clipping = value;
            }
        }

        #region PlotChanged 事件
        /// <summary>
        /// Plot变化事件
        /// </summary>
        public EventHandler PlotChanged;
        #endregion
    }
    #endregion
}
