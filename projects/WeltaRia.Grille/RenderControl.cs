// Plain stand-in for the drawing control that renders a window group's prime containers (a renderer,
// not rebuilt here): it keeps the settings and the drawing it is given, and redraws by invalidating.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.Controls.RenderControl
{
    /// <summary>
    /// A WinForms user control that stores its drawing settings as plain auto-properties; no code
    /// here reads them or paints, so setting one does not by itself change what is drawn.
    /// </summary>
    public class RenderControl : UserControl
    {
        public bool AllowRotation { get; set; }
        public bool BlackOnWhite { get; set; }
        public float CloseTolerance { get; set; }
        public bool CopyPrimeContainers { get; set; }
        public bool DisableHotSelect { get; set; }
        public string DragDropTempFileName { get; set; }
        public bool EnableDragDrop { get; set; }
        public bool ExportDimensionLine { get; set; }
        public bool ExportDXFLayerInfo { get; set; }
        public bool ExportPolylineAsLineArcs { get; set; }
        public bool HideDimensions { get; set; }
        public bool HideTextPrimes { get; set; }
        public Color HotColor { get; set; }
        public bool HotLayerSelectable { get; set; }
        public bool MultiSelect { get; set; }
        /// <summary>
        /// A byte, so the opacity ranges from 0 to 255.
        /// </summary>
        public byte NotHotOpacity { get; set; }
        public float OffsetX { get; set; }
        public float OffsetY { get; set; }
        public bool PCasLayer { get; set; }
        /// <summary>
        /// An untyped ArrayList of the containers to draw, null until assigned since nothing
        /// initializes it.
        /// </summary>
        public ArrayList PrimeContainers { get; set; }
        public bool RemoveLeadingSpace { get; set; }
        public Guid SelectedImageID { get; set; }
        public bool ShowCursorPosition { get; set; }
        public bool UseVectorDrawLib { get; set; }
        public bool WireOnly { get; set; }
        public bool ZeroStartPoint { get; set; }
        /// <summary>
        /// Zoom and both offsets are zero until set.
        /// </summary>
        public float Zoom { get; set; }

        public void Redraw()
        {
            // Invalidate only marks the control for repainting; painting happens later through the
            // message loop, not inside this call.
            Invalidate();
        }
    }
}
