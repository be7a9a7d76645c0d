// Stand-in: the EDML designer's molecule renderer, which no given file holds. A renderer is not
// rebuilt: this plain control lays out and draws the atoms, electrons and labels it is given by
// their own geometry, keeps the selection its caller reads (a click selects the element under the
// cursor, Ctrl adds to it) and shows the caller's menu options on a right click.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.EDMLDesigner.Controls.MoleculeControls.Elements;

namespace ZALDETIA.EDMLDesigner.Controls.MoleculeControls
{
    /// <summary>
    /// Atoms are the roots; each electron may lead to a label or a further atom, and lookup, hit
    /// testing and painting all walk that tree through GetAllElements. The selection is one list of
    /// every selected element plus a list for each kind, which AddToSelection keeps together.
    /// </summary>
    public class MoleculeRenderControl : UserControl
    {
        public delegate void SelectionChangedHandler(object sender, EventArgs e);
        public event SelectionChangedHandler SelectionChanged;

        /// <summary>How the selected element's value is entered: not at all, or as free text.</summary>
        public enum ValueEntryMethods
        {
            None,
            FreeEntry
        }

        /// <summary>What the selection holds.</summary>
        public class SelectionDetails
        {
            public bool IsAtomSelected { get; set; }
            public bool IsLabelSelected { get; set; }
            public bool MultipleElementsSelected { get; set; }
        }

        public MoleculeRenderControl()
        {
            DoubleBuffered = true;
            // Any change to the atom list lays every atom out again and repaints.
            Atoms.ListChanged += (s, e) => { LayoutAtoms(); Invalidate(); };
        }

        public ValueEntryMethods ValueEntryMethod { get; set; }
        /// <summary>
        /// Scales painting and hit testing together: at 2, everything is drawn twice as large and
        /// click coordinates are halved before testing.
        /// </summary>
        public float ZoomFactor { get; set; } = 1f;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<AtomMoleculeElement> Atoms { get; } = new BindingList<AtomMoleculeElement>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<APhysicalMoleculeElement> SelectedElements { get; } = new List<APhysicalMoleculeElement>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<AtomMoleculeElement> SelectedAtoms { get; } = new List<AtomMoleculeElement>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<ElectronMoleculeElement> SelectedElectrons { get; } = new List<ElectronMoleculeElement>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<LabelElement> SelectedLables { get; } = new List<LabelElement>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<ToolStripItem> MenuOptions { get; } = new List<ToolStripItem>();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<object> AvailableDropDownValues { get; } = new List<object>();

        public SelectionDetails GetSelectionDetails()
        {
            // Builds a new summary from the selection lists on each call.
            return new SelectionDetails
            {
                IsAtomSelected = SelectedAtoms.Count > 0,
                IsLabelSelected = SelectedLables.Count > 0,
                MultipleElementsSelected = SelectedElements.Count > 1
            };
        }

        /// <summary>Adds the element of the ID to the selection.</summary>
        public void SelectElement(Guid ID)
        {
            // Takes the first element with that ID in walk order; an unknown ID changes nothing
            // and raises no SelectionChanged.
            APhysicalMoleculeElement oElement = GetAllElements().FirstOrDefault(o => o.ID == ID);
            if (oElement != null)
                AddToSelection(oElement);
        }

        /// <summary>Every atom with its electrons, and what hangs from them, depth first.</summary>
        private IEnumerable<APhysicalMoleculeElement> GetAllElements()
        {
            // Seeded with the atoms reversed, the stack pops them in list order, and a bonded atom
            // is pushed and popped right after the current atom. Example: for atoms A and B, with
            // an electron of A bonded to C, the order is A, A's electrons, C, then B.
            Stack<AtomMoleculeElement> oAtoms = new Stack<AtomMoleculeElement>(Atoms.Reverse());
            while (oAtoms.Count > 0)
            {
                AtomMoleculeElement oAtom = oAtoms.Pop();
                yield return oAtom;
                foreach (ElectronMoleculeElement oElectron in oAtom.Electrons)
                {
                    yield return oElectron;
                    if (oElectron.BondedLabel != null)
                        yield return oElectron.BondedLabel;
                    if (oElectron.BondedAtom != null)
                        oAtoms.Push(oElectron.BondedAtom);
                }
            }
        }

        private void AddToSelection(APhysicalMoleculeElement Element)
        {
            // Duplicates are skipped, so Ctrl-clicking an element that is already selected leaves
            // it in the lists once.
            if (SelectedElements.Contains(Element))
                return;
            SelectedElements.Add(Element);
            // Besides the shared list, the element also goes into the list for its kind, chosen by
            // the three independent type checks.
            if (Element is AtomMoleculeElement) SelectedAtoms.Add((AtomMoleculeElement)Element);
            if (Element is ElectronMoleculeElement) SelectedElectrons.Add((ElectronMoleculeElement)Element);
            if (Element is LabelElement) SelectedLables.Add((LabelElement)Element);
        }

        private void LayoutAtoms()
        {
            // Atoms sit in a row from left to right. Each Location is one diameter right of its
            // slot's start and one diameter down, and the next slot starts after this atom's
            // overall width. Example: an atom of diameter 20 with bounds 60 wide sits at (20, 20),
            // and the next slot starts at x = 60.
            float fX = 0;
            foreach (AtomMoleculeElement oAtom in Atoms)
            {
                oAtom.Location = new PointF(fX + oAtom.Diameter, oAtom.Diameter);
                // Runs before the width is measured, so the slot width uses the atom's elements as
                // just positioned.
                oAtom.AutoPositionElements(0f, (float)(2 * Math.PI));
                fX += oAtom.GetOverallBounds().Width;
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Dividing by the zoom maps the click into the unscaled geometry that OnPaint draws
            // under its scale transform.
            PointF oLocation = new PointF(e.X / ZoomFactor, e.Y / ZoomFactor);
            // Walk order is also paint order, so LastOrDefault picks the element drawn on top
            // among those under the cursor.
            APhysicalMoleculeElement oHit = GetAllElements().LastOrDefault(o => o.IsPointInElement(oLocation));
            if (e.Button == MouseButtons.Left)
            {
                // Without Ctrl the click replaces the selection, so a click on empty space clears
                // it; with Ctrl the hit is added.
                if ((ModifierKeys & Keys.Control) != Keys.Control)
                {
                    SelectedElements.Clear();
                    SelectedAtoms.Clear();
                    SelectedElectrons.Clear();
                    SelectedLables.Clear();
                }
                if (oHit != null)
                    AddToSelection(oHit);
                Invalidate();
                // Raised on every left click, whether or not the selection changed.
                SelectionChanged?.Invoke(this, EventArgs.Empty);
            }
            else if (e.Button == MouseButtons.Right && MenuOptions.Count > 0)
            {
                // A new menu is built for each right click from the caller's items; nothing is
                // shown when MenuOptions is empty.
                ContextMenuStrip oMenu = new ContextMenuStrip();
                oMenu.Items.AddRange(MenuOptions.ToArray());
                oMenu.Show(this, e.Location);
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // From here on, all drawing uses unzoomed element coordinates.
            e.Graphics.ScaleTransform(ZoomFactor, ZoomFactor);
            foreach (APhysicalMoleculeElement oElement in GetAllElements())
            {
                RectangleF oBounds = oElement.GetBounds();
                // Selected ellipses are outlined in yellow and the rest in white; labels are drawn
                // as white text at their bounds' top-left corner.
                Pen oPen = SelectedElements.Contains(oElement) ? Pens.Yellow : Pens.White;
                if (oElement is LabelElement)
                    e.Graphics.DrawString(((LabelElement)oElement).Text, Font, Brushes.White, oBounds.Location);
                else
                    e.Graphics.DrawEllipse(oPen, oBounds.X, oBounds.Y, oBounds.Width, oBounds.Height);
            }
        }
    }
}
