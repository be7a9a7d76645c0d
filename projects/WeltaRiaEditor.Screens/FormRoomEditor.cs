namespace WeltaRiaEditor
{
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// Provides the interface for sub-editors to be able to tweak and customize questions unique to rooms.
    /// </summary>
    public partial class FormRoomEditor : Form
    {
        #region Constructors/Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FormRoomEditor"/> class.
        /// </summary>
        /// <param name="AO">The EditorAppObject</param>
        public FormRoomEditor(EditorAppObject AO)
        {
            this.InitializeComponent();
            this.m_AO = AO;
            if (this.m_AO != null && this.m_AO.AppIcon != null)
            {

                this.Icon = this.m_AO.AppIcon;
            }

            // Fixed-size modal dialog without minimize, maximize or taskbar entry.
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.FormBorderStyle = FormBorderStyle.Fixed3D;
            this.ShowInTaskbar = false;
            this.Text = "Editor | Room";
        }

        #endregion Constructors/Destructors

        #region Events

        /// <summary>
        /// Handles the Click event of the btnQuestions control.
        /// </summary>
        /// <param name="sender">Object firing the event</param>
        /// <param name="e">Event Arguments</param>
        private void btnQuestions_Click(object sender, EventArgs e)
        {
            FormRoomsToRoomQuestions frm = new FormRoomsToRoomQuestions(this.m_AO);
            // Modal, so this editor waits until the linking dialog closes.
            frm.ShowDialog();
            frm.Dispose();
        }

        /// <summary>
        /// Handles the Click event of the btnClose control.
        /// </summary>
        /// <param name="sender">Object firing the event</param>
        /// <param name="e">Event Arguments</param>
        private void btnClose_Click(object sender, EventArgs e)
        {
            // The designer gives this button a Cancel result and makes it the CancelButton. This
            // handler runs after that result is applied, so closing by button or Escape returns
            // OK.
            DialogResult = DialogResult.OK;
        }
        #endregion Events
    }
}
