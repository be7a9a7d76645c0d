using System;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    public partial class frmTableNotes : Form
    {
        // The primary constructor of this form.
        public frmTableNotes(string notes, bool readOnly)
        {
            this.InitializeComponent();
            _readOnly = readOnly;
            _formState = readOnly ? FormStates.ReadOnly : FormStates.ReadEdit;
            this.UpdateFormState();
            this.TableNotes = notes;
            this.txtTableNotes.Text = this.TableNotes;
        }

        /// <summary>
        /// The notes associated with the table.
        /// </summary>
        public String TableNotes { get; private set; }

        /// <summary>
        /// Indicates if the notes for the table are dirty and will require save to be invoked.
        /// </summary>
        public bool NotesAreDirty { get; set; }

        private enum FormStates
        {
            ReadOnly = 0,
            ReadWrite = 1,
            ReadEdit = 2
        }

        private FormStates _formState;
        private bool _readOnly;

        private void UpdateFormState()
        {
            this.btnEdit.Visible = false;
            this.btnClose.Visible = false;
            this.btnSave.Visible = false;
            this.btnCancel.Visible = false;
            switch (this._formState)
            {
                case FormStates.ReadOnly:
                    this.btnClose.Visible = true;
                    this.txtTableNotes.ReadOnly = true;
                    break;
                case FormStates.ReadWrite:
                    this.btnSave.Visible = true;
                    this.btnCancel.Visible = true;
                    this.txtTableNotes.ReadOnly = false;
                    break;
                case FormStates.ReadEdit:
                    this.btnEdit.Visible = true;
                    this.btnClose.Visible = true;
                    this.txtTableNotes.ReadOnly = true;
                    break;
                default:
                    break;
            }
        }

        public bool AcceptTableNotes(String updatedTableNotes)
        {
            // NotesAreDirty maintains state of pending table changes (notes) for use at close tracking
            // We just need to save the suspect notes and assign as the current table notes.
            this.NotesAreDirty = true;
            this.TableNotes = updatedTableNotes;
            return true;
        }

        private void btnEditSave_Click(object sender, EventArgs e)
        {
            switch (this._formState)
            {
                case FormStates.ReadWrite:
                    // Update the data table note.
                    if (this.txtTableNotes.Text == this.TableNotes || AcceptTableNotes(this.txtTableNotes.Text))
                    {
                        this._formState = FormStates.ReadEdit;
                        this.UpdateFormState();
                    }
                    break;
                case FormStates.ReadEdit:
                    this._formState = FormStates.ReadWrite;
                    this.UpdateFormState();
                    break;
                default:
                    break;
            }
        }

        private void btnCancelClose_Click(object sender, EventArgs e)
        {
            switch (this._formState)
            {
                case FormStates.ReadOnly:
                    this.Close();
                    break;
                case FormStates.ReadEdit:
                    this.Close();
                    break;
                case FormStates.ReadWrite:
                    this._formState = FormStates.ReadEdit;
                    this.txtTableNotes.Text = this.TableNotes;
                    this.UpdateFormState();
                    break;
                default:
                    break;
            }
        }

        private void txtTableNotes_KeyDown(object sender, KeyEventArgs e)
        {
            // Select all functionality.
            if (e.KeyCode == Keys.A && e.Modifiers == Keys.Control)
            {
                this.txtTableNotes.SelectAll();
                e.Handled = true;
            }
        }
    }
}
