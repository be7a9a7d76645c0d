/*
 * Edits one child-model detail of a complex model. A model list picks the model, text boxes hold
 * the child ID and the rotational angle, and check boxes hold mirror and flip. Assigning
 * SourceModelDetail hooks the detail's ModelIDChanged, ChildIDChanged and RotationalAngleChanged
 * events, and each of them reloads every field through OnSourceModelDetailChanged. User edits flow
 * the other way: each handler writes one field back to the detail, and the ModelDetailChanging
 * flag stops a reload from starting inside another. The angle is written only after it passes
 * numeric validation.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    public partial class ComplexModelChildModelDetailEditControl : UserControl
    {
        public event EventHandler SourceModelDetailChanged;

        private ComplexModelChildModelDetail oSourceModelDetail;
        private bool bModelDetailChanging = false;

        public ComplexModelChildModelDetailEditControl()
        {
            InitializeComponent();
        }

        public ComplexModelChildModelDetail SourceModelDetail
        {
            get { return this.oSourceModelDetail; }
            // Handlers move from the old detail to the new one before the reload, so events from a
            // detail that is no longer shown cannot overwrite the fields. Assigning null skips the
            // reload, which leaves the fields as they were, but SourceModelDetailChanged is still
            // raised.
            set
            {
                if (this.oSourceModelDetail != value)
                {
                    if (this.oSourceModelDetail != null)
                    {
                        this.oSourceModelDetail.ModelIDChanged -= new EventHandler(oSourceModelDetail_ModelIDChanged);
                        this.oSourceModelDetail.ChildIDChanged -= new EventHandler(oSourceModelDetail_ChildIDChanged);
                        this.oSourceModelDetail.RotationalAngleChanged -= new EventHandler(oSourceModelDetail_RotationalAngleChanged);
						
                    }
                    this.oSourceModelDetail = value;
                    if (this.oSourceModelDetail != null)
                    {
                        this.oSourceModelDetail.ModelIDChanged += new EventHandler(oSourceModelDetail_ModelIDChanged);
                        this.oSourceModelDetail.ChildIDChanged += new EventHandler(oSourceModelDetail_ChildIDChanged);
                        this.oSourceModelDetail.RotationalAngleChanged += new EventHandler(oSourceModelDetail_RotationalAngleChanged);
                    }
                    this.OnSourceModelDetailChanged();
                }
            }
        }

        protected bool ModelDetailChanging
        {
            get { return this.bModelDetailChanging; }
            set
            {
                if (this.bModelDetailChanging != value)
                {
                    this.bModelDetailChanging = value;
                }
            }
        }

        /// <summary>
        /// Returns the model list's own collection, so callers fill the selectable models by
        /// editing it directly.
        /// </summary>
        public BindingList<AModel> ModelOptions
        {
            get { return this.oModelListControl.SourceItems; }
        }

        /// <summary>
        /// Setting the fields below fires their change handlers, which write the same values back
        /// to the detail. If that write raises a hooked event, the nested call finds
        /// ModelDetailChanging set and skips the reload. SourceModelDetailChanged is raised outside
        /// the guard, so nested calls still raise it.
        /// </summary>
        protected virtual void OnSourceModelDetailChanged()
        {
            if (this.SourceModelDetail != null && !this.ModelDetailChanging)
            {
                this.ModelDetailChanging = true;
                this.oModelListControl.ClearSelection();

                this.oModelListControl.SetSelection(this.SourceModelDetail.Model, true);
                this.tbxChildID.Text = this.SourceModelDetail.ChildID;

                // Only a static angle is shown. Any other value type, or null, empties the box, so
                // no earlier detail's angle is left in it.
                if (this.SourceModelDetail.RotationalAngle != null && this.SourceModelDetail.RotationalAngle.Type == ValueTypes.StaticValue)
                {
                    this.tbxRotationalAngle.Text = ((StaticValue)this.SourceModelDetail.RotationalAngle).Value;
                }
                else
                {
                    this.tbxRotationalAngle.Text = String.Empty;
                }


                // Mirror and Flip have no hooked change event, so changes made to them elsewhere
                // show only when another hooked event or a newly assigned detail triggers a
                // reload.
                this.chkMirror.Checked = this.SourceModelDetail.Mirror;
                this.chkFlip.Checked = this.SourceModelDetail.Flip;

                this.ModelDetailChanging = false;
            }
            if (this.SourceModelDetailChanged != null)
            {
                this.SourceModelDetailChanged(this, new EventArgs());
            }
        }

        private void tbxChildID_TextChanged(object sender, EventArgs e)
        {
            if (this.SourceModelDetail != null)
            {
                this.SourceModelDetail.ChildID = this.tbxChildID.Text;
            }
        }

        private void tbxRotationalAngle_TextChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// An empty selection leaves the detail unchanged; otherwise the first selected model
        /// supplies Model, ModelID and ModelBackendID together.
        /// </summary>
        private void oModelListControl_SelectionChanged(object sender, EventArgs e)
        {
            if (this.SourceModelDetail != null)
            {
                AModel[] oSelectedItems = this.oModelListControl.GetSelectedItems();

                if (oSelectedItems.Length > 0)
                {
                    this.SourceModelDetail.Model = oSelectedItems[0];
                    this.SourceModelDetail.ModelID = oSelectedItems[0].ID;
                    this.SourceModelDetail.ModelBackendID = oSelectedItems[0].BackendID;
                }
            }
        }

        private void oSourceModelDetail_ModelIDChanged(object sender, EventArgs e)
        {
            this.OnSourceModelDetailChanged();
        }

        private void oSourceModelDetail_RotationalAngleChanged(object sender, EventArgs e)
        {
            this.OnSourceModelDetailChanged();
        }

        private void oSourceModelDetail_ChildIDChanged(object sender, EventArgs e)
        {
            this.OnSourceModelDetailChanged();
        }

        private void chkMirror_CheckedChanged(object sender, EventArgs e)
        {
            if (this.SourceModelDetail != null)
            {
                this.SourceModelDetail.Mirror = this.chkMirror.Checked;
            }
        }

        private void chkFlip_CheckedChanged(object sender, EventArgs e)
        {
            if (this.SourceModelDetail != null)
            {
                this.SourceModelDetail.Flip = this.chkFlip.Checked;
            }
        }

        /// <summary>
        /// Empty text passes. Text that double.TryParse rejects under the current culture, such as
        /// "12a", shows an error and cancels, which keeps the focus in the box and skips Validated.
        /// </summary>
        private void tbxRotationalAngle_Validating(object sender, CancelEventArgs e)
        {
            if (this.tbxRotationalAngle.Text.Length > 0)
            {
                double dHold = double.NaN;
                if (!double.TryParse(this.tbxRotationalAngle.Text, out dHold))
                {
                    MessageBox.Show("Rotational angle must be a numeric value.", "Rotation Angle Validation", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Runs only after Validating passed, so the text is empty or numeric. For example, "12.5"
        /// is stored as a StaticValue of "12.5" typed "Double", and empty text is stored the same
        /// way. The detail's RotationalAngle is replaced by a new object; if that raises
        /// RotationalAngleChanged, the fields are reloaded.
        /// </summary>
        private void tbxRotationalAngle_Validated(object sender, EventArgs e)
        {
            if (this.SourceModelDetail != null)
            {
                StaticValue RotationalAngle = new StaticValue(this.tbxRotationalAngle.Text, "Double");

                this.SourceModelDetail.RotationalAngle = RotationalAngle;
            }
        }
    }
}
