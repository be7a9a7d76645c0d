/*
 * Lists components in a grid and lets the user edit one component at a time: its length or radius,
 * and its anchor option. The grid and both combo boxes are bound to the publicly exposed
 * Components and Properties lists, so the form edits and removes the caller's own objects in
 * place. Moving the grid's current cell loads the selected component into the detail controls.
 * Edit disables the list and enables the detail group, and Save validates, writes the values back
 * into the component and returns to list mode. In quick-edit mode the list is hidden, the given
 * component is selected and editing starts at once, so OK validates and saves before closing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;

using ZALDETIA.EDMLCore;
using ZALDETIA.EDMLCore.Elements;
using ZALDETIA.EDMLCore.Elements.Component;
using ZALDETIA.EDMLCore.Elements.Component.LineComponent;
using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
using ZALDETIA.EDMLCore.Elements.Property;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLDesigner.Controls.Forms
{
   public partial class EditComponentsForm : Form
   {
      /// <summary>
      /// Backing list for the grid. Because it is a BindingList, removing an item also removes its
      /// grid row.
      /// </summary>
      private BindingList<AComponent> _components = new BindingList<AComponent>();
      /// <summary>
      /// Shared data source for both combo boxes. Each entry's ID is both the display text and the
      /// value that SelectedValue is matched against.
      /// </summary>
      private BindingList<AProperty> _properties = new BindingList<AProperty>();

      /// <summary>
      /// Quick-edit settings. Only the second constructor or a subclass sets them, and they are
      /// read once in OnLoad.
      /// </summary>
      private bool _useQuickEditUI;
      private AComponent _quickEditComponent;

      public EditComponentsForm()
      {
         InitializeComponent();
         // This must be set before DataSource. Otherwise the grid would generate a column for
         // every public property of AComponent, not just the designer's single ID column.
         dgvComponents.AutoGenerateColumns = false;

         dgvComponents.DataSource = Components;

         cbxLineLength.DataSource = Properties;
         cbxLineLength.DisplayMember = "ID";
         cbxLineLength.ValueMember = "ID";

         cbxRadiusRadius.DataSource = Properties;
         cbxRadiusRadius.DisplayMember = "ID";
         cbxRadiusRadius.ValueMember = "ID";
      }

      /// <summary>
      /// Chains to the default constructor, so the bindings exist before the quick-edit settings
      /// are stored.
      /// </summary>
      public EditComponentsForm(bool useQuickEditUI, AComponent quickEditComponent)
         : this()
      {
         UseQuickEditUI = useQuickEditUI;
         QuickEditComponent = quickEditComponent;
      }

      public BindingList<AComponent> Components
      {
         get { return _components; }
      }

      public BindingList<AProperty> Properties
      {
         get { return _properties; }
      }

      public bool UseQuickEditUI
      {
         get { return _useQuickEditUI; }
         protected set { _useQuickEditUI = value; }
      }

      public AComponent QuickEditComponent
      {
         get { return _quickEditComponent; }
         protected set { _quickEditComponent = value; }
      }
      
      /// <summary>
      /// Returns the component bound to the current row, or null when there is no current row, for
      /// example when the list is empty.
      /// </summary>
      public AComponent GetSelectedComponent()
      {
         if (dgvComponents.CurrentRow != null && dgvComponents.CurrentRow.DataBoundItem != null)
            return (AComponent) dgvComponents.CurrentRow.DataBoundItem;

         return null;
      }

      /// <summary>
      /// Scans every row with no early exit, so if a component is bound to several rows the last
      /// match becomes current. If nothing matches, the current cell is left as it was.
      /// </summary>
      public void SetSelectedComponent(AComponent component)
      {
         foreach (DataGridViewRow row in dgvComponents.Rows)
         {
            if (row.DataBoundItem != null && (AComponent) row.DataBoundItem == component)
            {
               // Changing CurrentCell raises CurrentCellChanged, which loads this component's
               // details.
               dgvComponents.CurrentCell = row.Cells[0];
            }
         }
      }

      /// <summary>
      /// Hides the list pane and the detail Save/Cancel strip, leaving the form's OK and Cancel
      /// buttons as the only way to finish. Selection comes before the editing state so the details
      /// are already loaded when the group is enabled.
      /// </summary>
      protected void SetupQuickUI()
      {
         splitContainer1.Panel1Collapsed = true;
         toolStrip2.Visible = false;
         
         SetSelectedComponent(QuickEditComponent);
         SetEditingState(true);
      }
      
      /// <summary>
      /// The list and the details are never enabled together, so the selection cannot change while
      /// values are being edited.
      /// </summary>
      protected void SetEditingState(bool editing)
      {
         gbComponents.Enabled = !editing;
         gbDetails.Enabled = editing;
      }

      /// <summary>
      /// Edit and Remove are usable only when a row is current.
      /// </summary>
      protected void UpdateEditingOptionAvailability()
      {
         if (GetSelectedComponent() != null)
         {
            btnEdit.Enabled = true;
            btnRemove.Enabled = true;
         }
         else
         {
            btnEdit.Enabled = false;
            btnRemove.Enabled = false;
         }
      }

      /// <summary>
      /// Hides every optional section first, then shows only the ones that fit the selected
      /// component. With no selection or an unknown type, everything stays hidden. Anchor options
      /// appear only for StartPointEndPoint lines and StartPointRadiusEndPointRadius radius
      /// components.
      /// </summary>
      protected void UpdateDetailStates()
      {
         pnlLineDetails.Visible = false;
         pnlRadiusDetails.Visible = false;
         gbAnchorOptions.Visible = false;

         AComponent component = GetSelectedComponent();
         if (component != null)
         {
            switch (component.Type)
            {
               case ComponentTypes.LineComponent:
                  pnlLineDetails.Visible = true;

                  if (((ALineComponent)component).LineComponentType == LineComponentTypes.StartPointEndPoint)
                     gbAnchorOptions.Visible = true;

                  break;
               case ComponentTypes.RadiusComponent:
                  pnlRadiusDetails.Visible = true;

                  if (((ARadiusComponent)component).RadiusComponentType == RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent)
                     gbAnchorOptions.Visible = true;

                  break;
            }
         }
      }

      /// <summary>
      /// After a removal, moves the current cell to the first remaining row, if any. That in turn
      /// reloads the details through CurrentCellChanged.
      /// </summary>
      protected void ValidateSelectedComponent()
      {
         if (GetSelectedComponent() == null && dgvComponents.Rows.Count > 0)
            dgvComponents.CurrentCell = dgvComponents.Rows[0].Cells[0];
      }

      /// <summary>
      /// Resets only the typed text of both combo boxes. Radio buttons and the type label keep
      /// their values.
      /// </summary>
      protected void ClearDetails()
      {
         cbxLineLength.Text = string.Empty;
         cbxRadiusRadius.Text = string.Empty;
      }

      /// <summary>
      /// Gathers every problem into one multi-line message and returns true only when that message
      /// is empty.
      /// </summary>
      protected virtual bool AreDetailsValied(out string validationErrorMessage)
      {
         StringBuilder sbErrors = new StringBuilder();

         AComponent component = GetSelectedComponent();
         if (component != null)
         {
            switch (component.Type)
            {
               case ComponentTypes.LineComponent:
                  // A selected property always passes, whatever the text. Empty text with no
                  // selection is an error only for the two length-and-angle line types.
                  if (cbxLineLength.Text == string.Empty && cbxLineLength.SelectedItem == null)
                  {
                     switch (((ALineComponent)component).LineComponentType)
                     {
                        case LineComponentTypes.StartPointLengthAngle:
                        case LineComponentTypes.LastPointLengthAngle:
                           sbErrors.AppendLine("A value must be entered for the length.");
                           break;
                     }
                  }
                  else if (cbxLineLength.Text != string.Empty && cbxLineLength.SelectedItem == null)
                  {
                     if (!CoreRoutines.IsNumeric(cbxLineLength.Text))
                        sbErrors.AppendLine("The entered length must be a numeric value.");
                  }
                  break;
               case ComponentTypes.RadiusComponent:
                  // Unlike a line's length, a radius is required for every radius component type.
                  if (cbxRadiusRadius.Text == string.Empty && cbxRadiusRadius.SelectedItem == null)
                  {
                     sbErrors.AppendLine("A value must be entered for the radius.");
                  }
                  else if (cbxRadiusRadius.Text != string.Empty && cbxRadiusRadius.SelectedItem == null)
                  {
                     if (!CoreRoutines.IsNumeric(cbxRadiusRadius.Text))
                        sbErrors.AppendLine("The entered radius must be a numeric value.");
                  }
                  break;
               default:
                  sbErrors.AppendLine("The selected component's type is not known.");
                  break;
            }
         }
         else
         {
            sbErrors.AppendLine("Could not find a selected component to save to.");
         }

         validationErrorMessage = sbErrors.ToString();
         if (validationErrorMessage != string.Empty)
            return false;

         return true;
      }

      #region Form Initialization / Loading
      /// <summary>
      /// Starts in list mode with the buttons and panels matching the current selection. Quick-edit
      /// setup runs last so that its selection and editing state win.
      /// </summary>
      private void _initializeUI()
      {
         SetEditingState(false);
         UpdateEditingOptionAvailability();
         UpdateDetailStates();

         if (UseQuickEditUI)
            SetupQuickUI();
      }
      #endregion

      #region Load / Edit / Remove / Save / Cancel Details
      /// <summary>
      /// Runs on every current-cell change. It copies the selected component's length or radius,
      /// type label and anchor option into the controls. It always ends by showing the detail
      /// sections for that type, even when nothing is selected.
      /// </summary>
      private void _loadDetails()
      {
         AComponent component = GetSelectedComponent();
         if (component != null)
         {
            switch (component.Type)
            {
               case ComponentTypes.LineComponent:
                  ALineComponent lineComponent = (ALineComponent)component;
                  
                  // The computed length is stored in the component itself, so the component keeps
                  // it even if this edit is later cancelled.
                  if (lineComponent.LineComponentType == LineComponentTypes.StartPointEndPoint && lineComponent.Length == null)
                  {
                     // Distance between the start and end points. For example, start (3, 4) and end
                     // (0, 0) give sqrt(3² + 4²) = 5. Double.Parse throws if a coordinate's value is
                     // not numeric text.
                     double dLength = Math.Sqrt(Math.Pow(Math.Abs(Double.Parse(((StartPointEndPointLineComponent)lineComponent).StartPoint.X.GetValue()) - Double.Parse(((StartPointEndPointLineComponent)lineComponent).EndPoint.X.GetValue())), 2) + Math.Pow(Math.Abs(Double.Parse(((StartPointEndPointLineComponent)lineComponent).StartPoint.Y.GetValue()) - Double.Parse(((StartPointEndPointLineComponent)lineComponent).EndPoint.Y.GetValue())), 2));
                     
                     lineComponent.Length = new StaticValue(dLength.ToString(), "double");
                  }
                  
                  if (lineComponent.Length != null)
                  {
                     switch (lineComponent.Length.Type)
                     {
                        case ValueTypes.StaticValue:
                           // SelectedItem is cleared before the text is set, so a property left
                           // selected from another component is not kept. _saveDetails checks
                           // SelectedItem before Text.
                           cbxLineLength.SelectedItem = null;
                           cbxLineLength.Text = ((StaticValue)lineComponent.Length).Value;
                           break;
                        case ValueTypes.PropertyBinding:
                           // Selects the bound property by ID through ValueMember. The text is
                           // then set to the same ID.
                           cbxLineLength.SelectedValue = ((PropertyBindingValue)lineComponent.Length).TargetProperty.ID;
                           cbxLineLength.Text = ((PropertyBindingValue)lineComponent.Length).TargetProperty.ID;
                           break;
                        default:
                           MessageBox.Show(this, "The value type of the line's length is not known.  Cannot load details.", "Unknown Value Type", MessageBoxButtons.OK, MessageBoxIcon.Error);
                           break;
                     }
                  }
                  else
                  {
                     cbxLineLength.SelectedItem = null;
                     cbxLineLength.Text = string.Empty;
                  }

                  // Line types not listed here leave the label showing the previous component's
                  // text.
                  switch (lineComponent.LineComponentType)
                  {
                     case LineComponentTypes.StartPointEndPoint:
                        lblComponentType.Text = "Start Point / End Point";
                        break;
                     case LineComponentTypes.StartPointLengthAngle:
                        lblComponentType.Text = "Start Point / Length / Angle";
                        break;
                     case LineComponentTypes.LastPointLengthAngle:
                        lblComponentType.Text = "Last Point / Length / Angle";
                        break;
                  }

                  break;
               case ComponentTypes.RadiusComponent:
                  ARadiusComponent radiusComponent = (ARadiusComponent)component;

                  if (radiusComponent.Radius != null)
                  {
                     switch (radiusComponent.Radius.Type)
                     {
                        case ValueTypes.StaticValue:
                           cbxRadiusRadius.SelectedItem = null;
                           cbxRadiusRadius.Text = ((StaticValue)radiusComponent.Radius).Value;
                           break;
                        case ValueTypes.PropertyBinding:
                           cbxRadiusRadius.SelectedValue = ((PropertyBindingValue)radiusComponent.Radius).TargetProperty.ID;
                           cbxRadiusRadius.Text = ((PropertyBindingValue)radiusComponent.Radius).TargetProperty.ID;
                           break;
                        default:
                           MessageBox.Show(this, "The value type of the radius's length is not known.  Cannot load details.", "Unknown Value Type", MessageBoxButtons.OK, MessageBoxIcon.Error);
                           break;
                     }
                  }
                  else
                  {
                     cbxRadiusRadius.SelectedItem = null;
                     cbxRadiusRadius.Text = string.Empty;
                  }

                  // Radius types not listed here leave the label unchanged.
                  switch (radiusComponent.RadiusComponentType)
                  {
                     case RadiusComponentTypes.StartPointRadiusEndPointRadiusComponent:
                        lblComponentType.Text = "Start Point / Radius / End Point";
                        break;
                     case RadiusComponentTypes.BrabeRenRadiusStartEndRadiusComponent:
                        lblComponentType.Text = "Center Point / Radius / Start Angle / End Angle";
                        break;
                     case RadiusComponentTypes.LastPointRadiusEndPointRadiusComponent:
                        lblComponentType.Text = "Last Point / Radius / End Point";
                        break;
                     case RadiusComponentTypes.LastPointRadiusStartAngleEndAngleRadiusComponent:
                        lblComponentType.Text = "Last Point / Radius / Start Angle / End Point";
                        break;
                  }
                  
                  break;
               default:
                  MessageBox.Show(this, "The type of the selected component is not known.  Cannot load details.", "Unknown Component Type", MessageBoxButtons.OK, MessageBoxIcon.Error);
                  break;
            }

            // An AnchorOption value not listed here leaves the previously checked radio button as
            // it was.
            switch (component.AnchorOption)
            {
               case AnchorOptions.None:
                  radNone.Checked = true;
                  break;
               case AnchorOptions.StartPoint:
                  radStartPoint.Checked = true;
                  break;
               case AnchorOptions.EndPoint:
                  radEndPoint.Checked = true;
                  break;
            }
         }

         UpdateDetailStates();
      }

      /// <summary>
      /// Details are already loaded on selection, so editing only switches which group is enabled.
      /// </summary>
      private void _editComponent()
      {
         SetEditingState(true);
      }

      /// <summary>
      /// Removes the selected component from the shared list, then selects the first remaining row
      /// and refreshes the button states.
      /// </summary>
      private void _removeComponent()
      {
         AComponent component = GetSelectedComponent();
         if (component != null)
         {
            Components.Remove(component);
            ValidateSelectedComponent();
         }
         UpdateEditingOptionAvailability();
      }

      /// <summary>
      /// In quick-edit mode, _acceptComponents validates before calling this method, so the check
      /// is skipped here. A selected property takes precedence over the text and becomes a
      /// PropertyBindingValue. Otherwise non-empty text becomes a "double" StaticValue, and empty
      /// text clears the value to null.
      /// </summary>
      private void _saveDetails()
      {
         if (!UseQuickEditUI)
         {
            string validationErrorMessage = string.Empty;
            if (!AreDetailsValied(out validationErrorMessage))
            {
               MessageBox.Show(this, validationErrorMessage, "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
               return;
            }
         }

         // In normal mode validation has already rejected a missing selection. In quick-edit mode
         // a null component is skipped silently.
         AComponent component = GetSelectedComponent();
         if (component != null)
         {
            switch (component.Type)
            {
               case ComponentTypes.LineComponent:
                  ALineComponent lineComponent = (ALineComponent)component;
                  
                  if (cbxLineLength.SelectedItem != null)
                  {
                     lineComponent.Length = new PropertyBindingValue((AProperty)cbxLineLength.SelectedItem, "[CURRENT]");
                  }
                  else if (cbxLineLength.Text != string.Empty)
                  {
                     lineComponent.Length = new StaticValue(cbxLineLength.Text, "double");
                  }
                  else
                  {
                     lineComponent.Length = null;
                  }

                  break;
               case ComponentTypes.RadiusComponent:
                  ARadiusComponent radiusComponent = (ARadiusComponent)component;
                  
                  if (cbxRadiusRadius.SelectedItem != null)
                  {
                     radiusComponent.Radius = new PropertyBindingValue((AProperty)cbxRadiusRadius.SelectedItem, "[CURRENT]");
                  }
                  else if (cbxRadiusRadius.Text != string.Empty)
                  {
                     radiusComponent.Radius = new StaticValue(cbxRadiusRadius.Text, "double");
                  }
                  else
                  {
                     radiusComponent.Radius = null;
                  }

                  break;
            }

            // If no radio button is checked, the component's anchor option stays unchanged.
            if (radNone.Checked)
               component.AnchorOption = AnchorOptions.None;
            else if (radStartPoint.Checked)
               component.AnchorOption = AnchorOptions.StartPoint;
            else if (radEndPoint.Checked)
               component.AnchorOption = AnchorOptions.EndPoint;
         }

         // Returns to list mode. In quick-edit mode the form closes right after this.
         SetEditingState(false);
         UpdateEditingOptionAvailability();
      }

      /// <summary>
      /// Values are written only in _saveDetails, so the component is unchanged. The controls keep
      /// the edited text until the next selection reloads them.
      /// </summary>
      private void _cancelDetails()
      {
         SetEditingState(false);
      }
      #endregion

      #region Accept / Cancel Components
      /// <summary>
      /// In quick-edit mode, a validation failure keeps the form open. In normal mode, OK closes
      /// without saving detail edits that were not saved, because saving happens only through the
      /// Save button.
      /// </summary>
      private void _acceptComponents()
      {
         if (UseQuickEditUI)
         {
            string validationErrorMessage = string.Empty;
            if (!AreDetailsValied(out validationErrorMessage))
            {
               MessageBox.Show(this, validationErrorMessage, "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
               return;
            }
            _saveDetails();
         }

         DialogResult = DialogResult.OK;
         Close();
      }

      /// <summary>
      /// Removals and saved detail edits have already changed the shared lists and components, so
      /// they are not undone here.
      /// </summary>
      private void _cancelComponents()
      {
         DialogResult = DialogResult.Cancel;
         Close();
      }
      #endregion
      #region FormEvents

      /// <summary>
      /// Initialization waits for Load rather than the constructor, because the quick-edit
      /// constructor sets its properties only after the default constructor has finished.
      /// </summary>
      protected override void OnLoad(EventArgs e)
      {
         base.OnLoad(e);
         _initializeUI();
      }

      private void btnEdit_Click(object sender, EventArgs e)
      {
         _editComponent();
      }

      private void btnRemove_Click(object sender, EventArgs e)
      {
         _removeComponent();
      }

      private void btnSaveComponentDetails_Click(object sender, EventArgs e)
      {
         _saveDetails();
      }

      private void btnCancelComponentDetails_Click(object sender, EventArgs e)
      {
         _cancelDetails();
      }

      private void btnOK_Click(object sender, EventArgs e)
      {
         _acceptComponents();
      }

      private void btnCancel_Click(object sender, EventArgs e)
      {
         _cancelComponents();
      }

      /// <summary>
      /// Also fires when the selection is set from code by SetSelectedComponent or
      /// ValidateSelectedComponent, so those calls reload the details too.
      /// </summary>
      private void dgvComponents_CurrentCellChanged(object sender, EventArgs e)
      {
         _loadDetails();
      }
      #endregion
   }
}
