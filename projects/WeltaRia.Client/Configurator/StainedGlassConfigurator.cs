using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using WeltaRia;
using WeltaRia.CommonPLLogic;
using WeltaRia.Data;

namespace ZALDETIA.DEC
{
    /// <summary>Asks the configurator to show the BOM of a window with the given stained glass.</summary>
    public delegate void ShowStainedGlassBOMHandler(StainedGlass SG, Guid WindowID);

    /// <summary>Asks the configurator for a new shape (its primes, window type and unit type) for the stained glass.</summary>
    public delegate void ChooseNewShapeForSGHandler(ref ArrayList Primes, ref Guid WindowID, ref WindowTypes WindowType, ref SGUnitTypeOption UnitType, Guid lineItemMasterID);

    /// <summary>Asks the configurator for a data access of its own (remote or not, versioned or not).</summary>
    public delegate WeltaRia.Data.IDataAccess RequestNewDataAccessHandler(bool Remote, bool Nonversioned);

    /// <summary>Hands back a data access that RequestNewDataAccess gave.</summary>
    public delegate void ReleaseDataAccessHandler(WeltaRia.Data.IDataAccess ReleasedDA);

    /// <summary>
    /// The stained glass editor of one window (plainest working form): it shows the design's name, unit type
    /// and status, lets the user name the design, choose a new shape (the configurator's ChooseNewShape) and
    /// view the BOM (ShowBOM); OK keeps the stained glass (a new one when the window had none), Cancel drops the edit.
    /// </summary>
    public class StainedGlassConfigurator : Form
    {
        private readonly Guid windowID;
        private readonly Guid lineItemMasterID;
        private readonly TextBox designName = new TextBox { Width = 260 };
        private readonly Label unitType = new Label { AutoSize = true };

        public event ShowStainedGlassBOMHandler ShowBOM;
        public event ChooseNewShapeForSGHandler ChooseNewShape;
        public event RequestNewDataAccessHandler RequestNewDataAccess;
        public event ReleaseDataAccessHandler ReleaseDataAccess;

        public StainedGlassConfigurator(Guid windowID, IAppDataAccess dataAccess, object owner, Icon formIcon, Guid lineItemMasterID)
        {
            this.windowID = windowID;
            this.lineItemMasterID = lineItemMasterID;
            Text = "Stained Glass";
            Width = 420;
            Height = 200;
            if (formIcon != null)
            {
                Icon = formIcon;
            }

            var rows = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            rows.Controls.Add(designName);
            rows.Controls.Add(unitType);
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            ok.Click += (s, e) => Accept();
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var shape = new Button { Text = "Shape..." };
            shape.Click += (s, e) => ChooseShape();
            var bom = new Button { Text = "BOM" };
            bom.Click += (s, e) => ShowBOM?.Invoke(CurrentStainedGlass(), this.windowID);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.AddRange(new Control[] { cancel, ok, bom, shape });
            Controls.Add(rows);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            Shown += (s, e) => ShowStainedGlass();
        }

        /// <summary>The stained glass being edited.</summary>
        public StainedGlass StainedGlassObj { get; set; }

        /// <summary>The primes of the last shape chosen.</summary>
        public ArrayList Primes { get; private set; } = new ArrayList();

        private StainedGlass CurrentStainedGlass()
        {
            if (StainedGlassObj == null)
            {
                StainedGlassObj = new StainedGlass();
            }
            StainedGlassObj.DesignName = designName.Text;
            return StainedGlassObj;
        }

        private void ShowStainedGlass()
        {
            designName.Text = StainedGlassObj?.DesignName ?? string.Empty;
            unitType.Text = StainedGlassObj == null ? string.Empty : StainedGlassObj.UnitType + " (" + StainedGlassObj.Status + ")";
        }

        private void ChooseShape()
        {
            if (ChooseNewShape == null)
                return;
            ArrayList primes = Primes;
            Guid id = windowID;
            WindowTypes windowType = default(WindowTypes);
            SGUnitTypeOption option = default(SGUnitTypeOption);
            ChooseNewShape(ref primes, ref id, ref windowType, ref option, lineItemMasterID);
            Primes = primes ?? new ArrayList();
        }

        private void Accept()
        {
            CurrentStainedGlass();
        }
    }

    /// <summary>
    /// Chooses the unit type of a stained glass shape (plainest working form): the available unit types in a
    /// list; OK keeps the one chosen. The prime containers are the shape's primes, none until a shape is drawn.
    /// </summary>
    public class SGConfigureShape : Form
    {
        private readonly ListBox unitTypes = new ListBox { Dock = DockStyle.Fill };

        public SGConfigureShape(ref AWindowGroup windowGroup, IAppDataAccess dataAccess, ParadigmPlusAppConfig appConfig)
        {
            Text = "Stained Glass Shape";
            Width = 320;
            Height = 300;
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            ok.Click += (s, e) => { if (unitTypes.SelectedItem != null) SelectedUnitType = (SGUnitTypeOption)unitTypes.SelectedItem; };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.Add(unitTypes);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            Shown += (s, e) =>
            {
                unitTypes.Items.Clear();
                foreach (SGUnitTypeOption option in AvailableUnitTypes)
                    unitTypes.Items.Add(option);
            };
        }

        /// <summary>The unit types the PK library offers for the group.</summary>
        public List<SGUnitTypeOption> AvailableUnitTypes { get; set; } = new List<SGUnitTypeOption>();

        public SGUnitTypeOption SelectedUnitType { get; set; }

        public ArrayList alPrimeContainers { get; set; } = new ArrayList();
    }
}
