/*
 * Shows element lists and property grids that mirror BindingLists held by the controls. In
 * ItemListControl, every ListChanged rebuilds the ListBox from Items, and the ListBox's Format
 * event turns each stored element into text with the function a subclass passes to the
 * constructor. The two subclasses supply that function and expose Items under their own names.
 * PropertyListControl keeps a DataGridView in step with SourceProperties and tags each row with
 * its AProperty. While the control writes cells itself, it sets bFilling, so only edits typed by
 * the user raise PropertyValueChanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Property;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    /// <summary>
    /// A list of elements, one line each, bound to its source list; one line or, with
    /// AllowMultiSelect, several selected. The model and model-to-model lists are of this kind.
    /// </summary>
    public class ItemListControl<T> : UserControl where T : class
    {
        protected readonly ListBox lbItems = new ListBox();
        /// <summary>
        /// Used only by the Format handler; the ListBox stores the elements themselves.
        /// </summary>
        private readonly Func<T, string> oText;

        public event EventHandler SelectionChanged;

        protected ItemListControl(Func<T, string> ItemText)
        {
            oText = ItemText;
            lbItems.Dock = DockStyle.Fill;
            lbItems.IntegralHeight = false;
            // The elements stay as the ListBox items, which lets GetSelectedItems cast them back,
            // while oText supplies the shown string. An item that is not a T keeps its default
            // text.
            lbItems.Format += (s, e) => e.Value = e.ListItem is T ? oText((T)e.ListItem) : e.Value;
            lbItems.SelectedIndexChanged += (s, e) => SelectionChanged?.Invoke(this, EventArgs.Empty);
            Controls.Add(lbItems);
            // Subscribed here so that every change to Items, from construction on, refills the
            // ListBox.
            Items.ListChanged += Items_ListChanged;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        protected BindingList<T> Items { get; } = new BindingList<T>();

        public bool AllowMultiSelect
        {
            get { return lbItems.SelectionMode == SelectionMode.MultiExtended; }
            set { lbItems.SelectionMode = value ? SelectionMode.MultiExtended : SelectionMode.One; }
        }

        /// <summary>
        /// SelectedItems follows list order. Gives an empty array when nothing is selected.
        /// </summary>
        public T[] GetSelectedItems()
        {
            return lbItems.SelectedItems.Cast<T>().ToArray();
        }

        public void ClearSelection()
        {
            lbItems.ClearSelected();
        }

        /// <summary>
        /// IndexOf finds the first equal item, so with duplicates only the first is changed. An
        /// item not in the list is ignored.
        /// </summary>
        public void SetSelection(T Item, bool Selected)
        {
            int iIndex = lbItems.Items.IndexOf(Item);
            if (iIndex >= 0)
                lbItems.SetSelected(iIndex, Selected);
        }

        /// <summary>
        /// Any change, even a single Add, clears and re-adds every line, so the current selection
        /// is lost. BeginUpdate and EndUpdate hold off repainting until the refill is done.
        /// </summary>
        private void Items_ListChanged(object sender, ListChangedEventArgs e)
        {
            lbItems.BeginUpdate();
            lbItems.Items.Clear();
            lbItems.Items.AddRange(Items.Cast<object>().ToArray());
            lbItems.EndUpdate();
        }
    }

    /// <summary>The models to choose from, listed by ID.</summary>
    public class ModelItemListControl : ItemListControl<AModel>
    {
        public ModelItemListControl() : base(m => m.ID) { }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<AModel> SourceItems { get { return Items; } }
    }

    /// <summary>The connections of a complex model's children: each child and its connection point.</summary>
    public class ModelToModelItemListControl : ItemListControl<ModelToModelDetail>
    {
        /// <summary>
        /// Each line reads child.point on both sides, for example "A.P1 - B.P2". A missing child or
        /// point shows as "?", as in "A.? - B.P2".
        /// </summary>
        public ModelToModelItemListControl() : base(d => Describe(d.ModelA, d.ModelAConnectionPoint) + " - " + Describe(d.ModelB, d.ModelBConnectionPoint)) { }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<ModelToModelDetail> SourceModelConnectionDetails { get { return Items; } }

        private static string Describe(ComplexModelChildModelDetail Child, ZALDETIA.EDMLCore.Elements.ConnectionPoint.AConnectionPoint Point)
        {
            return (Child == null ? "?" : Child.ChildID) + "." + (Point == null ? "?" : Point.ID);
        }
    }

    /// <summary>The property whose value was typed, and the value.</summary>
    public class PropertyValueChangedEventArgs : EventArgs
    {
        public PropertyValueChangedEventArgs(AProperty NewSourceProperty, string NewNewValue)
        {
            SourceProperty = NewSourceProperty;
            NewValue = NewNewValue;
        }

        public AProperty SourceProperty { get; }
        public string NewValue { get; }
    }

    /// <summary>
    /// A model's properties, one row each: the property's ID and type, and the compiled model's
    /// value of it, which can be typed over.
    /// </summary>
    public class PropertyListControl : UserControl
    {
        public delegate void PropertyValueChangedHandler(object sender, PropertyValueChangedEventArgs e);
        public event PropertyValueChangedHandler PropertyValueChanged;

        private readonly DataGridView dgvProperties = new DataGridView();
        /// <summary>
        /// True while FillRows or SetPropertyValue write cells, so CellValueChanged ignores those
        /// writes.
        /// </summary>
        private bool bFilling;

        public PropertyListControl()
        {
            dgvProperties.Dock = DockStyle.Fill;
            dgvProperties.AllowUserToAddRows = false;
            dgvProperties.AllowUserToDeleteRows = false;
            dgvProperties.RowHeadersVisible = false;
            dgvProperties.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgvProperties.MultiSelect = false;
            // The handlers rely on this order: column 2 holds the value, and it is the only
            // editable column.
            dgvProperties.Columns.Add("colID", "Property");
            dgvProperties.Columns.Add("colType", "Type");
            dgvProperties.Columns.Add("colValue", "Value");
            dgvProperties.Columns[0].ReadOnly = true;
            dgvProperties.Columns[1].ReadOnly = true;
            dgvProperties.CellValueChanged += dgvProperties_CellValueChanged;
            Controls.Add(dgvProperties);
            // Every change rebuilds all rows with empty values, so values shown through
            // SetPropertyValue must be set again after the list changes.
            SourceProperties.ListChanged += (s, e) => FillRows();
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BindingList<AProperty> SourceProperties { get; } = new BindingList<AProperty>();

        public bool AllowMultiSelect
        {
            get { return dgvProperties.MultiSelect; }
            set { dgvProperties.MultiSelect = value; }
        }

        /// <summary>
        /// Adds one at a time, so each property triggers its own full rebuild; three properties
        /// mean three FillRows passes.
        /// </summary>
        public void AddItems(AProperty[] Properties)
        {
            foreach (AProperty p in Properties)
                SourceProperties.Add(p);
        }

        public AProperty[] GetSelectedProperties()
        {
            // SelectedRows does not follow row order, so the rows are sorted by Index before their
            // tagged properties are returned.
            return dgvProperties.SelectedRows.Cast<DataGridViewRow>().OrderBy(r => r.Index).Select(r => (AProperty)r.Tag).ToArray();
        }

        /// <summary>Shows the property's value without reporting it as typed.</summary>
        public void SetPropertyValue(AProperty Property, string Value)
        {
            // Tag is compared as object, so only rows tagged with this exact instance get the
            // value. A property not in the grid changes nothing.
            bFilling = true;
            foreach (DataGridViewRow r in dgvProperties.Rows)
                if (r.Tag == Property)
                    r.Cells[2].Value = Value;
            bFilling = false;
        }

        private void FillRows()
        {
            bFilling = true;
            dgvProperties.Rows.Clear();
            foreach (AProperty p in SourceProperties)
                dgvProperties.Rows[dgvProperties.Rows.Add(p.ID, p.ValueType, "")].Tag = p;
            bFilling = false;
        }

        private void dgvProperties_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // RowIndex below zero is the header. Only value-column edits made outside a fill are
            // reported, with the cell text (or "" when it is null).
            if (!bFilling && e.RowIndex >= 0 && e.ColumnIndex == 2)
                PropertyValueChanged?.Invoke(this, new PropertyValueChangedEventArgs((AProperty)dgvProperties.Rows[e.RowIndex].Tag, Convert.ToString(dgvProperties.Rows[e.RowIndex].Cells[2].Value)));
        }
    }

    /// <summary>
    /// The designer's scene host, which model controls name as their parent. Its own job, laying
    /// a scene's models out, belongs to the designer program, which no given file holds; no caller uses
    /// a member of it.
    /// </summary>
    public class SceneControl : UserControl
    {
    }
}
