/*
 * Dialogs for the designer's model editing, all built on one base form that centres itself on its
 * parent and, when asked, docks an OK/Cancel row at its bottom. Each subclass passes its body to
 * AddContent, which fills the room the docked panels leave. Each subclass also exposes its hosted
 * control's lists and results as properties that are filled before ShowDialog and read once it
 * returns. The two add dialogs leave out the base buttons and close on their control's own Add and
 * Cancel events. EditPropertiesForm hands the details form a deep clone and puts it back only on
 * OK. The model connection form writes its four choices into its source detail when OK is clicked.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLDesigner.Controls.TritaryElementControls;

// The model controls' dialogs, which no given file holds, in their plainest form: each hosts the
// control that does its work, or lists its choices, with OK and Cancel.
namespace ZALDETIA.EDMLDesigner.Controls.Forms
{
    /// <summary>A dialog with OK and Cancel at its bottom.</summary>
    public class DesignerDialog : Form
    {
        /// <summary>
        /// Every dialog creates both buttons, but they are shown only when the constructor is asked
        /// for them; subclasses may still enable, disable or hook OK.
        /// </summary>
        protected readonly Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
        protected readonly Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };

        /// <summary>
        /// With WithButtons false the bottom row is left out, so content that brings its own
        /// Add/Cancel must set DialogResult itself.
        /// </summary>
        protected DesignerDialog(string Title, bool WithButtons)
        {
            Text = Title;
            StartPosition = FormStartPosition.CenterParent;
            Width = 640;
            Height = 480;
            if (WithButtons)
            {
                FlowLayoutPanel pnlButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, AutoSize = true, FlowDirection = FlowDirection.RightToLeft };
                // The panel flows right to left, so Cancel, added first, sits at the far right
                // with OK to its left.
                pnlButtons.Controls.Add(btnCancel);
                pnlButtons.Controls.Add(btnOK);
                Controls.Add(pnlButtons);
                // Enter presses OK and Escape presses Cancel; each button's DialogResult closes
                // the modal form with that result without any Click code.
                AcceptButton = btnOK;
                CancelButton = btnCancel;
            }
        }

        /// <summary>Adds the dialog's content, filling the room above the buttons.</summary>
        protected void AddContent(Control Content)
        {
            Content.Dock = DockStyle.Fill;
            Controls.Add(Content);
            // WinForms docks controls from the back of the z-order forward, so bringing the
            // content to the front lets every panel docked earlier claim its edge before Fill
            // takes what remains.
            Content.BringToFront();
        }
    }

    /// <summary>Draws a new component through AddComponentControl; OK with its Add.</summary>
    public class AddComponentForm : DesignerDialog
    {
        private readonly AddComponentControl oAddControl = new AddComponentControl();

        public AddComponentForm() : base("Add Component", false)
        {
            AddContent(oAddControl);
            // Setting DialogResult on a modal form closes it, so the control's own Add and Cancel
            // end the dialog with the matching result.
            oAddControl.AddClicked += (s, e) => { DialogResult = DialogResult.OK; };
            oAddControl.CancelClicked += (s, e) => { DialogResult = DialogResult.Cancel; };
        }

        public AddComponentControl.NewComponentTypes NewComponentType
        {
            get { return oAddControl.NewComponentType; }
            set { oAddControl.NewComponentType = value; }
        }

        /// <summary>
        /// Returns the hosted control's list itself; this form keeps no copy of its own.
        /// </summary>
        public BindingList<WeltaRia.PKLibrary.IComponent> RenderComponents
        {
            get { return oAddControl.RenderComponents; }
        }

        public AComponent NewComponent
        {
            get { return oAddControl.NewComponent; }
        }
    }

    /// <summary>Places a new connection point through AddConnectionPointControl; OK with its Add.</summary>
    public class AddConnectionPointForm : DesignerDialog
    {
        private readonly AddConnectionPointControl oAddControl = new AddConnectionPointControl();

        public AddConnectionPointForm() : base("Add Connection Point", false)
        {
            AddContent(oAddControl);
            // Same pattern as the component dialog: the control's Add and Cancel close the form
            // with OK or Cancel.
            oAddControl.AddClicked += (s, e) => { DialogResult = DialogResult.OK; };
            oAddControl.CancelClicked += (s, e) => { DialogResult = DialogResult.Cancel; };
        }

        public AddConnectionPointControl.NewConnectionPointTypes NewConnectionPointType
        {
            get { return oAddControl.NewConnectionPointType; }
            set { oAddControl.NewConnectionPointType = value; }
        }

        public BindingList<WeltaRia.PKLibrary.IComponent> RenderComponents
        {
            get { return oAddControl.RenderComponents; }
        }

        public AConnectionPoint NewConnectionPoint
        {
            get { return oAddControl.NewConnectionPoint; }
        }
    }

    /// <summary>
    /// Edits elements (properties, connection points) in the molecule view. Each pair holds the
    /// original element and the one edited; when the view changes an element's type, the pair
    /// takes the new element.
    /// </summary>
    public class AdvancedGraphicalEditPropertyDetailsForm : DesignerDialog
    {
        private readonly EDMLMoleculeRenderControl oMoleculeControl = new EDMLMoleculeRenderControl();

        public AdvancedGraphicalEditPropertyDetailsForm() : base("Edit Details", true)
        {
            // Enter applies the field it is typed in (ZALDETIA.EDMLDesigner.Controls's EntryFieldControl), so it presses no OK here.
            AcceptButton = null;
            AddContent(oMoleculeControl);
            // The view may replace an element object when its type changes; the handler repoints
            // SourceProperties at the new one, so what is read afterwards is the live element.
            oMoleculeControl.ElementTypeChanged += oMoleculeControl_ElementTypeChanged;
            // Elements reach the control at Load, so SourceProperties must be filled before
            // ShowDialog; only each pair's Value goes to the view, and the Key is never shown or
            // changed.
            Load += (s, e) =>
            {
                foreach (KeyValuePair<AEDMLElement, AEDMLElement> p in SourceProperties)
                    oMoleculeControl.SourceElements.Add(p.Value);
            };
        }

        public List<KeyValuePair<AEDMLElement, AEDMLElement>> SourceProperties { get; } = new List<KeyValuePair<AEDMLElement, AEDMLElement>>();

        private void oMoleculeControl_ElementTypeChanged(object sender, EDMLMoleculeRenderControl.ElementTypeChangedEventArgs e)
        {
            // Pairs are matched by reference on Value, and because KeyValuePair is immutable the
            // entry is replaced whole. Example: if pair 0 is (P, C) and the view turns C into D,
            // pair 0 becomes (P, D).
            for (int i = 0; i < SourceProperties.Count; i++)
                if (SourceProperties[i].Value == e.OldElement)
                    SourceProperties[i] = new KeyValuePair<AEDMLElement, AEDMLElement>(SourceProperties[i].Key, e.NewElement);
        }
    }

    /// <summary>A model's properties listed in order: one edited in the details form, or moved up or down.</summary>
    public class EditPropertiesForm : DesignerDialog
    {
        private readonly ListBox lbProperties = new ListBox { DisplayMember = "ID", IntegralHeight = false };

        public EditPropertiesForm() : base("Edit Properties", true)
        {
            // Docked right and added before AddContent, so the list box, brought to the front,
            // fills the space this column and the bottom buttons leave.
            FlowLayoutPanel pnlEdit = new FlowLayoutPanel { Dock = DockStyle.Right, FlowDirection = FlowDirection.TopDown, AutoSize = true };
            Button btnEdit = new Button { Text = "Edit..." };
            Button btnUp = new Button { Text = "Up" };
            Button btnDown = new Button { Text = "Down" };
            pnlEdit.Controls.AddRange(new Control[] { btnEdit, btnUp, btnDown });
            Controls.Add(pnlEdit);
            AddContent(lbProperties);
            // Binding to the BindingList makes the list box follow the replacements and moves
            // below without being reloaded.
            lbProperties.DataSource = Properties;
            btnEdit.Click += (s, e) => EditSelected();
            btnUp.Click += (s, e) => MoveSelected(-1);
            btnDown.Click += (s, e) => MoveSelected(1);
        }

        public BindingList<AProperty> Properties { get; } = new BindingList<AProperty>();

        private void EditSelected()
        {
            int iIndex = lbProperties.SelectedIndex;
            // SelectedIndex is -1 when nothing is selected, so there is nothing to edit.
            if (iIndex < 0)
                return;
            using (AdvancedGraphicalEditPropertyDetailsForm f = new AdvancedGraphicalEditPropertyDetailsForm())
            {
                // The details form gets the property paired with its deep clone, so edits touch
                // only the clone; on Cancel the clone is dropped and the list stays as it was.
                f.SourceProperties.Add(new KeyValuePair<AEDMLElement, AEDMLElement>(Properties[iIndex], (AEDMLElement)Properties[iIndex].DeepClone()));
                if (f.ShowDialog(this) == DialogResult.OK)
                    Properties[iIndex] = (AProperty)f.SourceProperties[0].Value;
            }
        }

        private void MoveSelected(int Offset)
        {
            int iIndex = lbProperties.SelectedIndex;
            int iNewIndex = iIndex + Offset;
            // Example: with 3 properties and index 2 selected, Down gives 3, past the end, so
            // nothing moves; Up from index 0 gives -1 and is ignored too.
            if (iIndex < 0 || iNewIndex < 0 || iNewIndex >= Properties.Count)
                return;
            AProperty oProperty = Properties[iIndex];
            // Removing first shifts the neighbour into the old slot, so inserting at the target
            // index lands past it. Example: moving index 1 down removes it, the old item 2 moves
            // to 1, and inserting at 2 puts the property after it.
            Properties.RemoveAt(iIndex);
            Properties.Insert(iNewIndex, oProperty);
            // Reselecting the moved item lets repeated Up or Down clicks keep moving the same
            // property.
            lbProperties.SelectedIndex = iNewIndex;
        }
    }

    /// <summary>
    /// A connection between two children of a complex model: each child chosen from its options
    /// and one of its model's connection points. OK is enabled once all four are chosen.
    /// </summary>
    public class EditModelToModelDetailForm : DesignerDialog
    {
        private readonly ComboBox cbxModelA = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "ChildID" };
        private readonly ComboBox cbxPointA = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "ID" };
        private readonly ComboBox cbxModelB = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "ChildID" };
        private readonly ComboBox cbxPointB = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "ID" };
        private ModelToModelDetail oSourceModelDetail;

        public EditModelToModelDetailForm() : base("Edit Model Connection", true)
        {
            // With two columns, each label pairs with the combo box after it, giving four
            // label/box rows.
            TableLayoutPanel pnlFields = new TableLayoutPanel { ColumnCount = 2 };
            pnlFields.Controls.AddRange(new Control[] {
                new Label { Text = "Model A", AutoSize = true }, cbxModelA, new Label { Text = "Connection point A", AutoSize = true }, cbxPointA,
                new Label { Text = "Model B", AutoSize = true }, cbxModelB, new Label { Text = "Connection point B", AutoSize = true }, cbxPointB });
            AddContent(pnlFields);
            // Picking a model refills its point list from that child's model and reselects the
            // source detail's current point by ID, if it has one.
            cbxModelA.SelectedIndexChanged += (s, e) => FillPoints(cbxModelA, cbxPointA, SourceModelDetail == null ? null : SourceModelDetail.ModelAConnectionPoint);
            cbxModelB.SelectedIndexChanged += (s, e) => FillPoints(cbxModelB, cbxPointB, SourceModelDetail == null ? null : SourceModelDetail.ModelBConnectionPoint);
            // Added after the FillPoints handlers, so on a model change OK is recomputed once the
            // point list has been refilled; OK needs a selected point on both sides.
            foreach (ComboBox c in new[] { cbxModelA, cbxPointA, cbxModelB, cbxPointB })
                c.SelectedIndexChanged += (s, e) => btnOK.Enabled = cbxPointA.SelectedItem != null && cbxPointB.SelectedItem != null;
            // Options are read only at Load, so the option lists and SourceModelDetail must be set
            // before ShowDialog.
            Load += (s, e) =>
            {
                cbxModelA.Items.AddRange(ModelAOptions.Cast<object>().ToArray());
                cbxModelB.Items.AddRange(ModelBOptions.Cast<object>().ToArray());
                if (SourceModelDetail != null)
                {
                    // Setting SelectedIndex fires the handler that fills the point box and
                    // reselects the saved point; an IndexOfChild result of -1 leaves no model
                    // chosen.
                    cbxModelA.SelectedIndex = IndexOfChild(ModelAOptions, SourceModelDetail.ModelA);
                    cbxModelB.SelectedIndex = IndexOfChild(ModelBOptions, SourceModelDetail.ModelB);
                }
                // Recomputed here because the selections above may leave a point box empty; a
                // detail with no models chosen starts with OK disabled.
                btnOK.Enabled = cbxPointA.SelectedItem != null && cbxPointB.SelectedItem != null;
            };
            // Writes the four choices straight into the source detail when OK is clicked; Cancel
            // never touches it.
            btnOK.Click += (s, e) =>
            {
                SourceModelDetail.ModelA = (ComplexModelChildModelDetail)cbxModelA.SelectedItem;
                SourceModelDetail.ModelAConnectionPoint = (AConnectionPoint)cbxPointA.SelectedItem;
                SourceModelDetail.ModelB = (ComplexModelChildModelDetail)cbxModelB.SelectedItem;
                SourceModelDetail.ModelBConnectionPoint = (AConnectionPoint)cbxPointB.SelectedItem;
            };
        }

        public List<ComplexModelChildModelDetail> ModelAOptions { get; } = new List<ComplexModelChildModelDetail>();
        public List<ComplexModelChildModelDetail> ModelBOptions { get; } = new List<ComplexModelChildModelDetail>();

        public ModelToModelDetail SourceModelDetail
        {
            get { return oSourceModelDetail; }
            set { oSourceModelDetail = value; }
        }

        /// <summary>The option that is the detail's child, or has its child ID (the detail may be a copy).</summary>
        private static int IndexOfChild(List<ComplexModelChildModelDetail> Options, ComplexModelChildModelDetail Child)
        {
            // Matches by reference or by ChildID; when several options share an ID, FindIndex
            // returns the first, and a null child gives -1.
            return Child == null ? -1 : Options.FindIndex(o => o == Child || o.ChildID == Child.ChildID);
        }

        private static void FillPoints(ComboBox Model, ComboBox Points, AConnectionPoint Current)
        {
            // Clearing first means a child with no model, or a model with no points, leaves the
            // point box empty.
            Points.Items.Clear();
            ComplexModelChildModelDetail oChild = (ComplexModelChildModelDetail)Model.SelectedItem;
            if (oChild != null && oChild.Model != null)
            {
                Points.Items.AddRange(oChild.Model.ConnectionPoints.Cast<object>().ToArray());
                if (Current != null)
                    Points.SelectedIndex = oChild.Model.ConnectionPoints.FindIndex(p => p.ID == Current.ID);
            }
        }
    }

    /// <summary>A child of a complex model edited through ComplexModelChildModelDetailEditControl.</summary>
    public class EditComplexModelChildModelDetailForm : DesignerDialog
    {
        private readonly ComplexModelChildModelDetailEditControl oEditControl = new ComplexModelChildModelDetailEditControl();

        public EditComplexModelChildModelDetailForm() : base("Edit Child Model", true)
        {
            // Only the OK/Cancel row is added here; the model list and detail pass straight
            // through to the hosted control.
            AddContent(oEditControl);
        }

        public BindingList<AModel> ModelOptions
        {
            get { return oEditControl.ModelOptions; }
        }

        public ComplexModelChildModelDetail SourceModelDetail
        {
            get { return oEditControl.SourceModelDetail; }
            set { oEditControl.SourceModelDetail = value; }
        }
    }

    /// <summary>Models chosen from a list.</summary>
    public class SelectModelForm : DesignerDialog
    {
        private readonly ModelItemListControl oModelList = new ModelItemListControl();

        public SelectModelForm() : base("Select Model", true)
        {
            AddContent(oModelList);
        }

        public bool AllowMultiSelect
        {
            get { return oModelList.AllowMultiSelect; }
            set { oModelList.AllowMultiSelect = value; }
        }

        public BindingList<AModel> SourceItems
        {
            get { return oModelList.SourceItems; }
        }

        public AModel[] GetSelectedItems()
        {
            return oModelList.GetSelectedItems();
        }
    }

    /// <summary>A long message (a compile's errors) in a scrolling, read-only box.</summary>
    public class ScrollableMessageBoxForm : DesignerDialog
    {
        /// <summary>
        /// The constructor is private, so the form is made only through Show. Instead of the base
        /// row it has one OK button docked at the bottom, added before the text box so the text
        /// fills the rest.
        /// </summary>
        private ScrollableMessageBoxForm(string Caption, string Message) : base(Caption, false)
        {
            TextBox tbxMessage = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Text = Message };
            Button btnClose = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(btnClose);
            AddContent(tbxMessage);
            AcceptButton = btnClose;
        }

        public static DialogResult Show(string Caption, string Message)
        {
            // The using block disposes the form once ShowDialog returns; the result, OK or Cancel
            // from the close box, goes back to the caller.
            using (ScrollableMessageBoxForm f = new ScrollableMessageBoxForm(Caption, Message))
                return f.ShowDialog();
        }
    }
}
