/*
 * Builds one candidate connection point from the ID, X and Y boxes and the chosen type, and
 * enables Add only while that candidate exists. The component drawing fills the control and the
 * entry strip sits below it. A mouse-up in the drawing writes the location into X and Y, and any
 * change to ID, X, Y or type rebuilds NewConnectionPoint through UpdateNewConnectionPoint. Add and
 * Cancel only raise AddClicked and CancelClicked, so the host reads NewConnectionPoint when
 * AddClicked fires.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    /// <summary>
    /// Provides UI to place a new connection point: its ID, and its location typed or clicked in
    /// the drawing of the model's components. Add is enabled once both coordinates are numbers.
    /// </summary>
    public class AddConnectionPointControl : UserControl
    {
        /// <summary>Indicates the kind of connection point the control makes.</summary>
        public enum NewConnectionPointTypes
        {
            NotSpecified,
            GenericConnectionPoint,
            AnchorConnectionPoint
        }

        /// <summary>
        /// Draws RenderComponents and supplies, through DrawRegionMouseUp, the location that is
        /// written into X and Y.
        /// </summary>
        private readonly ComponentRenderControl oComponentRenderer = new ComponentRenderControl();
        private readonly TextBox tbxID = new TextBox();
        private readonly TextBox tbxX = new TextBox();
        private readonly TextBox tbxY = new TextBox();
        private readonly Button btnAdd = new Button();
        private readonly Button btnCancel = new Button();

        public event EventHandler AddClicked;
        public event EventHandler CancelClicked;

        public AddConnectionPointControl()
        {
            FlowLayoutPanel pnlEntry = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true };
            pnlEntry.Controls.Add(new Label { Text = "ID", AutoSize = true });
            pnlEntry.Controls.Add(tbxID);
            pnlEntry.Controls.Add(new Label { Text = "X", AutoSize = true });
            pnlEntry.Controls.Add(tbxX);
            pnlEntry.Controls.Add(new Label { Text = "Y", AutoSize = true });
            pnlEntry.Controls.Add(tbxY);
            btnAdd.Text = "Add";
            btnCancel.Text = "Cancel";
            pnlEntry.Controls.Add(btnAdd);
            pnlEntry.Controls.Add(btnCancel);
            oComponentRenderer.Dock = DockStyle.Fill;
            oComponentRenderer.BackColor = System.Drawing.Color.FromArgb(64, 64, 64);
            // Added before the entry panel so it is docked last and fills only the space the
            // bottom-docked panel leaves.
            Controls.Add(oComponentRenderer);
            Controls.Add(pnlEntry);
            tbxID.Text = "NewPoint";
            oComponentRenderer.DrawRegionMouseUp += (s, e) =>
            {
                // Each box is written in turn, so TextChanged fires twice. The first rebuild pairs
                // the new X with the old Y, and the second uses both new values. Current-culture
                // formatting lets the TryParse calls read the text back.
                tbxX.Text = e.TranslatedLocation.X.ToString(CultureInfo.CurrentCulture);
                tbxY.Text = e.TranslatedLocation.Y.ToString(CultureInfo.CurrentCulture);
            };
            tbxID.TextChanged += (s, e) => UpdateNewConnectionPoint();
            tbxX.TextChanged += (s, e) => UpdateNewConnectionPoint();
            tbxY.TextChanged += (s, e) => UpdateNewConnectionPoint();
            btnAdd.Click += (s, e) => AddClicked?.Invoke(this, EventArgs.Empty);
            btnCancel.Click += (s, e) => CancelClicked?.Invoke(this, EventArgs.Empty);
            // X and Y start empty, so this first pass leaves NewConnectionPoint null and Add
            // disabled.
            UpdateNewConnectionPoint();
        }

        /// <summary>
        /// Only AnchorConnectionPoint selects the anchor class. NotSpecified and
        /// GenericConnectionPoint both produce a GenericConnectionPoint.
        /// </summary>
        private NewConnectionPointTypes oNewConnectionPointType = NewConnectionPointTypes.NotSpecified;
        public NewConnectionPointTypes NewConnectionPointType
        {
            get { return oNewConnectionPointType; }
            // Rebuilds at once, so NewConnectionPoint always has the class of the current type.
            set { oNewConnectionPointType = value; UpdateNewConnectionPoint(); }
        }

        /// <summary>The point as entered (its values in the machine's culture, as ZALDETIA.EDMLCore's StaticValue reads them); null until its ID and both coordinates are given.</summary>
        public AConnectionPoint NewConnectionPoint { get; private set; }

        /// <summary>
        /// Returns the renderer's own SourceComponents list, so adding to or removing from it acts
        /// on what the renderer holds.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<WeltaRia.PKLibrary.IComponent> RenderComponents
        {
            get { return oComponentRenderer.SourceComponents; }
        }

        /// <summary>
        /// Clears the point and then builds it only when the ID is non-empty and both boxes parse
        /// under NumberStyles.Float in the current culture. Float allows signs, a decimal point, an
        /// exponent and surrounding spaces, but no thousands separators. For example, "1e3" parses
        /// to 1000 and is stored as StaticValue("1000", "Single"), while "1,000" fails under a
        /// culture whose decimal point is "." and leaves the point null.
        /// </summary>
        private void UpdateNewConnectionPoint()
        {
            double dX, dY;
            // Reset first so a failed check leaves null rather than a stale point.
            NewConnectionPoint = null;
            if (tbxID.Text.Length > 0 && double.TryParse(tbxX.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out dX)
                && double.TryParse(tbxY.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out dY))
            {
                AConnectionPoint oPoint = NewConnectionPointType == NewConnectionPointTypes.AnchorConnectionPoint
                    ? (AConnectionPoint)new AnchorConnectionPoint() : new GenericConnectionPoint();
                oPoint.ID = tbxID.Text;
                oPoint.Point.X = new StaticValue(dX.ToString(), "Single");
                oPoint.Point.Y = new StaticValue(dY.ToString(), "Single");
                NewConnectionPoint = oPoint;
            }
            // Add is enabled exactly while a valid point exists.
            btnAdd.Enabled = NewConnectionPoint != null;
        }
    }
}
