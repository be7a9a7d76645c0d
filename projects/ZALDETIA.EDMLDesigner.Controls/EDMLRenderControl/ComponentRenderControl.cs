// Stand-in: the EDML designer's component renderer, which no given file holds. A renderer is not
// rebuilt: this plain control draws each component as the line from its start to its end point
// and each named point as a dot, keeps the selection its callers read and raises the events they
// handle (a click in the drawing, a point dragged, edit and remove from its menu).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WeltaRia.PKLibrary;
using IComponent = WeltaRia.PKLibrary.IComponent;

namespace ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl
{
    /// <summary>
    /// Keeps the selection as lists of component IDs and point keys, which the mouse handlers
    /// rebuild and OnPaint reads to colour selected items yellow. The source lists repaint the
    /// control on change, but the selection lists do not, so direct edits to them show only at the
    /// next repaint.
    /// </summary>
    public class ComponentRenderControl : UserControl
    {
        public delegate void DrawRegionClickedHandler(object sender, DrawRegionLocationEventArgs e);
        public delegate void DrawRegionMouseUpHandler(object sender, DrawRegionLocationEventArgs e);
        public delegate void EditComponentClickedHandler(object sender, EventArgs e);
        public delegate void SelectionChangedHandler(object sender, EventArgs e);

        public event DrawRegionClickedHandler DrawRegionClicked;
        public event DrawRegionMouseUpHandler DrawRegionMouseUp;
        public event EditComponentClickedHandler EditComponentClicked;
        public event EventHandler RemoveComponentClicked;
        public event SelectionChangedHandler SelectionChanged;
        public event EventHandler<PointMovedEventArgs> PointMoved;

        /// <summary>
        /// This hit radius is in screen pixels. OnMouseDown divides it by ZoomFactor, so at zoom 2
        /// a click within 2 drawing units hits.
        /// </summary>
        private const float SelectTolerance = 4f;
        /// <summary>
        /// Holds the key of the point pressed on. It is set in OnMouseDown and cleared in
        /// OnMouseUp, so a drag spans one press and release.
        /// </summary>
        private string sDraggedPointKey;
        /// <summary>
        /// Set only by SelectRenderGroupFromComponent and cleared by ClearAllSelections; clicks in
        /// the drawing leave it as it was.
        /// </summary>
        private RenderGroup oSelectedRenderGroup;

        public ComponentRenderControl()
        {
            DoubleBuffered = true;
            ContextMenuStrip = new ContextMenuStrip();
            ContextMenuStrip.Items.Add("Edit", null, (s, e) => EditComponentClicked?.Invoke(this, EventArgs.Empty));
            ContextMenuStrip.Items.Add("Remove", null, (s, e) => RemoveComponentClicked?.Invoke(this, EventArgs.Empty));
            // Adding, removing or replacing an item in either source list repaints the control.
            SourceComponents.ListChanged += (s, e) => Invalidate();
            SourcePoints.ListChanged += (s, e) => Invalidate();
        }

        public bool AutoFocus { get; set; }
        public float AutoFocusMargin { get; set; }
        public PointF LastClickedPoint { get; set; }
        public int RedrawInterval { get; set; }
        public bool ShowGuide { get; set; }
        /// <summary>
        /// Starts at 1. Translate and ToScreen divide and multiply by it, so it must not be zero.
        /// </summary>
        public float ZoomFactor { get; set; } = 1f;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<IComponent> SourceComponents { get; } = new BindingList<IComponent>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<KeyValuePair<string, PointF>> SourcePoints { get; } = new BindingList<KeyValuePair<string, PointF>>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<string> SelectedComponentIDs { get; } = new List<string>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<string> SelectedPointKeys { get; } = new List<string>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<PointF> SnapPoints { get; } = new List<PointF>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<IComponent> SnapLines { get; } = new List<IComponent>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public RenderGroupCollection RenderGroups { get; } = new RenderGroupCollection();

        public IComponent[] GetSelectedComponents()
        {
            // Results follow the order of SourceComponents, not the selection order, and IDs with
            // no matching component are dropped.
            return SourceComponents.Where(c => SelectedComponentIDs.Contains(c.ID)).ToArray();
        }

        public KeyValuePair<string, PointF>[] GetSelectedPoints()
        {
            return SourcePoints.Where(p => SelectedPointKeys.Contains(p.Key)).ToArray();
        }

        public void ClearAllSelections()
        {
            SelectedComponentIDs.Clear();
            SelectedPointKeys.Clear();
            oSelectedRenderGroup = null;
            Invalidate();
        }

        /// <summary>Selects the components and points of the render group that holds the component.</summary>
        public void SelectRenderGroupFromComponent(string ComponentID)
        {
            // The first group holding the component wins; with none, the selection ends up empty.
            // SelectionChanged is not raised here.
            oSelectedRenderGroup = RenderGroups.FirstOrDefault(g => g.ContainsComponent(ComponentID));
            SelectedComponentIDs.Clear();
            SelectedPointKeys.Clear();
            if (oSelectedRenderGroup != null)
            {
                SelectedComponentIDs.AddRange(oSelectedRenderGroup.ComponentIDs);
                SelectedPointKeys.AddRange(oSelectedRenderGroup.PointKeys);
            }
            Invalidate();
        }

        public bool IsComponentInSelectedRenderGroup(string ComponentID)
        {
            return oSelectedRenderGroup != null && oSelectedRenderGroup.ContainsComponent(ComponentID);
        }

        public void ResetView()
        {
            ZoomFactor = 1f;
            Invalidate();
        }

        /// <summary>The drawing's coordinates of a point of the control (y up, zoomed, origin at the bottom left).</summary>
        private PointF Translate(Point Location)
        {
            // Example: with Height 400 and ZoomFactor 2, a click at (100, 300) gives (50, 50), and
            // ToScreen maps (50, 50) back to (100, 300).
            return new PointF(Location.X / ZoomFactor, (Height - Location.Y) / ZoomFactor);
        }

        private PointF ToScreen(PointF Location)
        {
            return new PointF(Location.X * ZoomFactor, Height - Location.Y * ZoomFactor);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!Enabled || e.Button != MouseButtons.Left)
                return;
            PointF oLocation = Translate(e.Location);
            LastClickedPoint = oLocation;
            DrawRegionClicked?.Invoke(this, new DrawRegionLocationEventArgs(e.Location, oLocation));

            // Without Ctrl the click replaces the selection; with Ctrl it adds to it.
            bool bAdd = (ModifierKeys & Keys.Control) == Keys.Control;
            if (!bAdd)
            {
                SelectedComponentIDs.Clear();
                SelectedPointKeys.Clear();
            }
            float fTolerance = SelectTolerance / ZoomFactor;
            // Points are tested first, within a square reaching the tolerance on each side; the
            // first hit is selected and becomes the dragged point. Components are tested only when
            // no point was hit.
            foreach (KeyValuePair<string, PointF> p in SourcePoints)
                if (Math.Abs(p.Value.X - oLocation.X) <= fTolerance && Math.Abs(p.Value.Y - oLocation.Y) <= fTolerance)
                {
                    SelectedPointKeys.Add(p.Key);
                    sDraggedPointKey = p.Key;
                    break;
                }
            if (sDraggedPointKey == null)
                foreach (IComponent c in SourceComponents)
                    if (DistanceToLine(oLocation, c.StartPoint.GeneratePointF(), c.EndPoint.GeneratePointF()) <= fTolerance)
                    {
                        SelectedComponentIDs.Add(c.ID);
                        break;
                    }
            Invalidate();
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!Enabled || e.Button != MouseButtons.Left)
                return;
            PointF oLocation = Translate(e.Location);
            // A drag is reported only when the release lands away from the press position in
            // drawing coordinates. The control moves nothing itself, so updating SourcePoints is
            // left to PointMoved handlers.
            if (sDraggedPointKey != null && oLocation != LastClickedPoint)
                PointMoved?.Invoke(this, new PointMovedEventArgs(sDraggedPointKey, oLocation));
            sDraggedPointKey = null;
            DrawRegionMouseUp?.Invoke(this, new DrawRegionLocationEventArgs(e.Location, oLocation));
        }

        private static float DistanceToLine(PointF P, PointF A, PointF B)
        {
            // Measures the distance from P to segment AB: t is P's projection along AB, clamped to
            // 0..1 so the ends act as corners. Example: A(0,0), B(10,0), P(15,3) give t = 150/100
            // = 1.5, clamped to 1, so the nearest point is (10,0) and the distance is sqrt(34),
            // about 5.83. A zero-length segment gives t = 0, which is the distance to A.
            float dx = B.X - A.X, dy = B.Y - A.Y;
            float fLength = dx * dx + dy * dy;
            float t = fLength == 0 ? 0 : Math.Max(0, Math.Min(1, ((P.X - A.X) * dx + (P.Y - A.Y) * dy) / fLength));
            float ex = A.X + t * dx - P.X, ey = A.Y + t * dy - P.Y;
            return (float)Math.Sqrt(ex * ex + ey * ey);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Components are drawn before points, so the dots sit on top of the lines; each pen is
            // disposed after its line.
            foreach (IComponent c in SourceComponents)
                using (Pen oPen = new Pen(SelectedComponentIDs.Contains(c.ID) ? Color.Yellow : Color.White))
                    e.Graphics.DrawLine(oPen, ToScreen(c.StartPoint.GeneratePointF()), ToScreen(c.EndPoint.GeneratePointF()));
            foreach (KeyValuePair<string, PointF> p in SourcePoints)
            {
                PointF oPoint = ToScreen(p.Value);
                // Each dot is 6 pixels wide and centred on the point by the 3-pixel offset,
                // keeping that size at any zoom.
                e.Graphics.FillEllipse(SelectedPointKeys.Contains(p.Key) ? Brushes.Yellow : Brushes.LightBlue, oPoint.X - 3, oPoint.Y - 3, 6, 6);
            }
        }
    }
}
