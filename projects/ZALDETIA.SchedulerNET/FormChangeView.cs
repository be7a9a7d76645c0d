using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The view chooser of the shipping schedule, which the given code lacks: one of the views handed in, by name.</summary>
    public class FormChangeView : Form
    {
        private readonly ListBox lstViews = new ListBox { Name = "lstViews", Location = new Point(12, 12), Size = new Size(260, 200), DisplayMember = "Name" };

        public FormChangeView(ArrayList Views)
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(284, 255);
            lstViews.Items.AddRange(Views.ToArray());
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(116, 222) };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(197, 222) };
            Controls.AddRange(new Control[] { lstViews, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>The views of ZALDETIA.SchedulerNET's schedule machines tab.</summary>
        public FormChangeView(System.Collections.Generic.List<IView> Views) : this(new ArrayList(Views))
        {
        }

        /// <summary>The views of a view type (ZALDETIA.SchedulerNET's container list).</summary>
        public FormChangeView(ArrayList Views, ViewTypes ViewType) : this(Views)
        {
        }

        /// <summary>ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules screen hands the user's views as a list.</summary>
        public FormChangeView(System.Collections.Generic.List<IView> Views, ViewTypes ViewType) : this(new ArrayList(Views), ViewType)
        {
        }

        /// <summary>The view chosen; set, it selects the listed view of the same name.</summary>
        public IView SelectedView
        {
            get { return (IView)lstViews.SelectedItem; }
            set
            {
                for (int i = 0; i < lstViews.Items.Count; i++)
                    if (value != null && ((IView)lstViews.Items[i]).Name == value.Name)
                        lstViews.SelectedIndex = i;
            }
        }
    }
}
