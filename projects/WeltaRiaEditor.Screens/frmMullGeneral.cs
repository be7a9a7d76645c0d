/*
 * Dialog with five buttons. Each button opens the extra-field assignment form for one general mull
 * field type, which is the only thing its handler changes; Close or Escape dismisses the dialog.
 */
using System;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// A dialog for assigning extra fields to the general mull settings.
    /// </summary>
    public partial class frmMullGeneral : Form
    {
        #region private
        /// <summary>
        /// Application object kept from the constructor and handed to every child form; it may be
        /// null.
        /// </summary>
        private EditorAppObject m_AO;
        #endregion

        #region public
        /// <summary>
        /// The constructor for the form.
        /// </summary>
        /// <param name="AO">The application object.</param>
        public frmMullGeneral(EditorAppObject AO)
        {
            m_AO = AO;
            // The form icon is replaced only when both the object and its icon exist.
            if (m_AO != null && m_AO.AppIcon != null)
                this.Icon = m_AO.AppIcon;
            InitializeComponent();
        }
        #endregion

        #region private
        /// <summary>
        /// Shows the child form modally, owned by this dialog, with Guid.Empty as its identifier.
        /// The using block disposes it afterwards, because a modal form is not disposed when it
        /// closes.
        /// </summary>
        private void LaunchAssignExtraFieldsForm(QuestionExtraFieldType fieldType)
        {
            using (FormAssignExtraFields frm = new FormAssignExtraFields(m_AO, Guid.Empty, fieldType))
            {
                frm.ShowDialog(this);
            }
        }

        private void btnMullTypeAssignExtraFields_Click(object sender, EventArgs e)
        {
            LaunchAssignExtraFieldsForm(QuestionExtraFieldType.MULT_SPEC_TYPE_GENERAL);
        }

        private void btnMullOptionsExtraFields_Click(object sender, EventArgs e)
        {
            LaunchAssignExtraFieldsForm(QuestionExtraFieldType.MULT_SPEC_OPTIONS_GENERAL);
        }

        private void btnMullValueExtraFields_Click(object sender, EventArgs e)
        {
            LaunchAssignExtraFieldsForm(QuestionExtraFieldType.MULT_SPEC_VALUE_GENERAL);
        }

        private void btnMullCustomValueExtraFields_Click(object sender, EventArgs e)
        {
            LaunchAssignExtraFieldsForm(QuestionExtraFieldType.MULT_SPEC_CUSTOM_VALUE_GENERAL);
        }
        private void buttonMullMirrorAssignExtraFields_Click(object sender, EventArgs e)
        {
            LaunchAssignExtraFieldsForm(QuestionExtraFieldType.MULT_SPEC_MIRROR);
        }
        /// <summary>
        /// btnClose is also the form's CancelButton, so pressing Escape triggers it too.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion
    }
}
