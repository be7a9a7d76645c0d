/*
 * Modal dialog that shows the current user and lets the user enter a project ID and comment, then
 * saves them through the PKChangeControl object given to Initialize. Initialize must run before
 * the form is shown, because every handler reads that stored object. A save happens either from
 * the Save button or, if no save has yet succeeded, when the form closes.
 */
using WeltaRiaEditor.TemplatesLogicCore;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
   public partial class FormChangeControlComments : Form
   {
      PKChangeControl m_oChangeControl;
      /// <summary>
      /// Set to true only after a successful save, so closing after Save does not save a second
      /// time.
      /// </summary>
      bool _wasSaved;

      public FormChangeControlComments()
      {
         InitializeComponent();
      }

      public void Initialize(PKChangeControl changeControl)
      {
         m_oChangeControl = changeControl;
         txtUser.Text = string.Format(Strings.ParadigmAndWindowsUserNames, m_oChangeControl.FENMEROUserName, m_oChangeControl.WindowsUserName);
         txtProjectID.Text = m_oChangeControl.ProjectID;
         txtComments.Text = m_oChangeControl.UserComment;
      }

      private void btnRecentComments_Click(object sender, EventArgs e)
      {
         // Asks for the ten most recent comments. A selected comment replaces the comment text
         // only if that dialog returns OK.
         List<string> comments = m_oChangeControl.GetMostRecentComments(10);
         using (FormRecentComments formRecentComments = new FormRecentComments())
         {
            formRecentComments.Initialize(comments);
            if (formRecentComments.ShowDialog(this) == DialogResult.OK)
            {
               txtComments.Text = formRecentComments.SelectedComment;
            }
         }
      }

      private void btnSave_Click(object sender, EventArgs e)
      {
         SaveComment();
      }

      private void SaveComment()
      {
         //reset this to none so it doesn't perform the OK action
         DialogResult = DialogResult.None;
         _wasSaved = false;
         // Both fields are required, and text that is only whitespace counts as empty.
         if (string.IsNullOrWhiteSpace(txtProjectID.Text) || string.IsNullOrWhiteSpace(txtComments.Text))
         {
            MessageBox.Show(this, Strings.ProjectIDAndCommentRequired, Text, MessageBoxButtons.OK);
         }
         else
         {
            // The project ID is stored back on the object as well as being passed to the save
            // call.
            m_oChangeControl.ProjectID = txtProjectID.Text;
            m_oChangeControl.SaveChangeControlComment(txtProjectID.Text, txtComments.Text);
            DialogResult = DialogResult.OK;
            _wasSaved = true;
         }
      }

      private void FormChangeControlComments_FormClosing(object sender, FormClosingEventArgs e)
      {
         // If the form closes without a successful save, it tries to save here, which shows the
         // required-fields message when either field is empty.
         if(_wasSaved == false)
         {
            SaveComment();
         }
      }
   }
}
