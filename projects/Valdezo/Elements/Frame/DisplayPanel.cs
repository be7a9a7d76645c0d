/*
 * Owner-drawn transparent control that paints its BackgroundStyle fill and border during
 * background painting, clipped to ControlPath. It listens to the style's ValueChanged. On any
 * change or replacement of the style, it invalidates itself and raises BackgroundObjectChanged.
 */
namespace Valdezo.Elements.Frame
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Windows.Forms;
	using System.ComponentModel;

	using Valdezo.Elements.Background;

	using Valdezo.Utils.Debug;
	using Valdezo.Utils.Serialization;

	using Valdezo.Glib.Drawing.Drawing3D;
	using Valdezo.Glib.Drawing;

	#region Control
	/// <summary>
	/// Panel that draws a background style.
	/// </summary>
	[DesignTimeVisible(false), ToolboxItem(false)]
	internal class DisplayPanel: Control, IDrawable
	{
		#region Field

		private BackgroundStyle				backgroundObject;

		private GraphicsPath				controlPath;

		#endregion

		#region Constructor
		/// <summary>
		/// Constructor
		/// </summary>
		public DisplayPanel()
		{
			// Double buffering with AllPaintingInWmPaint and UserPaint keeps all drawing inside
			// paint handling. SupportsTransparentBackColor must be on before BackColor is set to
			// Transparent, which WinForms otherwise rejects.
			base.SetStyle(ControlStyles.DoubleBuffer			,			true);
			base.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			base.SetStyle(ControlStyles.AllPaintingInWmPaint	,			true);
			base.SetStyle(ControlStyles.ResizeRedraw			,			true);
			base.SetStyle(ControlStyles.UserPaint				,			true);

			this.BackColor = System.Drawing.Color.Transparent;

			backgroundObject = new BackgroundStyle(false);
			backgroundObject.FillObject.DefaultImageName = "default2";

			backgroundObject.ValueChanged += new EventHandler(BackgroundObject_ValueChanged);
		}

        #endregion

        #region IDrawable 구현
		void IDrawable.Draw(Graphics g)
		{
			if(backgroundObject.IsDraw)
			{
				// The clip is applied inside a saved state and restored afterwards, so later
				// drawing on the same Graphics is not clipped.
				GraphicsState nowState = g.Save();
				//path를 먼저 세팅해준다.
				g.SetClip(controlPath);

				// Fill first, then border, both over the whole client rectangle within the clip.
				backgroundObject.FillObject.ApplyBackground(g, backgroundObject.Alpha, this.ClientRectangle);
				backgroundObject.BorderObject.ApplyBorder(g, backgroundObject.Alpha, this.ClientRectangle);	

				g.Restore(nowState);	//원위치로
			}
        }

		protected override void OnPaintBackground(PaintEventArgs pe)
		{
			// The base call paints the transparent background first. Anti-aliasing then applies to
			// the style drawing.
			base.OnPaintBackground(pe);

			Graphics g = pe.Graphics;
			g.SmoothingMode = SmoothingMode.AntiAlias;
			(this as IDrawable).Draw(g);
		}
 
		#endregion

		#region Property
		/// <summary>
		/// Gets or sets Control path
		/// </summary>
		internal GraphicsPath ControlPath
		{
			get{ return controlPath; }
			// Only stores the path; the new clip takes effect at the next paint, and setting it
			// does not repaint.
			set{ if(controlPath != value) controlPath = value;}
		}

		public BackgroundStyle DisplayBackground
		{
			get{ return backgroundObject;}
			set
			{
				// The handler moves from the old style to the new one, so edits to the new style
				// repaint the panel.
				if(backgroundObject != null) backgroundObject.ValueChanged -= new EventHandler(BackgroundObject_ValueChanged);
				backgroundObject = value;
				if(backgroundObject != null) backgroundObject.ValueChanged += new EventHandler(BackgroundObject_ValueChanged);
				OnBackgroundObjectChanged(EventArgs.Empty);
			}
		}
		#endregion

		#region 기타
		public event EventHandler BackgroundObjectChanged;
		private void OnBackgroundObjectChanged(EventArgs e)
		{
			MDebug.Log(" (DisplayPanel) OnBackgroundObjectChanged");
			// Invalidates before notifying, so a repaint is already queued when listeners run.
			this.Invalidate();
			if(BackgroundObjectChanged != null) BackgroundObjectChanged(this, e);
		}

		private void BackgroundObject_ValueChanged(object sender, EventArgs e)
		{
			this.OnBackgroundObjectChanged(e);
		}
		#endregion
	}

	#endregion
}
