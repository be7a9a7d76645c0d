/*
 * Lists the tasks returned by GetAllTasks(false) and lets the user pick one to add to a quote's
 * workflow. OK runs ChooseTask, which keeps the dialog open with a message when nothing is
 * selected or the task's ID is already in the quote's task list. Otherwise it stores SelectedTask
 * and closes with OK.
 */
using System.Windows.Forms;
using TormeVex;
using WorkflowProjectResource;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.WorkflowProject
{
    /// <summary>Picks a task definition to add to a quote's workflow; tasks already in it can't be picked.</summary>
    public class FormSelectTask : Form
    {
        /// <summary>
        /// The items stay Task objects displayed by their Name property, so SelectedItem casts back
        /// to Task in ChooseTask.
        /// </summary>
        private readonly ListBox m_lstTasks = new ListBox { DisplayMember = "Name", Width = 320, Height = 240 };
        private readonly QuoteTaskList m_alQuoteTasks;

        public FormSelectTask(clsApplicationObject appObject, QuoteTaskList alQuoteTasks)
        {
            m_alQuoteTasks = alQuoteTasks;
            Text = Strings.SelectTask;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;

            foreach (Task oTask in appObject.RemoteDataAccessSQL.GetAllTasks(false))
                m_lstTasks.Items.Add(oTask);

            Button btnOK = new Button { Text = "OK" };
            // OK has no DialogResult of its own, so the dialog closes only when ChooseTask sets
            // one after its checks pass.
            btnOK.Click += delegate { ChooseTask(); };
            Button btnCancel = new Button { Text = Strings.Cancel, DialogResult = DialogResult.Cancel };
            FlowLayoutPanel panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true, Padding = new Padding(10) };
            FlowLayoutPanel buttons = new FlowLayoutPanel { AutoSize = true };
            buttons.Controls.AddRange(new Control[] { btnOK, btnCancel });
            panel.Controls.AddRange(new Control[] { m_lstTasks, buttons });
            Controls.Add(panel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>
        /// Stays null unless the dialog closed through ChooseTask with OK.
        /// </summary>
        public Task SelectedTask { get; private set; }

        private void ChooseTask()
        {
            Task oTask = m_lstTasks.SelectedItem as Task;
            if (oTask == null)
            {
                ZALDETIABox.Show(Strings.PleaseSelectATaskOrHitCancel, Strings.SelectTask);
                return;
            }
            // The quote's list is looked up by TaskID; a non-null entry means this task is already
            // in the workflow.
            if (m_alQuoteTasks[oTask.TaskID] != null)
            {
                ZALDETIABox.Show(Strings.ThisTaskIsAlreadyAppliedToTheCurrentWorkflow, Strings.SelectTask);
                return;
            }
            SelectedTask = oTask;
            DialogResult = DialogResult.OK;
        }
    }
}
