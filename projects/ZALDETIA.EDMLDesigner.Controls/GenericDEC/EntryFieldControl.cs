/*
 * Wraps a label and a combo box as one entry field: the label text is the field's ID, and the
 * combo box holds the value, which can be typed or picked from a bindable item list. The control's
 * properties read and write the child controls directly. Child events are relayed through the
 * On... methods as this control's own events. Setting ParentEntryFieldGroup keeps the group's
 * EntryFields list in step with this link.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    public partial class EntryFieldControl : UserControl
    {

        public event System.EventHandler DropDownStyleChanged;
        public event System.EventHandler DisplayMemberChanged;
        public event System.EventHandler ValueMemberChanged;
        public event System.EventHandler TextChanged;
        public event System.EventHandler ValueValidated;
        public event System.EventHandler IdChanged;



        private EntryFieldGroupControl oParentEntryFieldGroup;


        private BindingList<object> oDropDownItems = new BindingList<object>();
        private string sDisplayMemeber = "";
        private string sValueMemeber = "";






        #region Constructors

        public EntryFieldControl()
        {
            InitializeComponent();

            // Binding the list here means items added to DropDownItems later show up in the box
            // without rebinding.
            this.cbxValue.DataSource = this.DropDownItems;
        }

        public EntryFieldControl(string NewID, string NewTextValue, ComboBoxStyle NewDropDownStyle, string NewDisplayMember, string NewValueMember, params object[] DropDownOptions)
            : this()
        {
            this.DropDownStyle = NewDropDownStyle;
            // Items are added before the members, ID and text are set, because binding items can
            // select one and change the box text; setting Text last makes the given text the one
            // that stays.
            foreach (object oItem in DropDownOptions) this.DropDownItems.Add(oItem);
            this.DisplayMemeber = NewDisplayMember;
            this.ValueMember = NewValueMember;
            this.ID = NewID;
            this.Text = NewTextValue;
        }
        #endregion


        #region Properties


        #region DropDownStyle
        public ComboBoxStyle DropDownStyle
        {
            get
            {
                return this.cbxValue.DropDownStyle;
            }
            set
            {
                this.cbxValue.DropDownStyle = value;
            }
        }
        #endregion


        #region ID
        public string ID
        {
            get
            {
                return this.lblFieldID.Text;
            }
            set
            {
                // Changing the label text fires lblFieldID_TextChanged, so IdChanged is raised
                // through that handler rather than from here.
                this.lblFieldID.Text = value;
            }
        }
        #endregion


        #region Text
        public override string Text
        {
            get
            {
                return this.cbxValue.Text;
            }
            set
            {
                this.cbxValue.Text = value;
            }
        }
        #endregion


        #region DisplayMemeber
        public string DisplayMemeber
        {
            get
            {
                return this.sDisplayMemeber;
            }
            set
            {
                // The box is updated in OnDisplayMemberChanged before handlers run, so listeners
                // see the box already using the new member.
                this.sDisplayMemeber = value;
                OnDisplayMemberChanged();
            }
        }
        #endregion


        #region ValueMember
        public string ValueMember
        {
            get
            {
                return this.sValueMemeber;
            }
            set
            {
                this.sValueMemeber = value;
                OnValueMemberChanged();
            }
        }
        #endregion


        #region DropDownItems
        public BindingList<object> DropDownItems
        {
            get
            {
                return this.oDropDownItems;
            }
        }
        #endregion


        #region ParentEntryFieldGroup
        public EntryFieldGroupControl ParentEntryFieldGroup
        {
            get
            {
                return this.oParentEntryFieldGroup;
            }
            set
            {
                // The equality check stops repeat work when the group sets this property back
                // after adding the field itself.
                if (this.oParentEntryFieldGroup != value)
                {
                    // Detaching from the old group first keeps a field in at most one group's
                    // list; assigning null only detaches.
                    if (this.oParentEntryFieldGroup != null) this.oParentEntryFieldGroup.EntryFields.Remove(this);
                    this.oParentEntryFieldGroup = value;
                    // The Contains check avoids adding the field twice when the group already
                    // listed it before setting this link.
                    if (this.oParentEntryFieldGroup != null && !this.oParentEntryFieldGroup.EntryFields.Contains(this))
                        this.oParentEntryFieldGroup.EntryFields.Add(this);
                }
            }
        }
        #endregion


        #region CurrentValue
        public object CurrentValue
        {
            get
            {
                // A selected list item yields its SelectedValue. Otherwise, including with an
                // empty list, the typed text is returned as a string (text typed over a selection,
                // which Mono's box keeps selected, is typed text).
                if (this.cbxValue.SelectedIndex >= 0 && this.cbxValue.Text == this.cbxValue.GetItemText(this.cbxValue.SelectedItem)) 
                {
                    // With an empty ValueMember this is the selected item itself; otherwise it is
                    // that member read from the item.
                    return this.cbxValue.SelectedValue;
                }
                else
                {
                    return this.cbxValue.Text;
                }
            }
        }
        #endregion


        #endregion


        #region Events


        #region DropDownStyleChanged
        protected virtual void OnDropDownStyleChanged()
        {
            if (this.DropDownStyleChanged != null) this.DropDownStyleChanged(this, new System.EventArgs());
        }
        #endregion


        #region DisplayMemberChanged
        protected virtual void OnDisplayMemberChanged()
        {
            // Copied into the combo box so the stored name and the displayed member cannot drift
            // apart.
            this.cbxValue.DisplayMember = DisplayMemeber;
            if (this.DisplayMemberChanged != null) this.DisplayMemberChanged(this, new System.EventArgs());
        }
        #endregion


        #region ValueMemberChanged
        protected virtual void OnValueMemberChanged()
        {
            // Copied into the combo box so SelectedValue, and hence CurrentValue, reads the named
            // member.
            this.cbxValue.ValueMember = ValueMember;
            if (this.ValueMemberChanged != null) this.ValueMemberChanged(this, new System.EventArgs());
        }
        #endregion


        #region TextChanged
        protected virtual void OnTextChanged()
        {
            if (this.TextChanged != null) this.TextChanged(this, new System.EventArgs());
        }
        #endregion


        #region ValueValidated
        protected virtual void OnValueValidated()
        {
            if (this.ValueValidated != null) this.ValueValidated(this, new System.EventArgs());
        }
        #endregion


        #region IdChanged
        protected virtual void OnIdChanged()
        {
            if (this.IdChanged != null) this.IdChanged(this, new System.EventArgs());
        }
        #endregion


        #endregion


        #region Event Handlers
        private void cbxValue_DropDownStyleChanged(object sender, EventArgs e)
        {
            OnDropDownStyleChanged();
        }

        private void cbxValue_TextChanged(object sender, EventArgs e)
        {
            OnTextChanged();
        }

        private void lblFieldID_TextChanged(object sender, EventArgs e)
        {
            OnIdChanged();
        }

        private void cbxValue_Validated(object sender, EventArgs e)
        {
            OnValueValidated();
        }

        private void EntryFieldControl_Enter(object sender, EventArgs e)
        {
            // Focus moves straight to the combo box so that entering the control, by tab or click,
            // lands in the editable value.
            this.cbxValue.Focus();
        }

        private void cbxValue_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter raises ValueValidated without leaving the box, so a value confirmed with Enter
            // and then left is reported twice, once here and once from Validated.
            if (e.KeyCode == Keys.Enter)
            {
                OnValueValidated();
            }
        }
        #endregion
    }
}
